' Kinds of item, with NOT_SET as the default zero value.
Namespace CPPReader
Public Enum ITEM_TYPES
    NOT_SET
    OBJECT_INSTANCE
    [PROPERTY]
End Enum
End Namespace
