Option Explicit On 
Option Strict Off
Imports System.Windows.Forms
Imports System.Threading
Imports System.Text

' Abstract CodeInfoCollector class for CCodeInfoTimer
MustInherit Class CodeInfoCollector
    Protected m_Enc As Encoding = Encoding.Default
    Protected m_CBuf As Buffer
    Protected m_RTB As SHEditBox.RTB
    Protected m_BufText() As Byte
    Protected m_iUBound, m_iSelStart As Integer

    ' Error info column
    Protected m_ErrorInfoCol As ListView.ListViewItemCollection

    Protected Sub New(ByRef oRtb As SHEditBox.RTB)
        m_RTB = oRtb
        m_BufText = DirectCast(m_RTB.m_CharBytes, Byte())
        ' Pre-calculate upper bound because speeds up more than 500:1
        m_iUBound = m_RTB.m_CharBytes.GetUpperBound(0)

        ' Clear out the contents of the error box
        m_ErrorInfoCol = MDIFrame.lvwErrors.Items
        ' Every new collector starts with an empty error list and no error ranges.
        m_ErrorInfoCol.Clear()

        m_RTB.ClearErrorRanges()
    End Sub

    Protected Enum CHARMARKS
        CM_UNKNOWN
        CM_LETTER
        CM_NUMBER
        CM_SLASH
        CM_STAR
        CM_DQUOTE
        CM_CR
        CM_LF
        CM_LINECOMMCHAR
        CM_LABELCHAR
        CM_CROSS
        CM_TAB
        CM_LBRACE
        CM_RBRACE
        CM_BACKSLASH
        CM_UNPRINTABLE
        CM_UNDERSCORE
        CM_LCURLYBRACE
        CM_RCURLYBRACE
        CM_DOUBLEDOT
    End Enum

    ' Other characters are marked as CM_UNKNOWN

    Protected Function AnalyzeByte(ByVal OneByte As Byte) As CHARMARKS
        ' Analyzes the byte's type
        Select Case OneByte
            ' The first matching Case wins; bytes such as 127 and 162 to 191 match no Case and
            ' give CM_UNKNOWN.
            Case 65 To 90, 95, 97 To 122, 128 To 161, 192 To 255    ' A-Z, a-z and Extended Ascii + underscore are all letters
                Return CHARMARKS.CM_LETTER
            Case 48 To 57   ' Is it 0-9
                Return CHARMARKS.CM_NUMBER
            Case 34   ' Is it a double quote
                Return CHARMARKS.CM_DQUOTE
            Case 10 ' LF
                Return CHARMARKS.CM_LF
            Case 13 ' CR
                Return CHARMARKS.CM_CR
            Case 47    ' Is it a slash
                Return CHARMARKS.CM_SLASH
            Case 42    ' Is it a star
                Return CHARMARKS.CM_STAR
            Case 40        ' (
                Return CHARMARKS.CM_LBRACE
            Case 41        ' )
                Return CHARMARKS.CM_RBRACE
            Case 58        ' :
                Return CHARMARKS.CM_DOUBLEDOT
            Case 123        ' {
                Return CHARMARKS.CM_LCURLYBRACE
            Case 125        ' }
                Return CHARMARKS.CM_RCURLYBRACE
            Case 92        ' \
                Return CHARMARKS.CM_BACKSLASH
            Case 35    ' #
                Return CHARMARKS.CM_CROSS
            Case 95    ' _
                Return CHARMARKS.CM_UNDERSCORE
            ' Space (32) and tab (9) count as unprintable here.
            Case 0 To 9, 11, 12, 14 To 32 'Unprintable
                Return CHARMARKS.CM_UNPRINTABLE
                ' Mark plus sign and ampersand as CM_UNKNOWN so cannot be used with constant names
                ' because messes everything up
        End Select
        Return CHARMARKS.CM_UNKNOWN
    End Function
End Class

Friend NotInheritable Class CCodeInfoTimer
    Implements IDisposable

    ' Create and initialize timers 
    Private WithEvents EventTimer As New System.Windows.Forms.Timer ' Constructor - Creates the timer
    Private m_Timer As Threading.Timer
    Private m_RTB As SHEditBox.RTB
    Private exitFlag As Boolean
    Private timerDelegate As New TimerCallback(AddressOf GetCodeInfoCallback)

    ' Tree view of code info
    Friend m_arrNewTreeNodes() As TreeNode
    Friend m_arrNewListItems() As ListViewItem

    ' Things to do when the Timer disposes
    Friend Event TimerDisposed()

	Friend Sub New(ByVal oRTB As SHEditBox.RTB)
		m_RTB = oRTB
		' Due time 0 with period -1 runs the callback once, right away, on a thread-pool thread,
		' with the document as its state.
		m_Timer = New Threading.Timer(timerDelegate, m_RTB, 0, -1)
		' The Windows Forms timer ticks on the UI thread, so waiting for the worker and raising
		' TimerDisposed both happen there.
		EventTimer.Enabled = True
	End Sub

	Private Sub GetCodeInfoCallback(ByVal oRTB As Object) ' prototype as System.Threading.TimerCallback
		Dim pCodeInfo As CodeInfoCollector
		' Errors are ignored, so that none ends the process from the thread pool and exitFlag is
		' still set for the Tick loop to end.
		On Error Resume Next

		' The collectors fill the main frame's lists and ask the editor for lines. Windows runs such
		' window messages on the window's own thread; Mono's controls need Invoke for that.
		If MDIFrame.InvokeRequired Then
			MDIFrame.Invoke(timerDelegate, New Object() {oRTB})
			Exit Sub
		End If

		' Late-bound under Option Strict Off; other document types create no collector but still
		' end the wait.
		Select Case oRTB.m_DocType
			Case SHEditBox.DOC_TYPES.SQS
				pCodeInfo = New CodeInfoCollectorSQS(oRTB, m_arrNewListItems)
			Case SHEditBox.DOC_TYPES.SQF
				pCodeInfo = New CodeInfoCollectorSQF(oRTB)
			Case SHEditBox.DOC_TYPES.EXT, SHEditBox.DOC_TYPES.SQM, SHEditBox.DOC_TYPES.CNF, SHEditBox.DOC_TYPES.CPP, SHEditBox.DOC_TYPES.H
				pCodeInfo = New CodeInfoCollectorEXT(oRTB, m_arrNewTreeNodes)
		End Select

		m_Timer.Dispose()
		m_Timer = Nothing

		' Halt time
		exitFlag = True

	End Sub

	Private Sub EventTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventTimer.Tick
		' Disabled first so this handler runs only once; the loop keeps the UI pumping messages
		' until the worker sets exitFlag.
		EventTimer.Enabled = False
		While exitFlag = False
			Application.DoEvents()
		End While
		RaiseEvent TimerDisposed()
	End Sub

#Region " CCodeInfoTimer IDispose Interface Implementation "
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Protected Sub Dispose(ByVal disposing As Boolean)
		' Special processing for disposing is true
		If disposing Then
			' Once exitFlag is set, the callback has already disposed m_Timer and cleared it.
			If exitFlag = False Then m_Timer.Dispose()
			EventTimer.Dispose()
		End If

		' Clean up as usual
		m_Timer = Nothing
		EventTimer = Nothing
		timerDelegate = Nothing
		m_Timer = Nothing
		m_RTB = Nothing
		' Arrays of treenodes and list items
		m_arrNewTreeNodes = Nothing
		m_arrNewListItems = Nothing
		exitFlag = False
	End Sub
#End Region

End Class
