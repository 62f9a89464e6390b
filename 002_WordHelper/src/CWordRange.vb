''' <summary>
''' A page range from m_sFirst to m_sLast, both kept as text as the command line gives them. A last
''' page of -1 means to the end of the document.
''' </summary>
Class CWordRange
    Public m_sFirst As String
    Public m_sLast As String

    Public Sub New(ByVal sFirst As String, ByVal sLast As String)
        m_sFirst = sFirst
        m_sLast = sLast
    End Sub

    ''' <summary>
    ''' The pages both ranges hold, or Nothing when they do not meet. A last page of -1 sets no end.
    ''' </summary>
    Public Function IntersectionWith(ByVal oRange As CWordRange) As CWordRange
        Dim nFirst As Long = CMath.Maximum(CLng(m_sFirst), CLng(oRange.m_sFirst))
        Dim nLast As Long = CLng(m_sLast)
        Dim nOtherLast As Long = CLng(oRange.m_sLast)

        If -1 = nLast Then
            nLast = nOtherLast
        ElseIf -1 <> nOtherLast Then
            nLast = CMath.Minimum(nLast, nOtherLast)
        End If

        If -1 <> nLast And nFirst > nLast Then
            Return Nothing
        End If
        Return New CWordRange(nFirst, nLast)
    End Function

    Public Function Length() As Integer
        Return CInt(m_sLast) - CInt(m_sFirst) + 1
    End Function
End Class

''' <summary>
''' The page ranges of one job, in the order given.
''' </summary>
Class CWordRangesCollection
    Private m_Ranges As New List(Of CWordRange)

    ''' <summary>
    ''' Takes a comma-separated list: "N" is N..N, "A-B" is A..B (split at the first '-' after the
    ''' first character), "A-" or "A--1" is A to the end (last -1), so "0-" is the whole document.
    ''' </summary>
    Public Sub Add(ByVal sRanges As String)
        For Each sRange As String In sRanges.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim nDash As Integer = sRange.IndexOf("-"c, 1)
            If nDash < 0 Then
                m_Ranges.Add(New CWordRange(sRange, sRange))
            Else
                Dim sLast As String = sRange.Substring(nDash + 1)
                If sLast.Length = 0 Then sLast = "-1"
                m_Ranges.Add(New CWordRange(sRange.Substring(0, nDash), sLast))
            End If
        Next
    End Sub

    Public Function GetItemsQuantity() As Integer
        Return m_Ranges.Count
    End Function

    Public Function GeItem(ByVal nIndex As Integer) As CWordRange
        Return m_Ranges(nIndex)
    End Function
End Class
