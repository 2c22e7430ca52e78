''' <summary>
''' The access that Login.aspx records through UtilContactAccess.UpdateObjAccess(name, objId) after a login:
''' a read of the back end itself, which is no object, so 0, which UpdateObjAccess logs without inserting.
''' </summary>
Public Class ObjAccess
    Public Enum AccessMode
        Read = 0
    End Enum
End Class
