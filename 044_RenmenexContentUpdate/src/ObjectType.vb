''' <summary>
''' Class ids that the public form controls look parent objects up by: a form question whose object
''' set is not found below its form takes it from the container (part) that holds the form.
''' </summary>
Public Class ObjectType
    Public Const ObjectForUpdate As Integer = CUClass.Container
End Class
