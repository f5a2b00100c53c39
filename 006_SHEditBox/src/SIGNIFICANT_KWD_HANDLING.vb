' Three Short-backed modes, implicitly numbered zero, one and two.
Option Strict On
Option Explicit On 

Public Enum SIGNIFICANT_KWD_HANDLING As Short
    IGNORE
    CONVERT_TO_LOWER
    CHECK_LOWER
End Enum
