' Four Short-backed error codes, with zero reserved for NO_ERROR.
Option Strict On
Option Explicit On 

Imports SHEditBox.CSH_COLORS.COLOR_TYPES

Public Enum CSV_HEADER_ERRORS As Short
    NO_ERROR = 0
    MISSING_HEADER = 1
    BAD_FIRST_FIELD = 2
    UNSPECIFIED = 3
End Enum
