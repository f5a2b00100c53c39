''' <summary>
''' Abstract producer of colored byte ranges between two buffer positions, optionally for a
''' selection.
''' </summary>
Friend MustInherit Class CColorRangesCollectorBase
    Friend MustOverride Sub GetRanges(ByVal iStartPos As Integer, ByVal iEndPos As Integer, ByRef ColorRngs() As COLOR_RANGE, Optional ByVal bForSelection As Boolean = False)
End Class
