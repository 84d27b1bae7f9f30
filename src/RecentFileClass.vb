''' <summary>
''' Keeps one shared, most-recent-first list of file paths. Add inserts a path at the front and
''' drops one older copy that differs only in letter case. RecentFile1 to RecentFile4 read the first
''' four slots, returning an empty string when the list is unset or shorter, and FileCount gives the
''' full length.
''' </summary>
Public Class RecentFileClass
    ''' <summary>
    ''' Null until the first non-empty Add; every reader treats null as an empty list.
    ''' </summary>
    Private Shared _RecentFile As ArrayList

    Public Shared ReadOnly Property RecentFile1() As String
        Get
            If _RecentFile Is Nothing Then Return ""
            If _RecentFile.Count < 1 Then Return ""
            Return _RecentFile(0).ToString
        End Get
    End Property
    Public Shared ReadOnly Property RecentFile2() As String
        Get
            If _RecentFile Is Nothing Then Return ""
            If _RecentFile.Count < 2 Then Return ""
            Return _RecentFile(1).ToString
        End Get
    End Property
    Public Shared ReadOnly Property RecentFile3() As String
        Get
            If _RecentFile Is Nothing Then Return ""
            If _RecentFile.Count < 3 Then Return ""
            Return _RecentFile(2).ToString
        End Get
    End Property
    Public Shared ReadOnly Property RecentFile4() As String
        Get
            If _RecentFile Is Nothing Then Return ""
            If _RecentFile.Count < 4 Then Return ""
            Return _RecentFile(3).ToString
        End Get
    End Property
    Public Shared ReadOnly Property FileCount() As Integer
        Get
            If _RecentFile Is Nothing Then Return 0
            Return _RecentFile.Count
        End Get
    End Property

    Public Shared Sub Add(ByVal filePath As String)

        If String.IsNullOrEmpty(filePath) Then Return
        If _RecentFile Is Nothing Then _RecentFile = New ArrayList
        _RecentFile.Insert(0, filePath)

        '' make sure all files are unique
        Dim testPath As String = filePath.ToUpper
        ' Taken after the insert, so the scan covers every older entry.
        Dim lastIndex As Integer = _RecentFile.Count - 1
        Dim item As String
        Dim i As Integer
        Try
            For i = 1 To lastIndex
                item = _RecentFile.Item(i).ToString
                item = item.ToUpper
                ' Comparing upper-cased copies makes matching ignore case: adding b.TXT to [a.txt,
                ' B.txt] gives [b.TXT, a.txt, B.txt], and index 2 matches.
                If String.Compare(testPath, item) = 0 Then
                    _RecentFile.RemoveAt(i)
                    ' Returning right after the removal avoids index shifts mid-loop, so only one
                    ' older copy is dropped.
                    Return
                End If
            Next
        Catch ex As Exception
            Call OptQuestEx.ShowException(ex)
        End Try

    End Sub
End Class
