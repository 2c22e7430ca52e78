''' <summary>
''' Classes of the link parts that may point at an image (ImageDialog: the links are marked deleted with it).
''' </summary>
Public Enum ObjType
    Link = CUClass.Link
    Multilinks = 13
End Enum

''' <summary>obj_class_prop_field.inheritance_mode of a property whose value comes from a parent (0; 1 is not
''' inherited, see CUProperty.BlockEditing).</summary>
Public Enum InheritanceMode
    Inherit = 0
End Enum

''' <summary>obj_class_prop_field.lang_type (see LangType): a value per language.</summary>
Public Enum LanguageType
    CUTypeLanguage = LangType.Language
End Enum
