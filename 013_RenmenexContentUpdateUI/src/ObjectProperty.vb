''' <summary>
''' Property field ids (OBJ_PROP_FIELD.obj_prop_field_id) that the property editor treats specially: the text
''' (Value), the legend (the Caption field) and the description.
''' </summary>
Public Class ObjectProperty
    Public Enum PropertyId
        Text = 1
        Legend = 2
        Description = 3
    End Enum
End Class
