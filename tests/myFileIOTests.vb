''' <summary>
''' Exercises myFileIO against real files in a fresh temporary folder: values are written through
''' Write, read back through Read and ReadCollection, and each outcome is checked through the
''' filestatus, readwritestatus and path fields the object exposes after the call. The one instance
''' moves from fsNotReady to open and back, and the tests rely on values reading back in the order
''' they were written. Refused calls are expected to report through readwritestatus rather than
''' throw.
''' </summary>
Public Class myFileIOTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own random folder, created by
    ''' the constructor and deleted with all its files by Dispose.
    ''' </summary>
    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly f As New myFileIO.myFileIO
    ''' <summary>
    ''' One value each of String, Integer, Double, Decimal, Char, Boolean and Date; Assert.Equal
    ''' compares them with Equals, so each must come back with the same type, not just the same
    ''' digits.
    ''' </summary>
    Private ReadOnly values() As Object = {"text", 42, 2.5, 7.25D, "c"c, True, New Date(2026, 12, 16, 4, 5, 6)}

    Public Sub New()
        IO.Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes a file a test left open before its folder is deleted.
        If f.filestatus <> fsFileStatus.fsNotReady Then f.CloseFile()
        IO.Directory.Delete(folder, True)
    End Sub

    Private Sub WriteNew(ByVal ParamArray data() As Object)
        f.CreateNewFileForWriting("data.bin", folder)
        ' The array fills Write's ParamArray, so each element is written as a value of its own.
        f.Write(data)
        f.CloseFile()
    End Sub

    ''' <summary>The file's values, read with Read until the end (or 20, should the end not show).</summary>
    Private Function ReadAll() As List(Of Object)
        Dim read As New List(Of Object)
        f.OpenExistingFileForReading("data.bin", folder)
        For i = 1 To 20
            Dim value = f.Read()
            ' At the end Read returns Nothing with fsEOF, so the check stops before that Nothing
            ' is added.
            If f.readwritestatus <> fsReadWriteStatus.fsOk Then Exit For
            read.Add(value)
        Next
        Return read
    End Function

    <Fact>
    Public Sub F1_CreateWriteAndCloseANewFile()
        f.CreateNewFileForWriting("data.bin", folder)
        Assert.Equal(fsFileStatus.fsOpenForWriting, f.filestatus)
        ' path keeps a trailing backslash and pathandname is the two joined.
        Assert.Equal("data.bin|" & folder & "\|" & folder & "\data.bin", f.filename & "|" & f.path & "|" & f.pathandname)
        f.Write(values)
        Assert.Equal(fsReadWriteStatus.fsOk, f.readwritestatus)
        f.CloseFile()
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "data.bin")))
        Assert.Equal(fsFileStatus.fsNotReady, f.filestatus)
        Assert.Equal("||", f.filename & "|" & f.path & "|" & f.pathandname)
    End Sub

    <Fact>
    Public Sub F2_ReadBackEachValueWithItsTypeThenNothingAtTheEnd()
        WriteNew(values)
        Assert.Equal(values, ReadAll())
        Assert.Equal(fsReadWriteStatus.fsEOF, f.readwritestatus)
        Assert.Null(f.Read())
    End Sub

    <Fact>
    Public Sub F3_TypedReadTakesOnlyAValueOfTheSameType()
        f.CreateNewFileForWriting("data.bin", folder)
        f.Write(5, "five")
        f.Write(New Collection From {6})
        f.CloseFile()
        f.OpenExistingFileForReading("data.bin", folder)
        Dim number As Object = 0
        ' number starts as an Integer, and the typed Read fills it only when the next value has
        ' that type.
        f.Read(number)
        Assert.Equal(5, number)
        ' The String and the Collection that follow are both refused: number keeps 5 and the
        ' status names the type mismatch.
        For Each notANumber In {"five", "a collection"}
            f.Read(number)
            Assert.Equal(5, number)
            Assert.Equal(fsReadWriteStatus.fsUnexpectedDataTypeRead, f.readwritestatus)
        Next
    End Sub

    <Fact>
    Public Sub F4_ACollectionOfEveryTypeReadsBackBeforeTheValuesAfterIt()
        Dim items As New Collection
        For Each value In values
            items.Add(value)
        Next
        f.CreateNewFileForWriting("data.bin", folder)
        f.Write(items)
        f.Write("after")
        f.CloseFile()
        f.OpenExistingFileForReading("data.bin", folder)
        Assert.Equal(values, f.ReadCollection().Cast(Of Object))
        Assert.Equal("after", f.Read())
        ' ReadCollection at the end returns an empty Collection and sets fsEOF.
        Assert.Equal(0, f.ReadCollection().Count)
        Assert.Equal(fsReadWriteStatus.fsEOF, f.readwritestatus)
    End Sub

    <Fact>
    Public Sub F5_AppendKeepsTheOldValues()
        WriteNew("old")
        f.OpenExistingFileForAppending("data.bin", folder)
        f.Write("new")
        f.CloseFile()
        Assert.Equal({"old", "new"}, ReadAll())
    End Sub

    <Fact>
    Public Sub F6_OverwriteKeepsOnlyTheNewValues()
        WriteNew("old", "older")
        f.OpenExistingFileForOverwriting("data.bin", folder)
        f.Write("new")
        f.CloseFile()
        Assert.Equal({"new"}, ReadAll())
    End Sub

    <Fact>
    Public Sub F7_RefusalsSetTheirOwnStatusAndChangeNothingElse()
        Dim missing = IO.Path.Combine(folder, "missing")
        WriteNew("x")
        Dim refusals As New List(Of fsReadWriteStatus)
        ' With no file open, each call is refused with its own status, and filestatus and
        ' pathandname must stay as they were.
        Dim tries() As Action = {
            Sub() f.CreateNewFileForWriting("data.bin", folder),
            Sub() f.OpenExistingFileForReading("none.bin", folder),
            Sub() f.OpenExistingFileForAppending("data.bin", missing),
            Sub() f.CloseFile(),
            Sub() f.Write("x"),
            Sub() f.Write(New Collection From {"x"}),
            Sub() f.Read(),
            Sub() f.ReadCollection()}
        For Each t In tries
            t()
            refusals.Add(f.readwritestatus)
            Assert.Equal(fsFileStatus.fsNotReady, f.filestatus)
            Assert.Equal("", f.pathandname)
        Next
        Assert.Equal({fsReadWriteStatus.fsTriedToCreateNewButFileAlreadyExists,
                      fsReadWriteStatus.fsTriedToOpenButFileDoesNotExist,
                      fsReadWriteStatus.fsTriedToAccessDirectoryThatDoesNotExist,
                      fsReadWriteStatus.fsTriedToCloseFileButNoFileOpen,
                      fsReadWriteStatus.fsTriedToWriteButFileNotOpenForWriting,
                      fsReadWriteStatus.fsTriedToWriteButFileNotOpenForWriting,
                      fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading,
                      fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading}, refusals.ToArray())

        f.OpenExistingFileForReading("data.bin", folder)
        ' Opening or creating while a file is open is refused: the open file keeps its name and
        ' can still be read from its start, and other.bin is never made.
        f.CreateNewFileForWriting("other.bin", folder)
        Assert.Equal(fsReadWriteStatus.fsTriedToOpenOrCreateFileBeforeClosingPriorFile, f.readwritestatus)
        Assert.Equal(folder & "\data.bin", f.pathandname)
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "other.bin")))
        Assert.Equal("x", f.Read())
    End Sub

    <Fact>
    Public Sub F8_ErrorBoxesShowOnlyWhenAsked()
        Dim shown As String = ""
        f.displayerrormessages = True
        Answer(Function() f.Read(), Sub(box)
                                         ' Mono's message box keeps its text in this field.
                                         shown = box.Text & "|" & CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                         box.Close()
                                     End Sub)
        Assert.Equal("Error|Tried to read data from file but file not open for reading", shown)
        Assert.Equal(fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading, f.readwritestatus)

        f.displayerrormessages = False
        ' No steps are given, so a box left open would be closed by Answer's timer and fail its
        ' leftOpen check; passing means no box appeared.
        Answer(Function() f.Read())
        Assert.Equal(fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading, f.readwritestatus)
    End Sub
End Class
