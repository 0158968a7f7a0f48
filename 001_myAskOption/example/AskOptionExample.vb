' Asks for one of the options given on the command line: first by number, then by text.
Module AskOptionExample
    <STAThread>
    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("usage: AskOptionExample.exe title prompt option [option ...]")
            Exit Sub
        End If
        Dim options() As String = args.Skip(2).ToArray()
        Console.WriteLine("number: " & AskOption.AskOptionNumber(New Point(100, 100), args(0), args(1), options))
        Console.WriteLine("text: " & AskOption.AskOptionText(New Point(100, 100), args(0), args(1), options))
    End Sub
End Module
