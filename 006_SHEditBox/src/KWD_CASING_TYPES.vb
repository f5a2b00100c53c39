' Four Short-backed options, implicitly numbered zero through three in declaration order.
Option Strict On
Option Explicit On 

Public Enum KWD_CASING_TYPES As Short
    NEVER
    NORMAL
    QUOTES
    ALWAYS
End Enum
