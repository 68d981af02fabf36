Namespace Global.Brimeto.BELLENO.Tools

    ''' <summary>
    ''' One ini file of [section] headers and key=value lines. Reading a key that is not there gives
    ''' "", and writing one saves the file at once, keeping its other sections and keys.
    ''' </summary>
    Public Class IniFile
        Private sFileName As String

        Public Sub New(ByVal fileName As String)
            sFileName = fileName
        End Sub

        Default Public Property Item(ByVal section As String, ByVal key As String) As String
            Get
                Dim lines As List(Of String) = ReadLines()
                Dim i As Integer = FindLine(lines, section, key)
                If i < 0 Then Return ""
                Return lines(i).Substring(lines(i).IndexOf("=") + 1).Trim()
            End Get
            Set(ByVal value As String)
                Dim lines As List(Of String) = ReadLines()
                Dim i As Integer = FindLine(lines, section, key)
                If i >= 0 Then
                    lines(i) = key & "=" & value
                Else
                    i = FindLine(lines, section, Nothing)
                    If i < 0 Then
                        lines.Add("[" & section & "]")
                        i = lines.Count - 1
                    End If
                    lines.Insert(i + 1, key & "=" & value)
                End If
                File.WriteAllLines(sFileName, lines)
            End Set
        End Property

        Private Function ReadLines() As List(Of String)
            If Not File.Exists(sFileName) Then Return New List(Of String)
            Return File.ReadAllLines(sFileName).ToList()
        End Function

        ''' <summary>
        ''' The index of the section's header when key is Nothing, else of the key's line in that
        ''' section; -1 when there is none. Names match in any case.
        ''' </summary>
        Private Function FindLine(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
            Dim inSection As Boolean = False
            For i As Integer = 0 To lines.Count - 1
                Dim line As String = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                    If inSection AndAlso key Is Nothing Then Return i
                ElseIf inSection AndAlso key IsNot Nothing AndAlso line.Contains("=") AndAlso
                        String.Equals(line.Substring(0, line.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return i
                End If
            Next
            Return -1
        End Function
    End Class

End Namespace
