''' <summary>
''' Property field ids (OBJ_PROP_FIELD.obj_prop_field_id, as 003's PropHelper numbers them) that the property editor
''' treats specially: the text (Value), the legend and the description.
''' </summary>
Public Class ObjectProperty
    Public Enum PropertyId
        Text = 1
        Legend = 44
        Description = 34
    End Enum
End Class
