Option Explicit On 
Option Strict On

Namespace CPPReader
''' <summary>
''' The value lives in an Object array: one slot for STRING, SINGLE or SIGNED_INT, and one slot per
''' element for ARRAY.
''' </summary>
Public Structure ARRAYELEMENT
    Private m_Type As ITEM_SUBTYPES
    Private m_Value() As Object    'one only for simple types (ITEM_SUBTYPES); more for Array

    Public Property Type() As ITEM_SUBTYPES
        Get
            Return m_Type
        End Get
        Set(ByVal Value As ITEM_SUBTYPES)

            ' Only ARRAY, SIGNED_INT, SINGLE and STRING are kept. Any other value resets the type
            ' to NOT_SET and drops the value. Switching between kept types leaves m_Value
            ' as it was.
            Select Case Value
                Case ITEM_SUBTYPES.ARRAY, ITEM_SUBTYPES.SIGNED_INT, ITEM_SUBTYPES.SINGLE, ITEM_SUBTYPES.STRING
                    m_Type = Value

                Case Else
                    m_Type = ITEM_SUBTYPES.NOT_SET
                    m_Value = Nothing

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Set Type before Value, since both accessors branch on the current type. With NOT_SET the
    ''' getter returns Nothing.
    ''' </summary>
    Public Property Value() As Object
        Get
            '.Value is based on Type 

            Select Case m_Type
                Case ITEM_SUBTYPES.STRING
                    Return CStr(m_Value(0))

                Case ITEM_SUBTYPES.SIGNED_INT
                    Return CInt(m_Value(0))

                Case ITEM_SUBTYPES.SINGLE
                    Return CSng(m_Value(0))

                Case ITEM_SUBTYPES.ARRAY
                    Return m_Value

            End Select
        End Get

        Set(ByVal newValue As Object)
            Select Case m_Type
                Case ITEM_SUBTYPES.STRING
                    ReDim m_Value(0)
                    Try
                        m_Value(0) = Convert.ToString(newValue)
                    Catch
                        m_Value = Nothing
                        Throw New ArgumentException("If the Type member is set to ITEM_SUBTYPES.STRING the value must be covertible to String.", "oValue")
                    End Try

                Case ITEM_SUBTYPES.SIGNED_INT
                    ReDim m_Value(0)
                    Try
                        m_Value(0) = Convert.ToInt32(newValue)
                    Catch ex As Exception
                        m_Value = Nothing
                        Throw New ArgumentException("If the Type member is set to ITEM_SUBTYPES.SIGNED_INT the value must be covertible to Signed Integer.", "oValue")
                    End Try

                Case ITEM_SUBTYPES.SINGLE
                    ReDim m_Value(0)
                    m_Value(0) = Convert.ToSingle(newValue)

                ' For ARRAY each assignment appends one ARRAYELEMENT instead of replacing. The
                ' first goes to index 0 and the next to index 1.
                Case ITEM_SUBTYPES.ARRAY
                    If Not TypeOf newValue Is ARRAYELEMENT Then
                        Throw New ArgumentException("If the Type member is set to ITEM_SUBTYPES.ARRAY the value must be of type ""ARRAYELEMENT"" only.", "oValue")
                    End If
                    Dim nCurrUBound As Integer

                    nCurrUBound = 0
                    ' The current length equals the next free index.
                    If Not m_Value Is Nothing Then nCurrUBound = m_Value.GetLength(0)

                    ReDim Preserve m_Value(nCurrUBound)

                    m_Value(nCurrUBound) = newValue

                Case Else ' in other cases set Value array to Nothing
                    m_Value = Nothing
            End Select
        End Set

    End Property

End Structure
End Namespace
