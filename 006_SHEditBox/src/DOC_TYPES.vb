Option Strict On
Option Explicit On 

''' <summary>
''' Members after UNKNOWN count up from zero, so SQS is 1 and OTH is 17.
''' </summary>
Public Enum DOC_TYPES As Short
    UNKNOWN = 0
    SQS
    SQF
    EXT
    CSV
    SQM
    HTM
    TXT
    CPP
    H
    HPP
    INI
    PKT
    FSM
    CNF
    FILE
    BINARY
    OTH
End Enum
