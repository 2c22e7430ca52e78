''' <summary>
''' Apparently, they don't keep track of key numbers correctly at direct-drop
''' </summary>
''' <remarks></remarks>
Public Class PersistentIntegers

    ''' <summary>
    ''' Well, if this was propper, I would actually keep the keys somewhere in the DB... 
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum IntegerDefinition
        ''' <summary>
        ''' The enum value is used as the row Id in PersistentIntegers.
        ''' </summary>
        ShopOrderNumberCounter = 1 ' This was never set in the database, but the max value of imageordering was the max value of the primary keys of Orders(index 15) + 1. I suppose this method did not work to well..
    End Enum

    ''' <summary>
    ''' Returns Int32.MinValue when no row has this Id. DirectCast needs the value to come back
    ''' as a boxed Integer, so a NULL column (DBNull) or another numeric type throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function GetValue(ByVal valueToGet As IntegerDefinition) As Integer
        Dim cmd As System.Data.SqlClient.SqlParameter() = {New System.Data.SqlClient.SqlParameter("Id", valueToGet)}
        Dim resScalar As Object = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, "Select value FROM PersistentIntegers WHERE Id = @Id", cmd)

        If resScalar Is Nothing Then
            'Key not found.
            Return Int32.MinValue
        Else
            Return DirectCast(resScalar, Integer)
        End If
    End Function

    ''' <summary>
    ''' The intention here is to make it possible to exist without having to translate the methods used in 
    ''' </summary>
    ''' <param name="valueToSet"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetValue(ByVal valueToSet As IntegerDefinition, ByVal value As Integer)
        Dim cmd As System.Data.SqlClient.SqlParameter() = {New System.Data.SqlClient.SqlParameter("Id", valueToSet), _
                                                New System.Data.SqlClient.SqlParameter("Value", value)}
        ' Only updates an existing row and never inserts one. If the affected count is not
        ' exactly 1, it is logged rather than thrown, so a missing row leaves GetValue
        ' returning Int32.MinValue.
        Dim resSetScalar As Int32 = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "Update PersistentIntegers Set Value = @Value WHERE Id = @Id", cmd)
        If resSetScalar <> 1 Then
            DevLog.Write("ContentUpdate.PersistentIntegers.SetValue()", _
                                        "PersistentIntegers.vb", _
                                        "the affected records were not 1! too many, or no records were updated.", _
                                        resSetScalar.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End If
    End Sub

End Class
