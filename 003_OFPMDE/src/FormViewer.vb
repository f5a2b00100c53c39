' Builds and shows a formatted help page for one scripting command, and loads the command
' descriptions from an XML file into a named collection. BisXmlHelpParser walks the XML with a
' forward-only reader and fills a BisCommandsCollection with COMMAND_INFO values. CFormViewer
' takes one such value and appends its sections to a read-only rich text box, styling each block
' through rich edit character-format messages. The code keeps one selection pattern throughout:
' record a start offset, append text, record the end offset, select that range, change its format,
' then collapse the selection at the end so the next append starts unstyled.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

Public Class CFormViewer

    ''' <summary>
    ''' InitializeComponent must run before the format query below, because that query sends a
    ''' message to the text box's window handle.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Hide()

        RTB.ReadOnly = True
        RTB.Cursor = System.Windows.Forms.Cursors.Arrow
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

        ' With the selection flag False the query reads the control's default character format,
        ' not the current selection's. That format becomes the baseline that SetDefaultCharFormat
        ' restores between sections.
        GetCharFormat(m_defCF)

    End Sub

    ''
    'Display selected command from ToolBox
    Friend Sub ShowCommandTopic(ByVal cmdi As BisCommandsCollection.COMMAND_INFO)
        ' The text is rebuilt from empty on each call, so only the most recently passed command is
        ' shown.
        RTB.Clear()
        FormatTopicCommand(cmdi)
        ' Show alone does not restore a minimized window, so the state is reset first.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        ' Every append leaves the caret at the end of the text, so it is moved back to the first
        ' character before the form appears.
        RTB.SelectionStart = 0
        Me.Show()
        SetForegroundWindow(Me.Handle)
    End Sub

    ''
    'Format RichTextBox text for command topic (fonts, alignment, ...)
    ' in assistant form
    Private Sub FormatTopicCommand(ByVal cmdi As BisCommandsCollection.COMMAND_INFO)
        ' Any failing formatting call is skipped and the method carries on, so the unlock at
        ' LUW_CleanExit is still reached.
        On Error Resume Next

        ' Repainting of the text box is frozen while the many appends and selection changes run.
        ' The matching call at the end releases the freeze.
        LockWindowUpdate(RTB.Handle)

        'No command
        If cmdi.name Is Nothing Then
            ' A command with no name gets an empty page, but the jump still passes through the
            ' unlock.
            GoTo LUW_CleanExit
        End If

        'In case of code some modifications to text format
        'TitleTopic : Name of command as title
        RTB.AppendText(cmdi.name)
        'Prepare Selection Range
        Dim chr As CHARRANGE
        ' The title is the only text so far, so its range starts at 0. For a name of "abs", cpMin
        ' is 0 and cpMax is 3.
        chr.cpMin = 0
        chr.cpMax = RTB.TextLength
        'font bold
        SetBlockBold(chr, True)
        'font color
        SetBlockColor(chr, Color.YellowGreen)
        'font alignment
        SetBlockAlignment(chr, HorizontalAlignment.Center)
        'underline
        SetBlockUnderline(chr, True)
        'Spacing between paragraphs
        RTB.AppendText(StrDup(2, vbLf))
        'default format and text color
        SetDefaultCharFormat(True)

        'Syntax for the command
        'title
        chr.cpMin = RTB.TextLength
        ' Each heading is measured by its TextLength before and after the append, so exactly the
        ' heading characters are made bold.
        RTB.AppendText("Syntax : ")
        chr.cpMax = RTB.TextLength
        SetBlockBold(chr, True)
        'Command syntax
        RTB.AppendText(vbLf + ControlChars.Tab)
        ' After SetBlockBold the caret sits at the end of the bold run and would pass bold on to
        ' the next append. Resetting the insertion-point format here keeps the body text plain.
        SetDefaultCharFormat(True)
        Dim s As String = String.Empty
        ' The syntax line is built as "loper name roper". For loper "a", name "abs" and roper "b"
        ' it gives "a abs b". With only a right operand it gives "abs b", and with no left or
        ' right operand it gives "abs ".
        If Not cmdi.loper Is Nothing Then s = cmdi.loper + " "
        s = s + cmdi.name + " "
        If Not cmdi.roper Is Nothing Then s = s + cmdi.roper
        chr.cpMin = RTB.TextLength
        RTB.AppendText(s)
        chr.cpMax = RTB.TextLength

        'List of operand types (with operand separator if any)
        If Not (cmdi.loper Is Nothing) Or Not (cmdi.roper Is Nothing) Then
            'Spacing between paragraphs
            RTB.AppendText(StrDup(2, vbLf))
            'default format and text color
            SetDefaultCharFormat(True)

            'title
            chr.cpMin = RTB.TextLength
            RTB.AppendText("Operand types : ")
            chr.cpMax = RTB.TextLength
            SetBlockBold(chr, True)
            'text : left operand type
            RTB.AppendText(vbLf + ControlChars.Tab)
            SetDefaultCharFormat(True)
            s = String.Empty
            ' Each operand line is "operand : type", with either part allowed to be absent. For
            ' roper "x" and ropertype "Number" the line is "x : Number". A type with no operand
            ' name gives " : Number".
            If Not (cmdi.loper Is Nothing) Then s = cmdi.loper
            If Not (cmdi.lopertype Is Nothing) Then s = s + " : " + cmdi.lopertype
            ' A new line and tab are added only after a non-empty left operand line. When there is
            ' no left operand, the right operand line follows the first tab directly.
            If Not (0 = s.CompareTo(String.Empty)) Then
                chr.cpMin = RTB.TextLength
                RTB.AppendText(s)
                chr.cpMax = RTB.TextLength
                'text : right operand type
                RTB.AppendText(vbLf + ControlChars.Tab)
            End If
            s = String.Empty
            If Not (cmdi.roper Is Nothing) Then s = cmdi.roper
            If Not (cmdi.ropertype Is Nothing) Then s = s + " : " + cmdi.ropertype
            If Not (0 = s.CompareTo(String.Empty)) Then
                chr.cpMin = RTB.TextLength
                RTB.AppendText(s)
                chr.cpMax = RTB.TextLength
            End If
        End If

        'Game version needed for command
        'Only for 1.75 and 1.96 commands
        If Not cmdi.since Is Nothing Then
            'Spacing between paragraph
            RTB.AppendText(StrDup(2, vbLf))
            'default format and text color
            SetDefaultCharFormat(True)

            'title
            chr.cpMin = RTB.TextLength
            RTB.AppendText("Compatibility : ")
            chr.cpMax = RTB.TextLength
            SetBlockBold(chr, True)
            'text
            RTB.AppendText(vbLf + ControlChars.Tab)
            SetDefaultCharFormat(True)
            s = String.Empty
            If Not (cmdi.since Is Nothing) Then s = "Version " + cmdi.since + " required"
            If Not (0 = s.CompareTo(String.Empty)) Then
                chr.cpMin = RTB.TextLength
                RTB.AppendText(s)
                chr.cpMax = RTB.TextLength
            End If
        End If

        'Return value type
        'Spacing between paragraphs
        RTB.AppendText(StrDup(2, vbLf))
        'default format and text color
        SetDefaultCharFormat(True)

        'title
        chr.cpMin = RTB.TextLength
        ' This section and Description are always written. When the field is Nothing, only the
        ' bold heading and an empty tabbed line appear.
        RTB.AppendText("Type of returned value : ")
        chr.cpMax = RTB.TextLength
        SetBlockBold(chr, True)
        'text
        RTB.AppendText(StrDup(1, vbLf) + ControlChars.Tab)
        SetDefaultCharFormat(True)
        s = String.Empty
        If Not (cmdi.returntype Is Nothing) Then s = cmdi.returntype
        If Not (0 = s.CompareTo(String.Empty)) Then
            chr.cpMin = RTB.TextLength
            RTB.AppendText(s)
            chr.cpMax = RTB.TextLength
        End If

        'Description
        'Spacing between paragraphs
        RTB.AppendText(StrDup(2, vbLf))
        'default format and text color
        SetDefaultCharFormat(True)

        'title
        chr.cpMin = RTB.TextLength
        RTB.AppendText("Description : ")
        chr.cpMax = RTB.TextLength
        SetBlockBold(chr, True)
        'text
        RTB.AppendText(StrDup(1, vbLf) + ControlChars.Tab)
        SetDefaultCharFormat(True)
        s = String.Empty
        If Not (cmdi.description Is Nothing) Then s = cmdi.description
        If Not (0 = s.CompareTo(String.Empty)) Then
            chr.cpMin = RTB.TextLength
            RTB.AppendText(s)
            chr.cpMax = RTB.TextLength
        End If

        'Example
        If Not (cmdi.example Is Nothing) Then
            'Spacing between paragraphs
            RTB.AppendText(StrDup(2, vbLf))
            'default format and text color
            SetDefaultCharFormat(True)

            'title
            chr.cpMin = RTB.TextLength
            RTB.AppendText("Example : ")
            chr.cpMax = RTB.TextLength
            SetBlockBold(chr, True)
            'text example
            RTB.AppendText(StrDup(1, vbLf) + ControlChars.Tab)
            SetDefaultCharFormat(True)
            s = String.Empty
            If Not (cmdi.example Is Nothing) Then s = cmdi.example
            If Not (0 = s.CompareTo(String.Empty)) Then
                chr.cpMin = RTB.TextLength
                RTB.AppendText(s)
                chr.cpMax = RTB.TextLength
            End If
            'text result
            s = String.Empty
            ' The example result is appended on the same line as the example, so example "abs -3"
            ' with result "3" reads "abs -3 ; result is 3".
            If Not (cmdi.exResult Is Nothing) Then s = " ; result is " + cmdi.exResult
            If Not (0 = s.CompareTo(String.Empty)) Then
                chr.cpMin = RTB.TextLength
                RTB.AppendText(s)
                chr.cpMax = RTB.TextLength
            End If
        End If

        'Definitive spacing : one paragraph prior to next topic
        ' RichTextBox automatically add 1 at the end of the text
        RTB.AppendText(vbLf)

LUW_CleanExit:
        ' Passing a null handle ends the repaint freeze started at the top of the method.
        LockWindowUpdate(CType(Nothing, IntPtr))

    End Sub

#Region "RTB Format Properties & Methods "

    '' Variables to manage RTB text font, color, ...
    ' default character format
    Private m_defCF As CHARFORMAT2

    ''
    'Select text RTB
    Private Sub SelectRange(ByVal SelectionRange As CHARRANGE)

        'Passes a pointer to a CHARRANGE structure with the range to select (EM_EXSETSEL).
        SendMessage(RTB.Handle, &H437, 0, SelectionRange)

    End Sub

    ''
    'Get default CharFormat properties
    Private Function GetCharFormat(ByRef cf As CHARFORMAT2, Optional ByVal bSelection As Boolean = False) As Integer

        ' Returns 0 on failure, or nonzero on success.
        Dim iSel As Integer = Math.Abs(CInt(bSelection))
        ' The rich edit control needs cbSize to hold the structure size before it fills in the
        ' format. This also sets cbSize for callers that later pass the same structure to
        ' SetCharFormat.
        cf.cbSize = Marshal.SizeOf(cf)

        ' The control writes the format back into cf, which is passed ByRef, and the message
        ' result is returned unchanged.
        GetCharFormat = SendMessage(RTB.Handle, EM_GETCHARFORMAT, iSel, cf)

    End Function

    ''
    'Set default CharFormat properties
    Private Function SetCharFormat(ByVal cf As CHARFORMAT2, Optional ByVal bSelection As Boolean = False) As Integer

        ' SetCharFormat does not set cbSize itself. Callers must pass a structure that already
        ' went through GetCharFormat, or a copy of m_defCF.
        Dim dwSet As Integer

        ' In VB, CInt(True) is -1, so Math.Abs maps True to 1 (act on the selection) and False to
        ' 0 (act on the default format).
        dwSet = Math.Abs(CInt(bSelection))

        SetCharFormat = SendMessage(RTB.Handle, EM_SETCHARFORMAT, dwSet, cf)
        ' Pending window messages are processed after every format change.
        Windows.Forms.Application.DoEvents()

    End Function

    ''
    'Text default format and color
    Private Sub SetDefaultCharFormat(ByVal bSelection As Boolean)

        ' The stored default format is the starting point, so only the bold, colour and underline
        ' changes below differ from the control's default.
        Dim cf As CHARFORMAT2 = m_defCF

        ' Setting the mask bits makes the control apply all three attributes, so cleared effect
        ' bits actually remove bold and underline rather than being ignored.
        cf.dwMask = cf.dwMask Or CFM_BOLD Or CFM_COLOR Or CFM_UNDERLINE

        ' Remove auto color, bold or underline tag possible on current selection.
        If CFE_AUTOCOLOR = (cf.dwEffects And CFE_AUTOCOLOR) Then cf.dwEffects = cf.dwEffects Xor CFE_AUTOCOLOR
        ' The Xor runs only when the bit is set, so it always clears the bit and never turns it
        ' on.
        If CFE_BOLD = (cf.dwEffects And CFE_BOLD) Then cf.dwEffects = cf.dwEffects Xor CFE_BOLD
        If CFE_UNDERLINE = (cf.dwEffects And CFE_UNDERLINE) Then cf.dwEffects = cf.dwEffects Xor CFE_UNDERLINE

        ' Auto colour was cleared above, so this explicit colour takes effect. It puts back the
        ' control's foreground colour after a coloured title.
        cf.crTextColor = ColorTranslator.ToWin32(RTB.ForeColor)
        ' This resets the paragraph at the caret to left alignment. Without it, text after the
        ' centered title paragraph could keep the centering.
        RTB.SelectionAlignment = HorizontalAlignment.Left

        SetCharFormat(cf, bSelection)

    End Sub

    ''
    'Update text font bold to specific range
    Private Sub SetBlockBold(ByVal ChRg As CHARRANGE, ByVal bSet As Boolean)

        ' Sets or clear bold flag in specified text block
        ' Select passed range.
        SelectRange(ChRg)

        ' The structure starts zeroed and is filled from the current selection. The returned mask
        ' then shows which attributes are uniform across the range.
        Dim cf As CHARFORMAT2
        GetCharFormat(cf, True)

        ' Adding CFM_BOLD makes the control apply the bold bit even if the selection had mixed
        ' bold before.
        cf.dwMask = cf.dwMask Or CFM_BOLD
        If (bSet) Then
            cf.dwEffects = cf.dwEffects Or CFE_BOLD
        Else
            If CFE_BOLD = (cf.dwEffects And CFE_BOLD) Then
                cf.dwEffects = cf.dwEffects Xor CFE_BOLD
            End If
        End If

        SetCharFormat(cf, True)

        ' Collapsing the selection at the block's end leaves the caret after the styled text,
        ' ready for the next AppendText.
        RTB.SelectionLength = 0
        RTB.SelectionStart = ChRg.cpMax

    End Sub

    ''
    'Update text color to specific range
    Private Sub SetBlockColor(ByVal ChRg As CHARRANGE, ByVal c As Color)

        ' Set or change color in specified text block
        ' Select passed range.
        SelectRange(ChRg)

        Dim cf As CHARFORMAT2
        GetCharFormat(cf, True)

        cf.dwMask = cf.dwMask Or CFM_COLOR
        ' While auto colour is on, the control ignores crTextColor, so the flag must be cleared
        ' for the new colour to show.
        If CFE_AUTOCOLOR = (cf.dwEffects And CFE_AUTOCOLOR) Then
            cf.dwEffects = cf.dwEffects Xor CFE_AUTOCOLOR
        End If
        ' ToWin32 converts the .NET colour into the native colour value the message expects.
        cf.crTextColor = ColorTranslator.ToWin32(c)

        SetCharFormat(cf, True)

        RTB.SelectionLength = 0
        RTB.SelectionStart = ChRg.cpMax

    End Sub

    ''
    'Update text alignment to specific range
    Private Sub SetBlockAlignment(ByVal ChRg As CHARRANGE, ByVal alignment As HorizontalAlignment)

        SelectRange(ChRg)

        ' Alignment is a paragraph property, so it applies to every paragraph the selected range
        ' touches.
        RTB.SelectionAlignment = alignment

        RTB.SelectionLength = 0
        RTB.SelectionStart = ChRg.cpMax

    End Sub

    ''
    'Update text underline to specific range
    Private Sub SetBlockUnderline(ByVal ChRg As CHARRANGE, ByVal bSet As Boolean)

        ' Sets or clears the underline attribute for the specified text block
        ' Select passed range.
        SelectRange(ChRg)

        Dim cf As CHARFORMAT2
        GetCharFormat(cf, True)

        cf.dwMask = cf.dwMask Or CFM_UNDERLINE
        If (bSet) Then
            cf.dwEffects = cf.dwEffects Or CFE_UNDERLINE
        Else
            If CFE_UNDERLINE = (cf.dwEffects And CFE_UNDERLINE) Then
                cf.dwEffects = cf.dwEffects Xor CFE_UNDERLINE
            End If
        End If

        SetCharFormat(cf, True)

        RTB.SelectionLength = 0
        RTB.SelectionStart = ChRg.cpMax

    End Sub

#End Region

    ''' <summary>
    ''' Runs on this form's own Disposed event and sets BISHelp to Nothing at that point.
    ''' </summary>
    Private Sub frmXMLHelpViewer_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        BISHelp = Nothing
    End Sub
End Class

#Region " RTB properties Simple Forward compatibility "

''' <summary>
''' A rich text box whose caret is hidden again after every message the base control handles.
''' </summary>
Friend Class RTBTopic
    Inherits Windows.Forms.RichTextBox

    ''
    'Retrieve HideCaret API
    Private Declare Function HideCaret Lib "user32" (ByVal hwnd As IntPtr) As Boolean

    ''
    'Hide Caret for RichTextBox (problem with my version)
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base control handles the message first, because many messages show or move the
        ' caret. Hiding it afterwards keeps the caret out of view.
        MyBase.WndProc(m)
        HideCaret(Me.Handle)
    End Sub

End Class

#End Region

#Region " Structure used to store list of Bis scripting commands "
''' <summary>
''' A typed list of COMMAND_INFO values, reachable by position or by case-insensitive command name.
''' </summary>
Friend Class BisCommandsCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Every field is a plain string that stays Nothing when the XML gives no element for it. The
    ''' viewer skips or leaves empty the sections for Nothing fields.
    ''' </summary>
    Friend Structure COMMAND_INFO
        Public name As String
        Public loper As String
        Public lopertype As String
        Public roper As String
        Public ropertype As String
        Public since As String
        Public returntype As String
        Public description As String
        Public example As String
        Public exResult As String
        ''
        'Default
        Public Overrides Function ToString() As String
            ' A nameless entry still shows a fixed text instead of an empty string.
            If name Is Nothing OrElse name.Length = 0 Then
                Return "COMMAND_INFO"
            Else
                Return name
            End If
        End Function
    End Structure

    ''
    'Indexer
    Default Public Property Item(ByVal index As Integer) As COMMAND_INFO
        Get
            ' The stored value is boxed, so the cast returns a copy. Changing the returned
            ' structure does not change the entry in the list.
            Return CType(List.Item(index), COMMAND_INFO)
        End Get
        Set(ByVal Value As COMMAND_INFO)
            List.Item(index) = Value
        End Set
    End Property

    ''
    'Overload indexer (named)
    Default Public Property Item(ByVal commandName As String) As COMMAND_INFO
        Get
            ' The lookup returns the first entry whose name matches, ignoring case. With duplicate
            ' names, only the earliest entry is reachable here.
            Dim itm As Integer = GetItemIdByCommandName(commandName)
            If itm > -1 Then
                Return CType(List.Item(itm), COMMAND_INFO)
            Else
                Throw New ArgumentException("Specified commandName doesn't exists in the collection", "commandName")
            End If
        End Get
        Set(ByVal Value As COMMAND_INFO)
            ' The found entry is replaced as a whole, so a Value with a different name renames
            ' that slot.
            Dim itm As Integer = GetItemIdByCommandName(commandName)
            If itm > -1 Then
                List.Item(itm) = Value
            Else
                Throw New ArgumentException("Specified commandName doesn't exists in the collection", "commandName")
            End If
        End Set
    End Property

    ''
    'Add item
    Public Function Add(ByVal item As COMMAND_INFO) As Integer
        Return (List.Add(item))
    End Function

    Public Function Add(ByVal commandName As String) As Integer
        ' Only the name is set. All other fields stay Nothing until they are assigned.
        Dim f As New COMMAND_INFO
        f.name = commandName
        Return Add(f)
    End Function

    ''
    'Test if item is in
    Public Function IndexOf(ByVal value As COMMAND_INFO) As Integer
        ' The list compares structures with Equals, which for a structure compares field values,
        ' so a match needs every field equal.
        Return (List.IndexOf(value))
    End Function

    ''
    ' Insert item in the collection
    Public Sub Insert(ByVal index As Integer, ByVal value As COMMAND_INFO)
        List.Insert(index, value)
    End Sub

    ''
    'Remove item
    Public Sub Remove(ByVal value As COMMAND_INFO)
        List.Remove(value)
    End Sub

    Public Sub Remove(ByVal commandName As String)
        ' Looks the entry up by name first, so an unknown name throws the ArgumentException from
        ' the named indexer before anything is removed.
        Dim f As COMMAND_INFO = Item(commandName)
        List.Remove(f)
    End Sub

    ''
    'Test if item is in
    Public Function Contains(ByVal value As COMMAND_INFO) As Boolean
        Return (List.Contains(value))
    End Function

    Public Function CommandExists(ByVal commandName As String) As Boolean
        ' When no entry matches, the function ends without a Return and gives the default False.
        If GetItemIdByCommandName(commandName) > -1 Then Return True
    End Function

    ''
    'Return index of item in collection from Name
    Private Function GetItemIdByCommandName(ByVal commandName As Object) As Integer
        ' An empty collection answers -1 at once.
        If Me.Count = 0 Then
            Return -1
        End If

        Dim i As Integer
        Dim f As COMMAND_INFO
        For i = 0 To Me.List.Count - 1 Step 1
            f = CType(List.Item(i), COMMAND_INFO)
            ' String.Compare with ignoreCase True matches "ABS" to "abs". A Nothing name matches
            ' only an entry whose name is also Nothing.
            If String.Compare(f.name, CType(commandName, String), True) = 0 Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''
    'Collection Validation
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' CollectionBase calls this before Add and Insert store a value. The throw aborts the
        ' insert, so the list holds only COMMAND_INFO values.
        If Not (TypeOf value Is COMMAND_INFO) Then
            Throw New System.ArgumentException("value must be of type COMMAND_INFO or valid command name.", "value")
        End If
    End Sub

    ''
    'Collection Validation
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        ' Also called before a removal, so removing a value of another type throws instead of
        ' being silently ignored.
        If Not (TypeOf value Is COMMAND_INFO) Then
            Throw New System.ArgumentException("value must be of type COMMAND_INFO or valid command name.", "value")
        End If
    End Sub


End Class
#End Region

#Region " XML Help parser "
''' <summary>
''' Reads command descriptions from one XML file whose path is checked when the object is built.
''' </summary>
Friend Class BisXmlHelpParser

    Private m_XmlFile As String

    ''
    'Init XmlHelparse with data needed 
    Friend Sub New(ByVal XmlFileToRead As String)
        ' The path must be non-empty, must point to an existing file and must have a .xml
        ' extension in any letter case. "help.Xml" passes, while "help.xml.bak" fails.
        If XmlFileToRead Is Nothing OrElse XmlFileToRead.Length = 0 _
        OrElse Not System.IO.File.Exists(XmlFileToRead) _
        OrElse Not (New System.IO.FileInfo(XmlFileToRead).Extension.ToUpper = ".XML") Then
            Throw New System.ArgumentException("XmlFileToRead must be a full valid path and name to" +
            Environment.NewLine + "a XML File with the BIS Scripting Commands description.", "XmlFileToRead")
        Else
            m_XmlFile = XmlFileToRead
        End If
    End Sub


    ''
    'Get commands description from XML file
    Friend Sub GetCommands(ByRef bcc As BisCommandsCollection)

        ' Errors while reading are not passed to the caller, and entries added before a failure
        ' stay in the collection.
        On Error Resume Next

        Dim XmlCmdListStart As Boolean
        Dim XmlCmdListDone As Boolean
        ' Set when the last read already moved the reader to the next node.
        Dim XmlNodeRead As Boolean

        Dim cmdi As BisCommandsCollection.COMMAND_INFO

        ' The reader is forward-only, so each node is seen once, in document order.
        Dim XMLInput As System.Xml.XmlTextReader = New System.Xml.XmlTextReader(m_XmlFile)
        ' With no resolver, external resources referenced by the document are not fetched.
        XMLInput.XmlResolver = Nothing

        ' The collection is passed ByRef, so a Nothing argument is replaced by a new collection
        ' the caller receives. An existing one is emptied first.
        If bcc Is Nothing Then
            bcc = New BisCommandsCollection
        Else
            bcc.Clear()
        End If

        ' ReadElementString, ReadInnerXml and ReadEndElement already move to the next node.
        ' XmlNodeRead then skips Read for one pass, so that node is not skipped.
        Do Until XmlCmdListDone OrElse Not (XmlNodeRead OrElse XMLInput.Read)
            XmlNodeRead = False
            If XMLInput.NodeType = System.Xml.XmlNodeType.Element Then
                'Find commandlist
                If Not XmlCmdListStart Then
                    ' Elements before the first element named commandlist are ignored. Element
                    ' names are matched case-sensitively.
                    If XMLInput.Name.CompareTo("commandlist") = 0 Then XmlCmdListStart = True
                Else
                    ' The flag is set in advance for the reading cases. The cases that do not
                    ' consume the element clear it again.
                    XmlNodeRead = True
                    Select Case XMLInput.Name
                        Case "command"
                            ' A fresh structure clears all fields left over from the previous
                            ' command. The reader then steps into the command's children.
                            cmdi = New BisCommandsCollection.COMMAND_INFO
                            XmlNodeRead = False
                        Case "name"
                            cmdi.name = XMLInput.ReadElementString
                        Case "loper"
                            cmdi.loper = XMLInput.ReadElementString
                        Case "lopertype"
                            cmdi.lopertype = XMLInput.ReadElementString
                        Case "roper"
                            cmdi.roper = XMLInput.ReadElementString
                        Case "ropertype"
                            cmdi.ropertype = XMLInput.ReadElementString
                        Case "since"
                            cmdi.since = XMLInput.ReadElementString
                        Case "returntype"
                            cmdi.returntype = XMLInput.ReadElementString
                        Case "description"
                            ' The inner markup is kept and then the cl, ar, f and t tags are
                            ' stripped, leaving their text. For example, "<f>abs</f> of x" becomes
                            ' "abs of x".
                            Dim s As String = XMLInput.ReadInnerXml
                            s = s.Replace("<cl>", "")
                            s = s.Replace("</cl>", "")
                            s = s.Replace("<ar>", "")
                            s = s.Replace("</ar>", "")
                            s = s.Replace("<f>", "")
                            s = s.Replace("</f>", "")
                            s = s.Replace("<t>", "")
                            s = s.Replace("</t>", "")
                            cmdi.description = s
                        Case "example"
                            cmdi.example = XMLInput.ReadElementString
                        Case "exResult"
                            cmdi.exResult = XMLInput.ReadElementString
                        ' An unknown element is not consumed, so the next Read moves into its
                        ' children, and any known element names inside are still picked up.
                        Case Else
                            XmlNodeRead = False
                    End Select
                End If
            ElseIf XMLInput.NodeType = System.Xml.XmlNodeType.EndElement Then
                ' The end of commandlist stops the loop, and nothing after it is read.
                If XMLInput.Name = "commandlist" Then
                    XmlCmdListDone = True
                ElseIf XMLInput.Name = "command" Then
                    ' The structure is boxed into the list as a copy, so later changes to cmdi do
                    ' not alter this entry.
                    bcc.Add(cmdi)
                    ' ReadEndElement moves past the end tag, so the flag stops the loop from
                    ' calling Read again.
                    XMLInput.ReadEndElement()
                    XmlNodeRead = True
                Else : XMLInput.ReadEndElement()
                    XmlNodeRead = True
                End If
            End If
        Loop

        XMLInput.Close()

    End Sub

End Class
#End Region
