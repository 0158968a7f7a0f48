' Writes the values given on the command line to a new file, one by one and then as one
' Collection, and prints what is read back.
Module FileIOExample
    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("usage: FileIOExample.exe folder filename value [value ...]")
            Exit Sub
        End If
        Dim f As New myFileIO.myFileIO
        Dim values As New Collection
        For Each arg As String In args.Skip(2)
            values.Add(ValueOf(arg))
        Next
        f.CreateNewFileForWriting(args(1), args(0))
        Console.WriteLine("create: " & f.readwritestatus.ToString)
        If f.filestatus <> myFileIO.fsFileStatus.fsOpenForWriting Then Exit Sub
        For Each v As Object In values
            f.Write(v)
        Next
        f.Write(values)
        f.CloseFile()

        f.OpenExistingFileForReading(args(1), args(0))
        For i As Integer = 1 To values.Count
            Show("read", f.Read())
        Next
        For Each v As Object In f.ReadCollection()
            Show("collection item", v)
        Next
        f.CloseFile()
    End Sub

    ' Int32, Double and Boolean where the text is one, else String.
    Function ValueOf(ByVal text As String) As Object
        Dim i As Integer, d As Double, b As Boolean
        If Integer.TryParse(text, i) Then Return i
        If Double.TryParse(text, d) Then Return d
        If Boolean.TryParse(text, b) Then Return b
        Return text
    End Function

    Sub Show(ByVal what As String, ByVal value As Object)
        Console.WriteLine(what & ": " & value.GetType.Name & " " & CStr(value))
    End Sub
End Module
