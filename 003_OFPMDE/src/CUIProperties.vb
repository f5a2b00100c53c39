' Holds the editor's look-and-feel settings in one object and moves them between memory and the
' current user's application key under Software. The constructor fills defaults through
' LoadDefaults, LoadSettings then overlays any values found in the registry, and SaveSettings
' writes them all back. Several values are flattened into strings, such as the window size
' "width|height" and info headers "enabled|language", and LoadSettings splits them apart again, so
' both methods must agree on every name and format. A second group writes shell registration under
' HKEY_CLASSES_ROOT and the user's Explorer FileExts key. CreateProgIDRegKey creates the ProgIDs
' that AssociateFileType points extensions at, and DeassociateFileType undoes an association only
' while that ProgID still owns the extension.
Imports Microsoft.Win32
Imports SHEditBox
Imports System.Resources
Imports System.Globalization
Imports System.Threading
Imports System.Reflection

''' <summary>Represents UI properties of OFPMDE application (only those related
''' to the GUI look and feel - unlike CEnvProperties</summary>
''' <remarks>One instance of this per application on the forms defines the look
''' and feel of everything. Normally, these values are read from Windows Registry
''' on application start.</remarks>
Partial Public Class CUIProperties
    ''' <summary>
    ''' Last folder used for opening a file; while SeparatePaths is False, the path setters keep it
    ''' equal to m_LastSaveFilePath.
    ''' </summary>
    Private m_LastOpenFilePath As String
    Private m_LastSaveFilePath As String
    Private m_KwdFirstCharUpper As Boolean 'true - first char u. case, false - l. case
    ''' <summary>
    ''' Resource manager for the "titles" resources of the executing assembly, created in
    ''' LoadDefaults and shared, not copied, by CloneMe.
    ''' </summary>
    Private m_RM As ResourceManager
    ''' <summary>
    ''' Culture chosen by the Language setter; only cs, de or en is ever stored here, so Language
    ''' always reads back one of those codes.
    ''' </summary>
    Private m_CI As CultureInfo
    ''' <summary>
    ''' Editor font, built at FontSize; SaveSettings stores only its name and keeps the size in
    ''' FontSize.
    ''' </summary>
    Private m_Font As Font

    Friend OFPDir As String 'not saved in registry, but read on start from there

    ''' <summary>
    ''' Upper limits for the two recent lists, 8 by default; they are saved and reloaded alongside
    ''' the lists.
    ''' </summary>
    Friend m_MaxRecentFilesCount, m_MaxRecentProjsCount As Byte
    ''' <summary>
    ''' Recent files and projects as menu items whose Text is the path; Nothing means an empty list,
    ''' and any slot holding Nothing is skipped by SaveSettings.
    ''' </summary>
    Friend m_RecentFiles(), m_RecentProjs() As MenuItem

    ''' <summary>
    ''' Declared as Object because it holds either a Size in pixels or, when LoadSettings reads a
    ''' single stored number, a FormWindowState meaning the frame was maximized.
    ''' </summary>
    Friend MDIFrameSize As Object
    Friend MDIFrameLocation As Point

    ''' <summary>
    ''' Syntax colours exchanged with the registry as Win32 colour integers; CloneMe copies this
    ''' object separately because it is a reference.
    ''' </summary>
    Friend Colors As CSH_COLORS
    Friend BackColor As Color
    Friend ShowSplash As Boolean
    Friend SeparatePaths As Boolean 'use separate paths for saving and opening a file?

    Friend LastProjPath As String

    Friend KwdCasing As KWD_CASING_TYPES
    Friend KwdSignfHandling As SIGNIFICANT_KWD_HANDLING
    Friend FileOnStartup As STARTUP_FILE 'what file will be opened on startup?

    'id = RUPRT / BIS
    Friend HelpSystem As HELP_SYSTEM

    Friend SHCommentsOnly, UnderlineIncorrectCode As Boolean
    Friend QKMStyle As QKM_STYLES

    Friend ExternalPrograms As EXTERNAL_PROGRAMS
    Friend InsertInfoHeaders As INFO_HEADERS
    Friend VerifyClosingApp As Boolean

    ''' <summary>
    ''' Name of the last shown panel; LoadDefaults does not reset it and neither SaveSettings nor
    ''' LoadSettings stores it.
    ''' </summary>
    Friend LastUIPanel As String = "pnlLangs"
    Friend QKMShowInQuotes As Boolean

    ''' <summary>
    ''' Point size used whenever a font is built; kept apart from Font because the Font setter does
    ''' not change the size.
    ''' </summary>
    Friend FontSize As Integer
    Friend LeftPaneOffByUser As Boolean
    Friend RightPaneOffByUser As Boolean
    Friend BottomPaneOffByUser As Boolean

    ''' <summary>Defines which program will be executed when press F5 in Siege editor
    ''' on various file types - ogg, paa or whatever.</summary>
    ''' <remarks>If null (Nothing), there is no associated program with this
    ''' extension (= default system behavior)</remarks>
    Public Structure EXTERNAL_PROGRAMS
        ''' <summary>
        ''' A Nothing entry makes SaveSettings delete the matching registry value instead of writing
        ''' it.
        ''' </summary>
        Dim OGG As String
        Dim MP3 As String
        Dim PAA As String
        Dim JPG As String
    End Structure

    ''' <summary>Known startup files</summary>
    Public Enum STARTUP_FILE As Short
        SQS
        SQF
        EXT
        CSV 'obsolete
        CPP
        NOFILE 'obsolete
        RECENTFILE
    End Enum

    ''' <summary>Known help systems</summary>
    Public Enum HELP_SYSTEM As Short
        BIS
        RUPRT
    End Enum

    ''' <summary>Defines whether the info headers should be automatically
    ''' generated when opening/closing the file in certain programm</summary>
    Public Structure INFO_HEADERS
        Dim Enabled As Boolean
        Dim Language As String
    End Structure

    ''' <summary>
    ''' Every field gets its default here; LoadSettings must run afterwards to apply saved values,
    ''' because it uses the current values as fallbacks for missing registry entries.
    ''' </summary>
    Public Sub New()
        LoadDefaults()
    End Sub

#Region "Class properties"

    ''' <summary>
    ''' Any code other than cs or de, including Nothing, selects English; for example "fr" yields
    ''' en, and the getter then returns "en" rather than "fr".
    ''' </summary>
    Public Property Language() As String
        Get
            Return m_CI.TwoLetterISOLanguageName
        End Get
        Set(ByVal Value As String)
            ' Cleared first; if creating the culture fails inside the Try, the Catch still leaves
            ' a valid English culture.
            m_CI = Nothing
            Try
                Select Case Value
                    Case "cs"
                        m_CI = New CultureInfo("cs")
                    Case "de"
                        m_CI = New CultureInfo("de")
                    Case Else
                        m_CI = New CultureInfo("en")
                End Select
            Catch exc As Exception
                m_CI = New CultureInfo("en")
            End Try
        End Set
    End Property

    Public ReadOnly Property CI() As CultureInfo
        Get
            Return m_CI
        End Get
    End Property

    Public ReadOnly Property RM() As ResourceManager
        Get
            Return m_RM
        End Get
    End Property

    Public ReadOnly Property ContextHelpFile() As String
        Get
            ' Chosen on each call from HelpSystem, so a change takes effect at once; a number
            ' outside the enum, as can come from the registry, falls through to the default path
            ' after the Select.
            Select Case HelpSystem
                Case CUIProperties.HELP_SYSTEM.BIS
                    Return Application.StartupPath & "\Help\ComRef\comref.html"
                Case CUIProperties.HELP_SYSTEM.RUPRT
                    Return Application.StartupPath & "\Help\OFPEditorHelpCZ.chm"
            End Select
            Return Application.StartupPath & "\Help\ComRef\comref.html" 'default
        End Get
    End Property

    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As Font)
            m_Font = Value 'specifically, the size is not changed
        End Set
    End Property

    ''' <summary>
    ''' Counts array slots, including any that hold Nothing, and reports 0 while the list is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property RecentFilesCount() As Byte
        Get
            If m_RecentFiles Is Nothing Then
                Return 0
            Else
                Return m_RecentFiles.GetLength(0)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the array itself, so a caller that replaces its items changes the stored list.
    ''' </summary>
    Public ReadOnly Property RecentFiles() As MenuItem()
        Get
            Return m_RecentFiles
        End Get
    End Property

    Public ReadOnly Property RecentProjectsCount() As Byte
        Get
            If m_RecentProjs Is Nothing Then
                Return 0
            Else
                Return m_RecentProjs.GetLength(0)
            End If
        End Get
    End Property

    Public ReadOnly Property RecentProjects() As MenuItem()
        Get
            Return m_RecentProjs
        End Get
    End Property

    Public Property LastOpenFilePath() As String
        Get
            Return m_LastOpenFilePath
        End Get
        Set(ByVal Value As String)
            ' When paths are not kept separate, setting either path also sets the other, so
            ' opening a file in a folder makes saving default to that folder as well.
            m_LastOpenFilePath = Value
            If Not SeparatePaths Then m_LastSaveFilePath = Value
        End Set
    End Property

    Public Property LastSaveFilePath() As String
        Get
            Return m_LastSaveFilePath
        End Get
        Set(ByVal Value As String)
            m_LastSaveFilePath = Value
            If Not SeparatePaths Then m_LastOpenFilePath = Value
        End Set
    End Property

    Public Property KwdFirstCharUpper() As Boolean
        Get
            Return m_KwdFirstCharUpper
        End Get
        Set(ByVal Value As Boolean)
            ' Only a real change rewrites the keyword dictionary through ChangeKwdDictFirstChars;
            ' the field is updated after that call, so during it m_KwdFirstCharUpper still holds
            ' the old value.
            If Value <> m_KwdFirstCharUpper Then 'the value has changed
                ChangeKwdDictFirstChars(Value)
                m_KwdFirstCharUpper = Value
            End If
        End Set
    End Property

#End Region

    ''' <summary>Sets default values</summary>
    ''' <remarks>Does not read any data from registry</remarks>
    Public Sub LoadDefaults()
        ' Created before anything else here so that later code can read resources through RM.
        m_RM = New ResourceManager("titles", System.Reflection.Assembly.GetExecutingAssembly)
        ' Taken from the thread culture and passed through the Language setter, so a German system
        ' gets de, a Czech one cs, and any other en.
        Language = System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName

        InsertInfoHeaders.Enabled = True
        ' Czech systems get the RUPRT help and Czech info headers; all other languages get BIS
        ' help and English headers.
        If Language.CompareTo("cs") = 0 Then
            HelpSystem = CUIProperties.HELP_SYSTEM.RUPRT
            InsertInfoHeaders.Language = "cs"
        Else
            HelpSystem = CUIProperties.HELP_SYSTEM.BIS
            InsertInfoHeaders.Language = "en"
        End If

        ' Read first because the three remembered paths below default to it.
        OFPDir = GetOFPDir()
        ' FontSize must be set before SetDefaultFont, which builds the font at that size.
        FontSize = 10
        SetDefaultFont()

        m_MaxRecentFilesCount = 8
        m_MaxRecentProjsCount = 8

        ' Set through the field, not the property, so no dictionary rewrite happens while defaults
        ' load.
        m_KwdFirstCharUpper = True

        m_LastOpenFilePath = OFPDir
        m_LastSaveFilePath = OFPDir
        m_RecentFiles = Nothing
        m_RecentProjs = Nothing 'collections must be dynamically redimmed/preserved...

        MDIFrameSize = New Size(640, 480)
        MDIFrameLocation = New Point(0, 0)

        Colors = New CSH_COLORS
        BackColor = Color.White

        ShowSplash = True
        SeparatePaths = True

        LastProjPath = OFPDir

        KwdCasing = KWD_CASING_TYPES.NORMAL
        KwdSignfHandling = SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER
        FileOnStartup = CUIProperties.STARTUP_FILE.SQS

        UnderlineIncorrectCode = True
        QKMStyle = QKM_STYLES.TWOCHARS
        QKMShowInQuotes = False

        VerifyClosingApp = True
    End Sub

    ''' <summary>
    ''' Prefers the first fixed-pitch font that GDIFont.LocaleFonts reports at FontSize, and takes
    ''' its first font of any kind only when no fixed-pitch one is returned.
    ''' </summary>
    Public Sub SetDefaultFont()
        Dim lfs As New GDIFont.LocaleFonts
        m_Font = lfs.GetFirstFixedPitchFont(FontSize)
        If m_Font Is Nothing Then
            m_Font = lfs.GetFirstFont(FontSize)
        End If
    End Sub

    ''' <summary>
    ''' Writes every setting under the current user's application key, creating that key and its
    ''' Colors, RecentFiles, RecentProjs and ExternProgList subkeys when needed.
    ''' </summary>
    Public Sub SaveSettings()
        Dim RegUser As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
        Dim RegOFPMDE As Microsoft.Win32.RegistryKey = RegUser.OpenSubKey("Software\OFPMDE", True)
        Dim RegElem As Microsoft.Win32.RegistryKey
        Dim LastIndex As Byte
        Dim i As Byte

        ' Any failing registry call is skipped and the next line runs, so a failure can leave some
        ' values written and others not, and the method itself never raises.
        On Error Resume Next

        If RegOFPMDE Is Nothing Then RegOFPMDE = RegUser.CreateSubKey("Software\OFPMDE")
        RegElem = RegOFPMDE.OpenSubKey("Colors", True)
        If RegElem Is Nothing Then RegElem = RegOFPMDE.CreateSubKey("Colors")
        'Save colors
        With RegElem
            ' Colours go out as Win32 integers so LoadSettings can read them back with CInt.
            .SetValue("Text", Colors.TextWin32)
            .SetValue("Keyword", Colors.KeywordsWin32)
            .SetValue("Comment", Colors.CommentsWin32)
            .SetValue("Quoted", Colors.QuotesWin32)
            .SetValue("Incorrect", Colors.IncorrectWin32)
            .SetValue("Label", Colors.LabelWin32)
            .SetValue("Back", ColorTranslator.ToWin32(BackColor))
            .Close()
        End With

        'Save recent files
        RegElem = Nothing
        RegOFPMDE.DeleteSubKey("RecentFiles") 'written anew, so no entry past the new count stays
        If RegElem Is Nothing Then RegElem = RegOFPMDE.CreateSubKey("RecentFiles")
        ' Items are written as values named "0", "1", ... in array order, skipping Nothing slots,
        ' so the names stay consecutive; LoadSettings relies on that when it reads names 0 to
        ' ValueCount - 1. For example slots (a, Nothing, c) become "0" = a and "1" = c.
        If RecentFilesCount > 0 Then
            For i = 0 To m_RecentFiles.GetUpperBound(0)
                If Not m_RecentFiles(i) Is Nothing Then
                    RegElem.SetValue(CStr(LastIndex), m_RecentFiles(i).Text)
                    LastIndex += 1
                End If
            Next i
            ' Reset so the recent-project block below numbers its values from "0" again.
            LastIndex = 0
        Else
            RegOFPMDE.DeleteSubKey("RecentFiles")
        End If
        RegElem.Close()

        'Save recent projects
        RegElem = Nothing
        RegOFPMDE.DeleteSubKey("RecentProjs") 'written anew, so no entry past the new count stays
        If RegElem Is Nothing Then RegElem = RegOFPMDE.CreateSubKey("RecentProjs")
        If RecentProjectsCount > 0 Then
            For i = 0 To m_RecentProjs.GetUpperBound(0)
                If Not m_RecentProjs(i) Is Nothing Then
                    RegElem.SetValue(CStr(LastIndex), m_RecentProjs(i).Text)
                    LastIndex += 1
                End If
            Next i
            LastIndex = 0
        Else
            RegOFPMDE.DeleteSubKey("RecentProjs")
        End If
        RegElem.Close()

        'Save external program list
        RegElem = Nothing
        RegElem = RegOFPMDE.OpenSubKey("ExternProgList", True)
        If RegElem Is Nothing Then RegElem = RegOFPMDE.CreateSubKey("ExternProgList")
        ' Each program path is written when set; when it is Nothing any stored value is removed,
        ' so LoadSettings reads Nothing again instead of an old path.
        If Not ExternalPrograms.OGG Is Nothing Then
            RegElem.SetValue("OGG", ExternalPrograms.OGG)
        ElseIf Not RegElem.GetValue("OGG", Nothing) Is Nothing Then
            RegElem.DeleteValue("OGG")
        End If

        If Not ExternalPrograms.MP3 Is Nothing Then
            RegElem.SetValue("MP3", ExternalPrograms.MP3)
        ElseIf Not RegElem.GetValue("MP3", Nothing) Is Nothing Then
            RegElem.DeleteValue("MP3")
        End If

        If Not ExternalPrograms.PAA Is Nothing Then
            RegElem.SetValue("PAA", ExternalPrograms.PAA)
        ElseIf Not RegElem.GetValue("PAA", Nothing) Is Nothing Then
            RegElem.DeleteValue("PAA")
        End If

        If Not ExternalPrograms.JPG Is Nothing Then
            RegElem.SetValue("JPG", ExternalPrograms.JPG)
        ElseIf Not RegElem.GetValue("JPG", Nothing) Is Nothing Then
            RegElem.DeleteValue("JPG")
        End If

        RegElem.Close()
        RegElem = Nothing

        'Save other stuff
        RegOFPMDE.SetValue("AppPath", Application.StartupPath) 'exact path where pgm is at this very moment
        ' Booleans, Bytes and Shorts are neither Int32 nor String, so RegistryKey.SetValue stores
        ' their text form, such as "True" or "8"; the conversions in LoadSettings parse that text
        ' back.
        RegOFPMDE.SetValue("Splash", ShowSplash)
        RegOFPMDE.SetValue("Font", m_Font.Name) 'size is read from FontSize
        RegOFPMDE.SetValue("FontSize", FontSize.ToString)
        RegOFPMDE.SetValue("Separate", SeparatePaths)
        RegOFPMDE.SetValue("MaxRFCount", m_MaxRecentFilesCount)
        RegOFPMDE.SetValue("MaxProjCount", m_MaxRecentProjsCount)
        RegOFPMDE.SetValue("LastOF", m_LastOpenFilePath)
        RegOFPMDE.SetValue("LastSF", m_LastSaveFilePath)
        RegOFPMDE.SetValue("LastProj", LastProjPath)
        ' Enums are saved as their numeric value through CShort and assigned back from a Short on
        ' load.
        RegOFPMDE.SetValue("KwdCasing", CShort(KwdCasing))
        RegOFPMDE.SetValue("KwdFirstCharUpper", KwdFirstCharUpper)
        RegOFPMDE.SetValue("KwdSignfHandling", CShort(KwdSignfHandling))
        RegOFPMDE.SetValue("StartupFile", CShort(FileOnStartup))
        RegOFPMDE.SetValue("HelpSystem", CShort(HelpSystem))
        RegOFPMDE.SetValue("SHCommentsOnly", SHCommentsOnly)
        RegOFPMDE.SetValue("UnderlineIncorrectCode", UnderlineIncorrectCode)
        RegOFPMDE.SetValue("Language", Language)
        RegOFPMDE.SetValue("QKM", CShort(QKMStyle))
        ' Stored as one string "enabled|language", for example "True|cs", and split again in
        ' LoadSettings.
        RegOFPMDE.SetValue("InfoHeaders", InsertInfoHeaders.Enabled.ToString & "|" & InsertInfoHeaders.Language)
        RegOFPMDE.SetValue("QKMShowInQuotes", QKMShowInQuotes)
        RegOFPMDE.SetValue("VerifyClosingApp", VerifyClosingApp)
        RegOFPMDE.SetValue("Version", Application.ProductVersion)

        ' A maximized frame is stored as the window state number alone, with no "|", any other as
        ' "width|height"; LoadSettings tells the two apart by how many parts the split yields.
        If MDIFrame.WindowState = FormWindowState.Maximized Then
            RegOFPMDE.SetValue("WndSize", CStr(MDIFrame.WindowState))
        Else
            RegOFPMDE.SetValue("WndSize", MDIFrame.Size.Width & "|" & MDIFrame.Size.Height)
        End If
        RegOFPMDE.SetValue("WndLocation", MDIFrame.Location.X & "|" & MDIFrame.Location.Y)

        RegOFPMDE.Close() : RegOFPMDE = Nothing
        RegUser.Close() : RegUser = Nothing
    End Sub

    ''' <summary>
    ''' Overlays saved values on the current ones, each read falling back to the current value, so
    ''' LoadDefaults must run first; without the application key everything stays at defaults.
    ''' </summary>
    Public Sub LoadSettings()
        Dim RegUser As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
        Dim RegOFPMDE As Microsoft.Win32.RegistryKey = RegUser.OpenSubKey("Software\OFPMDE", True)
        Dim RegElem As Microsoft.Win32.RegistryKey
        Dim mItem As MenuItem
        Dim i As Byte
        Dim lFontName As String
        Dim locfs As GDIFont.LocaleFonts
        Dim exc As Exception
        Dim sizearr() As String

        If RegOFPMDE Is Nothing Then Exit Sub 'first run after installation

        RegElem = RegOFPMDE.OpenSubKey("Colors") 'colors
        If Not RegElem Is Nothing Then
            ' Each colour falls back to its current value, so a missing entry keeps the colour set
            ' in LoadDefaults.
            Colors.TextWin32 = CInt(RegElem.GetValue("Text", Colors.TextWin32))
            Colors.KeywordsWin32 = CInt(RegElem.GetValue("Keyword", Colors.KeywordsWin32))
            Colors.CommentsWin32 = CInt(RegElem.GetValue("Comment", Colors.CommentsWin32))
            Colors.QuotesWin32 = CInt(RegElem.GetValue("Quoted", Colors.QuotesWin32))
            Colors.IncorrectWin32 = CInt(RegElem.GetValue("Incorrect", Colors.IncorrectWin32))
            Colors.LabelWin32 = CInt(RegElem.GetValue("Label", Colors.LabelWin32))
            BackColor = ColorTranslator.FromWin32(CInt(RegElem.GetValue("Back", 0)))
            RegElem.Close()
            RegElem = Nothing
        End If

        RegElem = RegOFPMDE.OpenSubKey("RecentFiles") 'recent files
        If Not RegElem Is Nothing Then
            If RegElem.ValueCount > 0 Then
                ' The array is sized from the value count and filled by reading names "0" to
                ' "n-1", the numbering SaveSettings writes.
                ReDim m_RecentFiles(RegElem.ValueCount - 1)
                For i = 0 To RegElem.ValueCount - 1
                    mItem = New MenuItem(CStr(RegElem.GetValue(CStr(i))))
                    m_RecentFiles(i) = mItem
                Next i
                mItem = Nothing
            End If
            RegElem.Close()
            RegElem = Nothing
        End If

        RegElem = RegOFPMDE.OpenSubKey("RecentProjs") 'recent projects
        If Not RegElem Is Nothing Then
            If RegElem.ValueCount > 0 Then
                ReDim m_RecentProjs(RegElem.ValueCount - 1)
                For i = 0 To RegElem.ValueCount - 1
                    mItem = New MenuItem(CStr(RegElem.GetValue(CStr(i))))
                    m_RecentProjs(i) = mItem
                Next i
                mItem = Nothing
            End If
            RegElem.Close()
            RegElem = Nothing
        End If

        'Read external program list
        RegElem = RegOFPMDE.OpenSubKey("ExternProgList")
        If Not RegElem Is Nothing Then
            ' A missing value gives Nothing, and CStr keeps Nothing, so an unset program stays
            ' without an association.
            ExternalPrograms.OGG = CStr(RegElem.GetValue("OGG", Nothing))
            ExternalPrograms.MP3 = CStr(RegElem.GetValue("MP3", Nothing))
            ExternalPrograms.PAA = CStr(RegElem.GetValue("PAA", Nothing))
            ExternalPrograms.JPG = CStr(RegElem.GetValue("JPG", Nothing))
            RegElem.Close()
            RegElem = Nothing
        End If

        'read normal values
        ShowSplash = CBool(RegOFPMDE.GetValue("Splash", ShowSplash))
        ' Read before the font so that a stored font name is rebuilt at the stored size.
        FontSize = CInt(RegOFPMDE.GetValue("FontSize", FontSize))
        lFontName = CStr(RegOFPMDE.GetValue("Font", Nothing))
        If Not lFontName Is Nothing AndAlso lFontName.Length > 0 Then
            locfs = New GDIFont.LocaleFonts
            ' The stored name is applied only if that font is installed; otherwise the default
            ' font from LoadDefaults stays. The old font is disposed before it is replaced.
            If locfs.FontExists(lFontName) Then
                m_Font.Dispose()
                m_Font = Nothing
                m_Font = locfs.GetFontByName(lFontName, FontSize)
            End If
        End If
        SeparatePaths = CBool(RegOFPMDE.GetValue("Separate", SeparatePaths))
        m_MaxRecentFilesCount = CByte(RegOFPMDE.GetValue("MaxRFCount", m_MaxRecentFilesCount))
        m_MaxRecentProjsCount = CByte(RegOFPMDE.GetValue("MaxProjCount", m_MaxRecentProjsCount))
        m_LastOpenFilePath = CStr(RegOFPMDE.GetValue("LastOF", OFPDir))
        m_LastSaveFilePath = CStr(RegOFPMDE.GetValue("LastSF", OFPDir))
        LastProjPath = CStr(RegOFPMDE.GetValue("LastProj", OFPDir))
        KwdCasing = CShort(RegOFPMDE.GetValue("KwdCasing", KWD_CASING_TYPES.NORMAL))
        ' Goes through the property, so if the stored casing differs from the current one the
        ' keyword dictionary is converted.
        KwdFirstCharUpper = CBool(RegOFPMDE.GetValue("KwdFirstCharUpper", KwdFirstCharUpper))
        KwdSignfHandling = CShort(RegOFPMDE.GetValue("KwdSignfHandling", KwdSignfHandling))
        FileOnStartup = CShort(CType(RegOFPMDE.GetValue("StartupFile", FileOnStartup), Short))
        HelpSystem = CShort(CType(RegOFPMDE.GetValue("HelpSystem", HelpSystem), Short))
        SHCommentsOnly = CBool(RegOFPMDE.GetValue("SHCommentsOnly", SHCommentsOnly))
        UnderlineIncorrectCode = CBool(RegOFPMDE.GetValue("UnderlineIncorrectCode", UnderlineIncorrectCode))
        ' Passed through the Language setter, so an unknown stored code becomes English.
        Language = CStr(RegOFPMDE.GetValue("Language", Language))
        QKMStyle = CShort(CType(RegOFPMDE.GetValue("QKM", QKMStyle), Short))

        sizearr = Nothing
        ' The fallback is built from the current values in the same "enabled|language" format, so
        ' a missing entry parses back to the same settings.
        sizearr = Split(CStr(RegOFPMDE.GetValue("InfoHeaders", _
            InsertInfoHeaders.Enabled.ToString & "|" & InsertInfoHeaders.Language)), "|")
        ' A stored string without "|", or with a first part that is not a Boolean, raises here;
        ' the Catch keeps whatever was assigned before the failure.
        Try
            InsertInfoHeaders.Enabled = CBool(sizearr(0))
            InsertInfoHeaders.Language = sizearr(1)
        Catch exc
        End Try

        QKMShowInQuotes = CBool(RegOFPMDE.GetValue("QKMShowInQuotes", QKMShowInQuotes))
        VerifyClosingApp = CBool(RegOFPMDE.GetValue("VerifyClosingApp", VerifyClosingApp))

        sizearr = Nothing
        ' One part, such as the number for a maximized window, is read as a FormWindowState; two
        ' parts, such as "800|600", give a Size.
        sizearr = Split(CStr(RegOFPMDE.GetValue("WndSize", "640|480")), "|")
        If sizearr.GetLength(0) = 1 Then
            MDIFrameSize = CType(RegOFPMDE.GetValue("WndSize", FormWindowState.Maximized), FormWindowState)
        Else
            MDIFrameSize = New Size(CInt(sizearr(0)), CInt(sizearr(1)))
        End If

        sizearr = Nothing
        ' Stored as "x|y", for example "100|50" gives Point(100, 50); a missing entry gives the
        ' origin.
        sizearr = Split(CStr(RegOFPMDE.GetValue("WndLocation", "0|0")), "|")
        MDIFrameLocation = New Point(CInt(sizearr(0)), CInt(sizearr(1)))

        sizearr = Nothing

        RegOFPMDE.Close() : RegOFPMDE = Nothing
        RegUser.Close() : RegUser = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds shell registration under HKEY_CLASSES_ROOT for two executables in the startup
    ''' folder: for each, a ProgID key with icon and open command, plus an Applications entry with
    ''' friendly name, supported extensions, icon and open command. AssociateFileType points
    ''' extensions at these ProgIDs, so this normally runs before it.
    ''' </summary>
    Public Sub CreateProgIDRegKey()
        Dim HKeyRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim HOFPFileExt As Microsoft.Win32.RegistryKey
        Dim HOFPFileExeList As Microsoft.Win32.RegistryKey
        Dim HPBOFileExt As Microsoft.Win32.RegistryKey
        Dim HPboExeList As Microsoft.Win32.RegistryKey

        Dim HElem, HElem2, HElem3 As Microsoft.Win32.RegistryKey

        Try
            ' Deleting the whole tree first removes stale subkeys from an earlier registration;
            ' the ArgumentException raised when the key does not exist is ignored.
            HKeyRoot.DeleteSubKeyTree("OfpMde.3.File")
        Catch exc As ArgumentException
        End Try

        'HKEY_CLASSES_ROOT\OfpMde.3.File
        HOFPFileExt = HKeyRoot.CreateSubKey("OfpMde.3.File")
        HElem = HOFPFileExt.CreateSubKey("DefaultIcon")
        ' The ",0" suffix selects the first icon inside the executable.
        HElem.SetValue("", Application.StartupPath & "\OFPMDE.exe,0")
        HElem.Close() : HElem = Nothing

        HElem = HOFPFileExt.CreateSubKey("Shell")
        HElem2 = HElem.CreateSubKey("Open")
        HElem.Close() : HElem = Nothing
        HElem = HElem2.CreateSubKey("Command")
        HElem2.Close() : HElem2 = Nothing
        ' The executable path and "%1" are each quoted so that a file path containing spaces
        ' reaches the program as a single argument.
        HElem.SetValue("", """" & Application.StartupPath & "\OFPMDE.exe"" ""%1""")
        HElem.Close() : HElem = Nothing
        HOFPFileExt.Close() : HOFPFileExt = Nothing

        'HKEY_CLASSES_ROOT\Applications\OFPMDE.exe
        HOFPFileExeList = HKeyRoot.CreateSubKey("Applications")
        Try
            ' CreateSubKey opened the existing Applications key, so only this executable's entry
            ' is deleted and rebuilt and entries of other programs stay.
            HOFPFileExeList.DeleteSubKeyTree("OFPMDE.exe")
        Catch exc As ArgumentException
        End Try
        HElem = HOFPFileExeList.CreateSubKey("OFPMDE.exe")
        HElem2 = HElem.CreateSubKey("FriendlyAppName")
        HElem2.SetValue("", "OFP Mission Development Environment")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HElem.CreateSubKey("SupportedTypes")
        ' Each supported extension is a value name with an empty string; only the names matter.
        HElem2.SetValue(".sqs", "")
        HElem2.SetValue(".sqf", "")
        HElem2.SetValue(".sqm", "")
        HElem2.SetValue(".csv", "")
        HElem2.SetValue(".ext", "")
        HElem2.SetValue(".cpp", "")
        HElem2.SetValue(".txt", "")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HElem.CreateSubKey("DefaultIcon")
        HElem2.SetValue("", Application.StartupPath & "\OFPMDE.exe,0")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HElem.CreateSubKey("Shell")
        HElem3 = HElem2.CreateSubKey("Open")
        HElem2.Close() : HElem2 = Nothing
        HElem2 = HElem3.CreateSubKey("Command")
        HElem3.Close() : HElem3 = Nothing
        HElem2.SetValue("", """" & Application.StartupPath & "\OFPMDE.exe"" ""%1""")
        HElem2.Close() : HElem2 = Nothing
        HElem.Close() : HElem = Nothing

        'HKEY_CLASSES_ROOT\PboMng.File
        'HKEY_CLASSES_ROOT\Applications\PBOManager.exe
        Try
            ' The same ProgID, icon, command and Applications pattern is repeated for the second
            ' executable, whose only supported extension is .pbo.
            HKeyRoot.DeleteSubKeyTree("PboMng.File")
        Catch exc As ArgumentException
        End Try
        HPBOFileExt = HKeyRoot.CreateSubKey("PboMng.File")
        HElem = HPBOFileExt.CreateSubKey("DefaultIcon")
        HElem.SetValue("", Application.StartupPath & "\PBOManager.exe,0")
        HElem.Close() : HElem = Nothing

        HElem = HPBOFileExt.CreateSubKey("Shell")
        HElem2 = HElem.CreateSubKey("Open")
        HElem.Close() : HElem = Nothing
        HElem = HElem2.CreateSubKey("Command")
        HElem2.Close() : HElem2 = Nothing
        HElem.SetValue("", """" & Application.StartupPath & "\PBOManager.exe"" ""%1""")
        HElem.Close() : HElem = Nothing
        HPBOFileExt.Close() : HPBOFileExt = Nothing

        Try
            HOFPFileExeList.DeleteSubKeyTree("PBOManager.exe")
        Catch exc As ArgumentException
        End Try
        HPboExeList = HOFPFileExeList.CreateSubKey("PBOManager.exe")

        HElem2 = HPboExeList.CreateSubKey("FriendlyAppName")
        HElem2.SetValue("", "PBO Manager")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HPboExeList.CreateSubKey("SupportedTypes")
        HElem2.SetValue(".pbo", "")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HPboExeList.CreateSubKey("DefaultIcon")
        HElem2.SetValue("", Application.StartupPath & "\PBOManager.exe,0")
        HElem2.Close() : HElem2 = Nothing

        HElem2 = HPboExeList.CreateSubKey("Shell")
        HElem3 = HElem2.CreateSubKey("Open")
        HElem2.Close() : HElem2 = Nothing
        HElem2 = HElem3.CreateSubKey("Command")
        HElem3.Close() : HElem3 = Nothing
        HElem2.SetValue("", """" & Application.StartupPath & "\PBOManager.exe"" ""%1""")
        HElem2.Close() : HElem2 = Nothing
        HPboExeList.Close() : HPboExeList = Nothing

        HOFPFileExeList.Close() : HOFPFileExeList = Nothing

        HKeyRoot.Close() : HKeyRoot = Nothing
    End Sub

    ''' <summary>
    ''' Makes the extension open through one of the two ProgIDs, chosen by isPBO, while keeping the
    ''' previous handler reachable from Open With. Nothing or an empty string does nothing, and a
    ''' missing leading dot is added, so "sqs" and ".sqs" behave the same.
    ''' </summary>
    Public Sub AssociateFileType(ByVal FileType As String, Optional ByVal isPBO As Boolean = False)
        If FileType Is Nothing Then Exit Sub
        If FileType.Length = 0 Then Exit Sub
        If Not FileType(0).CompareTo("."c) = 0 Then
            FileType = "." & FileType
        End If

        Dim HKeyRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim HExt As Microsoft.Win32.RegistryKey = HKeyRoot.CreateSubKey(FileType.ToLower)
        Dim i As Integer
        Dim cLetter As Char
        Dim bNeedsChanging, bAppNeedsChanging As Boolean
        Dim sEditor, sCurrentDef As String
        Dim HOFPFileExt As Microsoft.Win32.RegistryKey
        Dim HWith, HWithNoList, HElem As Microsoft.Win32.RegistryKey
        Dim strKey As String

        ' Closing the root handle does not close HExt, which is its own open key.
        HKeyRoot.Close() : HKeyRoot = Nothing

        'modify the key in HKEY_CLASSES_ROOT
        If isPBO Then
            sEditor = "PBOManager.exe"
            sCurrentDef = "PboMng.File"
        Else
            sEditor = "OFPMDE.exe"
            sCurrentDef = "OfpMde.3.File"
        End If
        If Not HExt Is Nothing Then
            'the value of the key is the default value, and must be checked
            strKey = CStr(HExt.GetValue("", Nothing))
            If Not strKey Is Nothing Then
                ' A previous default other than ours is kept: a name ending in ".exe", checked
                ' case-insensitively and only when at least four characters long, goes into
                ' OpenWithList, which lists executables; anything else is treated as a ProgID and
                ' goes into OpenWithProgids. For example an old default "txtfile" becomes
                ' OpenWithProgids\txtfile.
                If (Not strKey.CompareTo(sEditor) = 0) AndAlso _
                    (Not strKey.CompareTo(sCurrentDef) = 0) Then
                    If strKey.Length >= 4 AndAlso _
                        strKey.ToLower.Substring(strKey.Length - 4).CompareTo(".exe") = 0 Then
                        bNeedsChanging = True
                    Else
                        bAppNeedsChanging = True
                    End If
                End If
            End If
            ' Our ProgID becomes the extension's default handler; non-PBO extensions are also
            ' marked as plain text.
            HExt.SetValue("", sCurrentDef)
            If Not isPBO Then HExt.SetValue("Content Type", "text/plain")

            'add the application to the Shell list
            HWith = HExt.CreateSubKey("OpenWithList")
            If Not HWith Is Nothing Then
                HWith.CreateSubKey(sEditor)
                If bNeedsChanging Then HWith.CreateSubKey(strKey)
                HWith.Close() : HWith = Nothing
            End If

            'add the application to the Shell list
            HWithNoList = HExt.CreateSubKey("OpenWithProgids")
            If Not HWithNoList Is Nothing Then
                HWithNoList.CreateSubKey(sCurrentDef)
                If bAppNeedsChanging Then HWithNoList.CreateSubKey(strKey)
                HWithNoList.Close() : HWithNoList = Nothing
            End If

            HExt.Close() : HExt = Nothing

        End If
        HExt = Nothing

        'now also associate the action in the Windows ShellOpen by adding a new value under key
        'HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.cpp\OpenWithList
        Dim HKeyRootU As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser
        ' The per-user Explorer list keeps executables as values named by letters a to z, with the
        ' MRUList value giving their order.
        HElem = HKeyRootU.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\")
        Dim bFilAlreadyAdded As Boolean = False
        HKeyRootU.Close() : HKeyRootU = Nothing

        Dim sOpenWithVals() As String
        If Not HElem Is Nothing Then
            HOFPFileExt = HElem.CreateSubKey(FileType.ToLower & "\OpenWithList")
            HElem.Close() : HElem = Nothing

            If Not HOFPFileExt Is Nothing Then
                sOpenWithVals = HOFPFileExt.GetValueNames
                ' The editor counts as present when any value already holds its executable name,
                ' compared case-insensitively, so repeated calls add nothing.
                For Each sName As String In sOpenWithVals
                    sCurrentDef = CStr(HOFPFileExt.GetValue(sName, Nothing))
                    If Not sCurrentDef Is Nothing Then
                        If sCurrentDef.ToLower.CompareTo(sEditor.ToLower) = 0 Then
                            bFilAlreadyAdded = True
                            Exit For
                        End If
                    End If
                Next sName

                If Not bFilAlreadyAdded Then
                    ' Finds the first letter from "a" with no value; i ends as that letter's
                    ' character code.
                    For i = Asc("a"c) To Asc("z"c)
                        cLetter = Chr(i)
                        If HOFPFileExt.GetValue(CStr(cLetter), Nothing) Is Nothing Then
                            Exit For
                        End If
                    Next i
                    HOFPFileExt.SetValue(CStr(cLetter), sEditor)

                    'reorder reg keys - every new value is inserted at the end, thus is
                    'given precedence in an Open With... dialog
                    sCurrentDef = CStr(HOFPFileExt.GetValue("MRUList", String.Empty))
                    ' i - 97 is the letter's offset from "a" and serves as the insert position;
                    ' for example with "a" and "b" taken, i is 99, cLetter is "c", and an MRUList
                    ' of "ba" becomes "bac".
                    sCurrentDef = sCurrentDef.Insert(i - 97, CStr(cLetter))
                    HOFPFileExt.SetValue("MRUList", sCurrentDef)
                End If
                HOFPFileExt.Close() : HOFPFileExt = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses AssociateFileType for one extension, but only while its default value is still our
    ''' ProgID; an extension owned by another program, or not registered at all, is left unchanged.
    ''' </summary>
    Public Sub DeassociateFileType(ByVal FileType As String, Optional ByVal isPBO As Boolean = False)
        If FileType Is Nothing Then Exit Sub
        If FileType.Length = 0 Then Exit Sub
        If Not FileType(0).CompareTo("."c) = 0 Then
            FileType = "." & FileType
        End If

        Dim HKeyRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim HExt As Microsoft.Win32.RegistryKey = HKeyRoot.OpenSubKey(FileType.ToLower, True)
        Dim HWith, HWithNoList, HAlreadyBoundBefore As Microsoft.Win32.RegistryKey
        Dim sEditor, sCurrentDef As String

        If isPBO Then
            sEditor = "PBOManager.exe"
            sCurrentDef = "PboMng.File"
        Else
            sEditor = "OFPMDE.exe"
            sCurrentDef = "OfpMde.3.File"
        End If
        If HExt Is Nothing Then
            HKeyRoot.Close() : HKeyRoot = Nothing
            Exit Sub
        End If

        'remove the association only if it belongs to us in the
        'first place
        If CStr(HExt.GetValue("", String.Empty)).CompareTo(sCurrentDef) <> 0 Then
            HExt.Close() : HExt = Nothing
            HKeyRoot.Close() : HKeyRoot = Nothing
            Exit Sub
        End If

        'remove the application from the Shell lists
        HWith = HExt.OpenSubKey("OpenWithList", True)
        If Not HWith Is Nothing Then
            HAlreadyBoundBefore = HWith.OpenSubKey(sEditor)
            If Not HAlreadyBoundBefore Is Nothing Then
                HAlreadyBoundBefore.Close() : HAlreadyBoundBefore = Nothing
                ' After our executable is removed, the remaining entries are checked in order: the
                ' first one registered under Applications becomes the extension's default value,
                ' and entries without such a registration are deleted on the way. For example with
                ' "other.exe" left and Applications\other.exe present, the default becomes
                ' "other.exe".
                HWith.DeleteSubKey(sEditor, False)

                If HWith.SubKeyCount = 0 Then 'no need to keep anything - both deleted
                    HWith.Close()
                    HExt.DeleteSubKey("OpenWithList", False)
                Else
                    While HWith.SubKeyCount > 0
                        HAlreadyBoundBefore = HKeyRoot.OpenSubKey("Applications\" & HWith.GetSubKeyNames(0))
                        If Not HAlreadyBoundBefore Is Nothing Then
                            HAlreadyBoundBefore.Close() : HAlreadyBoundBefore = Nothing
                            'reorder - change def value
                            HExt.SetValue("", HWith.GetSubKeyNames(0))
                            Exit While
                        Else
                            HWith.DeleteSubKey(HWith.GetSubKeyNames(0))
                        End If
                    End While
                    ' If every remaining entry was unregistered and deleted, the now-empty list
                    ' key is removed as well.
                    If HWith.SubKeyCount = 0 Then
                        HWith.Close()
                        HExt.DeleteSubKey("OpenWithList", False)
                    End If
                    HWith.Close()
                End If
            End If
            HWith.Close()
        End If

        'remove the application from the Shell lists
        HWithNoList = HExt.OpenSubKey("OpenWithProgids", True)
        If Not HWithNoList Is Nothing Then
            HAlreadyBoundBefore = HWithNoList.OpenSubKey(sCurrentDef)
            If Not HAlreadyBoundBefore Is Nothing Then
                HAlreadyBoundBefore.Close() : HAlreadyBoundBefore = Nothing
                ' The ProgID list is handled the same way, except that each remaining name is
                ' looked up as a ProgID directly under HKEY_CLASSES_ROOT.
                HWithNoList.DeleteSubKey(sCurrentDef, False)

                If HWithNoList.SubKeyCount = 0 Then 'no need to keep anything - both deleted
                    HWithNoList.Close()
                    HExt.DeleteSubKey("OpenWithProgids", False)
                Else
                    While HWithNoList.SubKeyCount > 0
                        HAlreadyBoundBefore = HKeyRoot.OpenSubKey( _
                            (HWithNoList.GetSubKeyNames(0)))
                        If Not HAlreadyBoundBefore Is Nothing Then
                            HAlreadyBoundBefore.Close() : HAlreadyBoundBefore = Nothing
                            'reorder - change def value
                            HExt.SetValue("", HWithNoList.GetSubKeyNames(0))
                            Exit While
                        Else
                            HWithNoList.DeleteSubKey(HWithNoList.GetSubKeyNames(0))
                        End If
                    End While
                    If HWithNoList.SubKeyCount = 0 Then
                        HWithNoList.Close()
                        HExt.DeleteSubKey("OpenWithProgids", False)
                    End If
                    HWithNoList.Close()
                End If
            End If
            HWithNoList.Close()
        End If

        ' SubKeyCount counts only subkeys, so the extension key is removed even while values such
        ' as its default or Content Type remain.
        If HExt.SubKeyCount = 0 Then 'remove the key only if empty
            HExt.Close() : HExt = Nothing
            HKeyRoot.DeleteSubKey(FileType.ToLower, False)
        Else
            HExt.Close() : HExt = Nothing
        End If

        HKeyRoot.Close() : HKeyRoot = Nothing
    End Sub

    ''' <summary>
    ''' Returns the default value of the extension's HKEY_CLASSES_ROOT key, its current ProgID or
    ''' handler name, or Nothing when that key does not exist. The extension comes from
    ''' sFileExtension when given, otherwise from GetExtFromType with a dot prepended, lowercased
    ''' either way.
    ''' </summary>
    Public Function AssociationExists(ByVal FileType As SHEditBox.DOC_TYPES, _
        Optional ByVal sFileExtension As String = Nothing) As String
        Dim sExtension As String
        Dim extKey As RegistryKey 'registry node, e.g. key
        Dim registryBase As RegistryKey 'registry root, e.g. HKEY Classes root

        If sFileExtension Is Nothing Then
            sExtension = ("."c & GetExtFromType(FileType)).ToLower
        Else
            sExtension = sFileExtension.ToLower
        End If

        registryBase = Registry.ClassesRoot
        extKey = registryBase.OpenSubKey(sExtension, False)
        If Not extKey Is Nothing Then
            AssociationExists = CStr(extKey.GetValue(""))
            extKey.Close() : extKey = Nothing
        End If
        registryBase.Close() : registryBase = Nothing
    End Function

    Public Sub CloneMe(ByRef clone As CUIProperties)
        clone = Nothing
        ' MemberwiseClone copies every field by reference, so members that would otherwise be
        ' shared are rebuilt below: Colors through its own CloneMe, the culture by reassigning
        ' Language, and the font as a new Font. The resource manager and recent-item arrays stay
        ' shared with the original.
        clone = CType(MemberwiseClone(), CUIProperties)

        'following are reference types and need to be cloned separately
        clone.Colors = Nothing
        Colors.CloneMe(clone.Colors)

        clone.Language = Language
        clone.Font = Nothing
        clone.Font = New Font(Font, Font.Style)
    End Sub

    '********************************PRIVATE SUBS START HERE********************************

    Private Function GetOFPDir() As String 'read registry
        ' Walks each subkey of a fixed vendor key under HKEY_LOCAL_MACHINE\SOFTWARE and returns
        ' the first "MAIN" value found; "C:\" is returned when that key is absent or no subkey has
        ' the value.
        Dim HKeyRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim HState As Microsoft.Win32.RegistryKey = HKeyRoot.OpenSubKey("SOFTWARE\Codemasters", False)
        Dim Subkeys() As String
        Dim HSubkey As Microsoft.Win32.RegistryKey
        Dim Res As String = "C:\"

        HKeyRoot.Close() : HKeyRoot = Nothing
        If Not HState Is Nothing Then Subkeys = HState.GetSubKeyNames() Else Return Res
        For Each subkey As String In Subkeys
            If Not subkey Is Nothing Then
                HSubkey = HState.OpenSubKey(subkey, False)
                If Not HSubkey Is Nothing AndAlso Not HSubkey.GetValue("MAIN", Nothing) Is Nothing Then
                    Res = CStr(HSubkey.GetValue("MAIN", Nothing))
                    Exit For
                End If
            End If
        Next subkey
        If Not HSubkey Is Nothing Then HSubkey.Close() : HSubkey = Nothing
        If Not HState Is Nothing Then HState.Close() : HState = Nothing
        Return Res
    End Function

    ''' <summary>
    ''' Returns the index of the first child of ParentItem whose text equals ItemText ignoring case,
    ''' or -1 when none does; children that are Nothing are skipped.
    ''' </summary>
    Private Function MenuItemExists(ByVal ParentItem As MenuItem, ByVal ItemText As String) As Short
        Dim item As MenuItem

        For i As Short = 0 To ParentItem.MenuItems.Count - 1
            item = ParentItem.MenuItems(i)
            If Not item Is Nothing Then
                If String.Compare(item.Text, ItemText, True) = 0 Then 'case-insensitive
                    Return i
                End If
            End If
        Next i
        Return -1
    End Function
End Class
