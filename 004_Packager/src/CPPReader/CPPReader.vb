' Two byte-sized enums classify an item as a property or array and tag its value subtype.
Namespace CPPReader

    Public Enum CLASS_ITEM_TYPES As Byte
        NOT_SET = 0
        [PROPERTY] = 1
        [ARRAY] = 2
    End Enum

    Public Enum ITEM_SUBTYPES As Byte
        ''' <summary>
        ''' NOT_SET is 255, so an uninitialized ITEM_SUBTYPES value defaults to STRING (0), not
        ''' NOT_SET.
        ''' </summary>
        NOT_SET = &HFF
        [STRING] = 0
        [SINGLE] = 1
        SIGNED_INT = 2
        [ARRAY] = 3
    End Enum

End Namespace
