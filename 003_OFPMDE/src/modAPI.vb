''' <summary>
''' Windows API functions and constants shared by the forms and classes of OFPMDE.
''' </summary>
Module modAPI

#Region "C O N S T S :"
    'Rich edit character format messages
    Public Const EM_GETCHARFORMAT As Integer = &H43A
    ''' <summary>
    ''' &amp;H43A and &amp;H444 are WM_USER (&amp;H400) plus 58 and 68. A wParam of 1
    ''' (SCF_SELECTION) addresses the selection's format, and 0 addresses the control's default.
    ''' </summary>
    Public Const EM_SETCHARFORMAT As Integer = &H444

    'CHARFORMAT2 dwMask
    Public Const CFM_BOLD As Integer = &H1
    Public Const CFM_UNDERLINE As Integer = &H4
    ''' <summary>
    ''' Each dwMask bit marks a CHARFORMAT2 field that the call reads or sets. When setting, an
    ''' attribute left out of the mask is ignored. When getting, its bit comes back clear if the
    ''' selection is not uniform in it.
    ''' </summary>
    Public Const CFM_COLOR As Integer = &H40000000

    'CHARFORMAT2 dwEffects
    Public Const CFE_BOLD As Integer = &H1
    Public Const CFE_UNDERLINE As Integer = &H4
    ''' <summary>
    ''' This has the same value as CFM_COLOR. With this effect set, the text takes the system
    ''' window-text colour and crTextColor is ignored. An explicit colour therefore needs CFM_COLOR
    ''' in the mask and this bit clear.
    ''' </summary>
    Public Const CFE_AUTOCOLOR As Integer = &H40000000
#End Region

#Region "A P I :"
    ''' <summary>
    ''' The overloads differ only in how wParam and lParam are marshaled. A ByRef structure goes as
    ''' a pointer and is copied back after the call, so the control's writes reach the caller.
    ''' </summary>
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As CHARRANGE) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As CHARFORMAT2) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByRef wParam As Point, ByVal lParam As Integer) As Integer

    Declare Function LockWindowUpdate Lib "user32.dll" (ByVal hWndLock As IntPtr) As Boolean
    Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Declare Function GetClassName Lib "user32.dll" Alias "GetClassNameA" (ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Declare Function WindowExistsAPI Lib "user32.dll" Alias "IsWindow" (ByVal hWnd As IntPtr) As Boolean
#End Region

End Module
