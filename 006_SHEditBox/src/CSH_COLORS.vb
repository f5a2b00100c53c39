''' <summary>
''' Stores the colors for seven highlighting categories: plain text, keywords, comments, quotes,
''' labels, incorrect text and selected text. Each color is kept twice, as a .NET Color and as a
''' Win32 color integer produced by ColorTranslator. Every property setter writes one form and
''' recomputes the other at once, so the two fields of a pair agree after any set. GetColor picks
''' either form by category, and CloneMe hands out a separate copy.
''' </summary>
Public NotInheritable Class CSH_COLORS

    ''' <summary>
    ''' Selects the form GetColor returns: NET gives a boxed Color, WIN32 a boxed Integer.
    ''' </summary>
    Enum COLOR_VALUE_TYPES As Integer
        NET = 0
        WIN32
    End Enum

    ''' <summary>
    ''' Categories accepted by GetColor; each member maps to one Color field and one Integer field
    ''' below.
    ''' </summary>
    Enum COLOR_TYPES As Integer
        TEXT = 0
        KEYWORD
        COMMENT
        QUOTE
        LABEL
        INCORRECT
        SELECTED_TEXT
    End Enum

    ''' <summary>
    ''' Has no initializer, so it starts as the default Color (Color.Empty); the constructor does
    ''' not convert it, and m_iText stays 0 until Text or TextWin32 is set.
    ''' </summary>
    Private m_Text As Color
    Private m_Keywords As Color = Drawing.Color.Blue
    Private m_Comments As Color = Drawing.Color.Green
    Private m_Quotes As Color = Drawing.Color.Magenta
    Private m_Label As Color = Drawing.Color.Navy
    Private m_Incorrect As Color = Drawing.Color.Red
    Private m_SelectedText As Color = Drawing.Color.Yellow

    ''' <summary>
    ''' Win32 mirrors of the Color fields, in the layout ColorTranslator.ToWin32 produces: red in
    ''' the low byte, green in the next, blue in the third, so Color.Blue becomes 255 &lt;&lt; 16 =
    ''' 16711680.
    ''' </summary>
    Private m_iText As Integer
    Private m_iKeywords As Integer
    Private m_iComments As Integer
    Private m_iQuotes As Integer
    Private m_iLabel As Integer
    Private m_iIncorrect As Integer
    Private m_iSelectedText As Integer

    ''' <summary>
    ''' Field initializers run before this body, so the six default Colors already exist when they
    ''' are converted here; text is the one pair left unconverted.
    ''' </summary>
    Public Sub New()
        'Set WIN32 colors
        m_iKeywords = ColorTranslator.ToWin32(m_Keywords)
        m_iComments = ColorTranslator.ToWin32(m_Comments)
        m_iQuotes = ColorTranslator.ToWin32(m_Quotes)
        m_iLabel = ColorTranslator.ToWin32(m_Label)
        m_iIncorrect = ColorTranslator.ToWin32(m_Incorrect)
        m_iSelectedText = ColorTranslator.ToWin32(m_SelectedText)
    End Sub

    ''' <summary>
    ''' Returns Object because the result is either a Color or an Integer, so callers must cast to
    ''' the type that matches enmValueType. Called with no arguments it yields the Win32 text color.
    ''' </summary>
    Function GetColor(Optional ByVal enmColorType As COLOR_TYPES = COLOR_TYPES.TEXT, _
                      Optional ByVal enmValueType As COLOR_VALUE_TYPES = COLOR_VALUE_TYPES.WIN32) As Object

        Select Case enmColorType
            Case COLOR_TYPES.KEYWORD
                ' Any value other than NET, including an undefined one, falls to the Win32 branch.
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Keywords
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iKeywords
                End If
            Case COLOR_TYPES.COMMENT
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Comments
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iComments
                End If
            Case COLOR_TYPES.QUOTE
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Quotes
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iQuotes
                End If
            Case COLOR_TYPES.LABEL
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Label
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iLabel
                End If
            Case COLOR_TYPES.INCORRECT
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Incorrect
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iIncorrect
                End If
            Case COLOR_TYPES.SELECTED_TEXT
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_SelectedText
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iSelectedText
                End If
            ' Also catches integers cast to COLOR_TYPES that match no member, so an unknown
            ' category yields the text color rather than an error.
            Case Else 'COLOR_TYPES.TEXT
                If enmValueType = COLOR_VALUE_TYPES.NET Then
                    Return m_Text
                Else 'COLOR_VALUE_TYPES.WIN32
                    Return m_iText
                End If
        End Select
    End Function
    '---------------------------------------------------------------------------
    '.NET COLOR OBJECT PUBLIC PROPERTIES
    Public Property Text() As Color
        Get
            Return m_Text
        End Get
        Set(ByVal value As Color)
            m_Text = value
            ' Recomputing the Win32 field here keeps GetColor's two answers for a category in
            ' step; a setter that skipped it would leave a stale integer behind.
            m_iText = ColorTranslator.ToWin32(m_Text)
        End Set
    End Property

    Public Property Keywords() As Color
        Get
            Return m_Keywords
        End Get
        Set(ByVal value As Color)
            m_Keywords = value
            m_iKeywords = ColorTranslator.ToWin32(m_Keywords)
        End Set
    End Property

    Public Property Comments() As Color
        Get
            Return m_Comments
        End Get
        Set(ByVal value As Color)
            m_Comments = value
            m_iComments = ColorTranslator.ToWin32(m_Comments)
        End Set
    End Property

    Public Property Quotes() As Color
        Get
            Return m_Quotes
        End Get
        Set(ByVal value As Color)
            m_Quotes = value
            m_iQuotes = ColorTranslator.ToWin32(m_Quotes)
        End Set
    End Property

    Public Property Label() As Color
        Get
            Return m_Label
        End Get
        Set(ByVal value As Color)
            m_Label = value
            m_iLabel = ColorTranslator.ToWin32(m_Label)
        End Set
    End Property

    Public Property Incorrect() As Color
        Get
            Return m_Incorrect
        End Get
        Set(ByVal value As Color)
            m_Incorrect = value
            m_iIncorrect = ColorTranslator.ToWin32(m_Incorrect)
        End Set
    End Property

    Public Property SelectedText() As Color
        Get
            Return m_SelectedText
        End Get
        Set(ByVal value As Color)
            m_SelectedText = value
            m_iSelectedText = ColorTranslator.ToWin32(m_SelectedText)
        End Set
    End Property

    '---------------------------------------------------------------------------
    'WIN32 API COLOR MAPPED PROPERTIES
    Public Property TextWin32() As Integer
        Get
            Return m_iText
        End Get
        Set(ByVal value As Integer)
            m_iText = value
            ' FromWin32 reads the same byte order as ToWin32, so setting KeywordsWin32 to 16711680
            ' makes Keywords a color with red 0, green 0 and blue 255.
            m_Text = ColorTranslator.FromWin32(m_iText)
        End Set
    End Property

    Public Property KeywordsWin32() As Integer
        Get
            Return m_iKeywords
        End Get
        Set(ByVal value As Integer)
            m_iKeywords = value
            m_Keywords = ColorTranslator.FromWin32(m_iKeywords)
        End Set
    End Property

    Public Property CommentsWin32() As Integer
        Get
            Return m_iComments
        End Get
        Set(ByVal value As Integer)
            m_iComments = value
            m_Comments = ColorTranslator.FromWin32(m_iComments)
        End Set
    End Property

    Public Property QuotesWin32() As Integer
        Get
            Return m_iQuotes
        End Get
        Set(ByVal value As Integer)
            m_iQuotes = value
            m_Quotes = ColorTranslator.FromWin32(m_iQuotes)
        End Set
    End Property

    Public Property LabelWin32() As Integer
        Get
            Return m_iLabel
        End Get
        Set(ByVal value As Integer)
            m_iLabel = value
            m_Label = ColorTranslator.FromWin32(m_iLabel)
        End Set
    End Property

    Public Property IncorrectWin32() As Integer
        Get
            Return m_iIncorrect
        End Get
        Set(ByVal value As Integer)
            m_iIncorrect = value
            m_Incorrect = ColorTranslator.FromWin32(m_iIncorrect)
        End Set
    End Property

    Public Property SelectedTextWin32() As Integer
        Get
            Return m_iSelectedText
        End Get
        Set(ByVal value As Integer)
            m_iSelectedText = value
            m_SelectedText = ColorTranslator.FromWin32(m_iSelectedText)
        End Set
    End Property

    '---------------------------------------------------------------------------
    Public Sub CloneMe(ByRef clone As CSH_COLORS)
        clone = Nothing
        ' MemberwiseClone copies every field, and Color and Integer are value types, so the copy
        ' shares no state with this instance. Because clone is ByRef, the caller's variable is
        ' replaced, and the Object result is converted to CSH_COLORS implicitly.
        clone = Me.MemberwiseClone()
    End Sub
    '---------------------------------------------------------------------------
End Class
