' Wraps the Windows HTML Help API (HtmlHelpA in hhctrl.ocx) to show help topics by keyword or
' context ID, read and write named help window types, get a help window's handle and close all
' help windows. Every call goes through one native function declared several times, and VB picks
' the declaration by the type of the data argument. Each call passes the owner window from
' HwndCaller, the one piece of shared state. Window type edits follow a fixed order:
' GetHtmlWinTypePtr locates the native structure, GetHtmlWinType copies it out, and SetHtmlWinType
' writes a changed copy back into that same memory.
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Class CHtmlHelp

    Private Declare Function GetDesktopWindow Lib "user32.dll" () As IntPtr

    ''' <summary>
    ''' These five Declares bind the same ANSI entry point and differ only in how dwData is
    ''' marshalled: by value as an integer, by reference as a pointer that receives output, as an
    ''' HH_AKLINK or HH_WINTYPE structure, or as an ANSI string.
    ''' </summary>
    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" ( _
                                                      ByVal hwndCaller As IntPtr, _
                                                      ByVal pszFile As String, _
                                                      ByVal uCommand As Int32, ByVal dwData As Int32) As IntPtr

    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" ( _
                                                         ByVal hwndCaller As IntPtr, _
                                                         ByVal pszFile As String, _
                                                         ByVal uCommand As Int32, ByRef dwData As IntPtr) As IntPtr

    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" ( _
                                                       ByVal hwndCaller As IntPtr, _
                                                       ByVal pszFile As String, _
                                                       ByVal uCommand As Int32, ByRef dwData As HH_AKLINK) As IntPtr

    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" ( _
                                                      ByVal hwndCaller As IntPtr, _
                                                      ByVal pszFile As String, _
                                                      ByVal uCommand As Int32, ByRef dwData As HH_WINTYPE) As IntPtr

    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" ( _
                                                      ByVal hwndCaller As IntPtr, _
                                                      ByVal pszFile As String, _
                                                      ByVal uCommand As Int32, ByVal dwData As String) As IntPtr


    ''' <summary>
    ''' Command codes passed as uCommand; HH_DISPLAY_TOPIC and HH_HELP_FINDER share the value 0, so
    ''' either name sends the same command.
    ''' </summary>
    Private Const HH_DISPLAY_TOPIC As Integer = &H0
    Private Const HH_HELP_FINDER As Integer = &H0
    Private Const HH_DISPLAY_TOC As Integer = &H1
    Private Const HH_DISPLAY_INDEX As Integer = &H2
    Private Const HH_DISPLAY_SEARCH As Integer = &H3
    Private Const HH_SET_WIN_TYPE As Integer = &H4
    Private Const HH_GET_WIN_TYPE As Integer = &H5
    Private Const HH_GET_WIN_HANDLE As Integer = &H6
    Private Const HH_ENUM_INFO_TYPE As Integer = &H7
    Private Const HH_SET_INFO_TYPE As Integer = &H8
    Private Const HH_SYNC As Integer = &H9
    Private Const HH_RESERVED1 As Integer = &HA
    Private Const HH_RESERVED2 As Integer = &HB
    Private Const HH_RESERVED3 As Integer = &HC
    Private Const HH_KEYWORD_LOOKUP = &HD
    Private Const HH_DISPLAY_TEXT_POPUP = &HE
    Private Const HH_HELP_CONTEXT = &HF
    Private Const HH_TP_HELP_CONTEXTMENU = &H10
    Private Const HH_TP_HELP_WM_HELP = &H11
    Private Const HH_CLOSE_ALL = &H12
    Private Const HH_ALINK_LOOKUP = &H13
    Private Const HH_GET_LAST_ERROR = &H14
    Private Const HH_ENUM_CATEGORY = &H15
    Private Const HH_ENUM_CATEGORY_IT = &H16
    Private Const HH_RESET_IT_FILTER = &H17
    Private Const HH_SET_INCLUSIVE_FILTER = &H18
    Private Const HH_SET_EXCLUSIVE_FILTER = &H19

    Private Const HH_INITIALIZE = &H1C
    Private Const HH_UNINITIALIZE = &H1D

    Private Const HH_PRETRANSLATEMESSAGE = &HFD
    Private Const HH_SET_GLOBAL_PROPERTY = &HFC


    ''' <summary>
    ''' Notification codes are negative and run downward, so HHN_FIRST (-860) is numerically larger
    ''' than HHN_LAST (-879).
    ''' </summary>
    Private Const HHN_FIRST = -860
    Private Const HHN_LAST = -879

    Private Const HHN_NAVCOMPLETE = -860
    Private Const HHN_TRACK = -861
    Private Const HHN_WINDOW_CREATE = -862

    ''' <summary>
    ''' Bit flags, combined with Or: the HHWIN_PARAM values mark which HH_WINTYPE members are valid
    ''' in fsValidMembers, and the HHWIN_PROP values go into fsWinProperties.
    ''' </summary>
    Private Const HHWIN_PARAM_PROPERTIES = &H2
    Private Const HHWIN_PARAM_STYLES = &H4
    Private Const HHWIN_PARAM_EXSTYLES = &H8
    Private Const HHWIN_PARAM_RECT = &H10
    Private Const HHWIN_PARAM_NAV_WIDTH = &H20
    Private Const HHWIN_PARAM_SHOWSTATE = &H40
    Private Const HHWIN_PARAM_INFOTYPES = &H80
    Private Const HHWIN_PARAM_TB_FLAGS = &H100
    Private Const HHWIN_PARAM_EXPANSION = &H200
    Private Const HHWIN_PARAM_TABPOS = &H400
    Private Const HHWIN_PARAM_TABORDER = &H800
    Private Const HHWIN_PARAM_HISTORY_COUNT = &H1000
    Private Const HHWIN_PARAM_CUR_TAB = &H2000

    Private Const HHWIN_PROP_TAB_AUTOHIDESHOW = &H1
    Private Const HHWIN_PROP_ONTOP = &H2
    Private Const HHWIN_PROP_NOTITLEBAR = &H4
    Private Const HHWIN_PROP_NODEF_STYLES = &H8
    Private Const HHWIN_PROP_NODEF_EXSTYLES = &H10
    Private Const HHWIN_PROP_TRI_PANE = &H20
    Private Const HHWIN_PROP_NOTB_TEXT = &H40
    Private Const HHWIN_PROP_POST_QUIT = &H80
    Private Const HHWIN_PROP_AUTO_SYNC = &H100
    Private Const HHWIN_PROP_TRACKING = &H200
    Private Const HHWIN_PROP_TAB_SEARCH = &H400
    Private Const HHWIN_PROP_TAB_HISTORY = &H800
    Private Const HHWIN_PROP_TAB_FAVORITES = &H1000
    Private Const HHWIN_PROP_CHANGE_TITLE = &H2000
    Private Const HHWIN_PROP_NAV_ONLY_WIN = &H4000
    Private Const HHWIN_PROP_NO_TOOLBAR = &H8000
    Private Const HHWIN_PROP_MENU = &H10000
    Private Const HHWIN_PROP_TAB_ADVSEARCH = &H20000
    Private Const HHWIN_PROP_USER_POS = &H40000
    Private Const HHWIN_PROP_TAB_CUSTOM1 = &H80000
    Private Const HHWIN_PROP_TAB_CUSTOM2 = &H100000
    Private Const HHWIN_PROP_TAB_CUSTOM3 = &H200000
    Private Const HHWIN_PROP_TAB_CUSTOM4 = &H400000
    Private Const HHWIN_PROP_TAB_CUSTOM5 = &H800000
    Private Const HHWIN_PROP_TAB_CUSTOM6 = &H1000000
    Private Const HHWIN_PROP_TAB_CUSTOM7 = &H2000000
    Private Const HHWIN_PROP_TAB_CUSTOM8 = &H4000000
    Private Const HHWIN_PROP_TAB_CUSTOM9 = &H8000000
    Private Const HHWIN_TB_MARGIN = &H10000000

    Private Const HH_MAX_TABS = 19

    Private Const WM_NOTIFY As Int32 = &H4E
    Private Const WM_WINDOWPOSCHANGING As Int32 = &H46


    ''' <summary>
    ''' Managed mirror of the native window type structure, so member order must stay as it is for
    ''' PtrToStructure and StructureToPtr to map each field onto the right offset.
    ''' </summary>
    Public Structure HH_WINTYPE
        Dim cbStruct As Int32
        Dim fUniCodeStrings As Boolean
        Dim pszType As String
        Dim fsValidMembers As Int32
        Dim fsWinProperties As Int32
        Dim pszCaption As String
        Dim dwStyles As Int32
        Dim dwExStyles As Int32
        Dim rcWindowPos As Rectangle
        Dim nShowState As Int32
        Dim hwndHelp As IntPtr
        Dim hwndCaller As IntPtr
        Dim paInfoTypes As IntPtr
        Dim hwndToolBar As IntPtr
        Dim hwndNavigation As IntPtr
        Dim hwndHTML As IntPtr
        Dim iNavWidth As Int32
        Dim rcHTML As Rectangle
        Dim pszToc As String
        Dim pszIndex As String
        Dim pszFile As String
        Dim pszHome As String
        Dim fsToolBarFlags As Int32
        Dim fNotExpanded As Boolean
        Dim curNavType As Int32
        Dim tabpos As Int32
        Dim idNotify As Int32
        ''' <summary>
        ''' The marshaller copies exactly 20 bytes inline here; VBFixedArray(19) and ReDim to
        ''' HH_MAX_TABS (19) both give indexes 0 to 19, which is 20 elements, matching SizeConst.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20), VBFixedArray(19)> _
        Dim tabOrder As Byte()
        Dim cHistory As Int32
        Dim pszJump1 As String
        Dim pszJump2 As String
        Dim pszUrlJump1 As String
        Dim pszUrlJump2 As String
        Dim rcMinSize As Rectangle
        Dim cbInfoTypes As Int32
        Dim pszCustomTabs As String

        ''' <summary>
        ''' Sizes tabOrder for marshalling and sets every string member to vbNullChar, so each one
        ''' marshals as a pointer to an empty ANSI string rather than a null pointer.
        ''' </summary>
        Sub Initialize()
            ReDim tabOrder(HH_MAX_TABS)
            pszType = vbNullChar
            pszCaption = vbNullChar
            pszToc = vbNullChar
            pszIndex = vbNullChar
            pszFile = vbNullChar
            pszHome = vbNullChar
            pszJump1 = vbNullChar
            pszJump2 = vbNullChar
            pszUrlJump1 = vbNullChar
            pszUrlJump2 = vbNullChar
            pszCustomTabs = vbNullChar
        End Sub


        ''' <summary>
        ''' After all the steps, destination holds a member-for-member copy of this instance; the
        ''' copy is made by MemberwiseClone of the boxed structure, so string and array members
        ''' refer to the same objects as the source.
        ''' </summary>
        Public Sub DeepCopy(ByRef destination As HH_WINTYPE)

            destination = New HH_WINTYPE
            destination = Nothing

            destination.Initialize()

            destination = CType(Me.MemberwiseClone(), HH_WINTYPE)


        End Sub

    End Structure

    Public Structure HH_AKLINK
        Dim cbStruct As Int32
        Dim fReserved As Boolean
        Dim pszKeywords As String
        Dim pszUrl As String
        Dim pszMsgText As String
        Dim pszMsgTitle As String
        Dim pszWindow As String
        Dim fIndexOnFail As Boolean

        ''' <summary>
        ''' Sets the five string members to vbNullChar so each marshals as an empty string; cbStruct
        ''' and the flags are left for the caller to set.
        ''' </summary>
        Sub Initialize()
            pszKeywords = vbNullChar
            pszUrl = vbNullChar
            pszMsgText = vbNullChar
            pszMsgTitle = vbNullChar
            pszWindow = vbNullChar
        End Sub


        Public Sub DeepCopy(ByRef destination As HH_AKLINK)

            destination = New HH_AKLINK
            destination = Nothing

            destination.Initialize()

            destination = CType(Me.MemberwiseClone(), HH_AKLINK)


        End Sub

    End Structure

    Public Structure HHN_NOTIFY
        Dim hdr As IntPtr
        Dim pszUrl As String
    End Structure

    Public Structure HH_LAST_ERROR
        Dim cbStruct As Int32
        Dim hr As Int32
        Dim description As String
    End Structure

    'Constructors
    Public Sub New()
        ' Reading HwndCaller while the field is still zero stores the desktop window in the field
        ' and returns it, so this constructor leaves the instance owned by the desktop window.
        HwndCaller = HwndCaller
    End Sub

    Public Sub New(ByVal pHwndCaller As IntPtr)

        HwndCaller = pHwndCaller

    End Sub

    Public Property HwndCaller() As IntPtr
        Get

            ' Falls back whenever the handle is zero or WindowExistsAPI reports no such window,
            ' for example after the owning form has closed; the desktop handle is then saved, so
            ' later reads skip this test until a new handle is set.
            If (m_HwndCaller.Equals(IntPtr.Zero) OrElse Not WindowExistsAPI(m_HwndCaller)) Then
                m_HwndCaller = GetDesktopWindow()
            End If

            Return m_HwndCaller
        End Get
        Set(ByVal Value As IntPtr)

            m_HwndCaller = Value

        End Set
    End Property


    Public Sub ShowHelp(ByVal Keyword As String)

        Dim akl As HH_AKLINK
        akl.Initialize()

        ' cbStruct must hold the marshalled size of the structure, and it is measured after
        ' Initialize so the string members are already set.
        akl.cbStruct = Marshal.SizeOf(CObj(akl))
        akl.pszKeywords = Keyword
        ' The "::/" form names a file stored inside the compiled help file, e.g.
        ' "help.chm::/commands.htm"; with fIndexOnFail False this topic is shown when the keyword
        ' is not found, instead of the index.
        akl.pszUrl = _
        UI.ContextHelpFile & "::/" & "commands.htm"
        akl.pszWindow = "Main"
        akl.fIndexOnFail = False

        HtmlHelp(Me.HwndCaller, UI.ContextHelpFile, HH_KEYWORD_LOOKUP, akl)

    End Sub

    Public Sub ShowHelp(ByVal TopicID As Integer)

        ' HH_HELP_CONTEXT looks up the numeric ID in the help file's context map; the by-value
        ' Int32 declaration is chosen here.
        Call HtmlHelp(Me.HwndCaller, UI.ContextHelpFile, HH_HELP_CONTEXT, TopicID)

    End Sub

    Public Function GetHtmlWinTypePtr(
                                ByVal HelpFile As String,
                                ByVal WndTypeName As String) As IntPtr

        Dim wtPtr As IntPtr
        ' The "file>type" syntax selects a named window type inside a help file, e.g.
        ' "help.chm>Main".
        Dim wtFullName As String = HelpFile & ">" & WndTypeName

        ' The by-reference IntPtr declaration receives the address of the native structure; wtPtr
        ' starts at zero, so it stays zero unless the call writes an address.
        Call HtmlHelp(Me.HwndCaller, wtFullName, HH_GET_WIN_TYPE, wtPtr)
        Return wtPtr

    End Function


    Public Function GetWndTypeHandle(ByVal HelpFile As String,
                                     ByVal WndTypeName As String) As IntPtr

        ' The String declaration is chosen, so the type name goes to the API as an ANSI string,
        ' and the returned IntPtr is the handle of the help window of that type.
        Return HtmlHelp(Me.HwndCaller, HelpFile, HH_GET_WIN_HANDLE, WndTypeName)

    End Function


    Public Sub GetHtmlWinType(
                             ByRef wt As HH_WINTYPE,
                             ByVal HelpFile As String,
                             ByVal WndTypeName As String)

        Dim wtPtr As IntPtr
        Dim myWindowType As New HH_WINTYPE
        myWindowType.Initialize()


        wtPtr = GetHtmlWinTypePtr(HelpFile, WndTypeName)

        ' wt.GetType gives the HH_WINTYPE type for PtrToStructure, which builds a managed copy of
        ' the native memory, including new managed strings for the pointer members.
        myWindowType = CType(Marshal.PtrToStructure(wtPtr, wt.GetType), HH_WINTYPE)

        ' Copies the result into the caller's wt, which is the only output of this method.
        myWindowType.DeepCopy(wt)

        myWindowType = New HH_WINTYPE

        wtPtr = IntPtr.Zero

    End Sub

    Public Function SetHtmlWinType(
                             ByVal wt As HH_WINTYPE,
                             ByVal HelpFile As String,
                             ByVal WndTypeName As String) As Boolean

        Dim wtPtr As IntPtr
        wtPtr = GetHtmlWinTypePtr(HelpFile, WndTypeName)

        If Not wtPtr.Equals(IntPtr.Zero) Then

            On Error Resume Next
            ' fDeleteOld is False, so the strings already in the native structure are not freed
            ' before the new values are written over them.
            Marshal.StructureToPtr(wt, wtPtr, False)
            wtPtr = IntPtr.Zero
            ' On Error Resume Next lets a failed StructureToPtr fall through, so the result is
            ' True only when Err.Number is still 0.
            SetHtmlWinType = (Err.Number = 0)

        Else

        End If


        ' When no window type pointer was found, the function-name variable was never assigned and
        ' keeps its default, so the result is False.
        Return SetHtmlWinType

    End Function

    Public Sub GetNewHtmlWinType(ByRef wt As HH_WINTYPE)

        ' wt ends as default values with the Initialize strings and a fixed caption; cbStruct and
        ' the other numeric members stay 0.
        wt = New HH_WINTYPE
        wt = Nothing
        wt.Initialize()
        wt.pszCaption = "Zkouska"


    End Sub

    Public Sub CloseAllUsedWindows()

        ' A new IntPtr is zero. HH_CLOSE_ALL uses no file or data, so a zero handle, an empty string
        ' (Mono's marshalling fails on Nothing here) and 0 are passed.
        Dim parentTempHwnd As New IntPtr
        Dim unuseable As String = ""
        HtmlHelp(parentTempHwnd, unuseable, HH_CLOSE_ALL, 0)

    End Sub

    ''' <summary>
    ''' Backing field for HwndCaller; it stays zero until set or until the getter replaces it with
    ''' the desktop window.
    ''' </summary>
    Private m_HwndCaller As IntPtr


End Class
