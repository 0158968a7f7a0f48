' Reads and writes a tagged binary file, keeping one FileStream open at a time for either writing
' or reading. Each value is stored as a one-character type tag (c, s, i, d, x, t, b) followed by
' its BinaryWriter form, and a Collection is framed as tag "l", an Int32 count, then tagged items.
' One of the four open methods must run first, each gated by PreCheckOk; then come Write, Read or
' ReadCollection calls, and finally CloseFile, which resets the shared state so another open can
' succeed. Read and write failures are reported through readwritestatus rather than thrown, and
' EMessage can also show them in a message box.
Imports System.IO
Public Class myFileIO


    ''' <summary>
    ''' fname and fpath hold the open file's name and its backslash-terminated folder, and CloseFile
    ''' resets both to empty, so pathandname is empty whenever no file is open.
    ''' </summary>
    Private fname As String = ""
    Private fpath As String = ""
    ''' <summary>
    ''' fStatus is the open/closed state: PreCheckOk lets an open proceed only in fsNotReady, and
    ''' only the open methods move it away from fsNotReady.
    ''' </summary>
    Private fStatus As fsFileStatus = fsFileStatus.fsNotReady
    ''' <summary>
    ''' Holds the outcome of the most recent call only, since each call overwrites it, so callers
    ''' must check readwritestatus after every operation whose result matters.
    ''' </summary>
    Private fReadWriteStatus As fsReadWriteStatus = fsReadWriteStatus.fsOk
    Private fReadType As System.Type
    ''' <summary>
    ''' When False, the default, EMessage shows nothing and failures are visible only through
    ''' readwritestatus.
    ''' </summary>
    Private fDisplayErrorMessages As Boolean = False
    ''' <summary>
    ''' A single FileStream is shared with whichever of bw or br was built on it: bw after a writing
    ''' open, br after a reading open.
    ''' </summary>
    Private fs As FileStream
    Private bw As BinaryWriter
    Private br As BinaryReader

    ReadOnly Property filename() As String
        Get
            Return fname
        End Get
    End Property

    ReadOnly Property path() As String
        Get
            Return fpath
        End Get
    End Property

    ''' <summary>
    ''' Plain concatenation works because PreCheckOk has already ensured the folder ends in a
    ''' backslash: "C:\data\" and "log.bin" give "C:\data\log.bin".
    ''' </summary>
    ReadOnly Property pathandname() As String
        Get
            Return fpath & fname
        End Get
    End Property

    ReadOnly Property filestatus() As fsFileStatus
        Get
            Return fStatus
        End Get
    End Property

    ReadOnly Property readwritestatus() As fsReadWriteStatus
        Get
            Return fReadWriteStatus
        End Get
    End Property

    Property displayerrormessages() As Boolean
        Get
            Return fDisplayErrorMessages
        End Get
        Set(ByVal data As Boolean)
            fDisplayErrorMessages = data
        End Set
    End Property

    ''' <summary>
    ''' PreCheckOk may append a backslash to filepath through its ByRef parameter, so the existence
    ''' test and the stored path both use the terminated form; FileMode.CreateNew opens only a file
    ''' that does not yet exist.
    ''' </summary>
    Public Sub CreateNewFileForWriting(ByVal filename As String, ByVal filepath As String)
        If Not PreCheckOk(filepath) Then Exit Sub
        If File.Exists(filepath & filename) Then
            EMessage("Attempted to create file which already exists")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToCreateNewButFileAlreadyExists
        Else
            fname = filename
            fpath = filepath
            fs = New FileStream(pathandname, FileMode.CreateNew, FileAccess.Write)
            bw = New BinaryWriter(fs)
            fReadWriteStatus = fsReadWriteStatus.fsOk
            fStatus = fsFileStatus.fsOpenForWriting
        End If
    End Sub

    ''' <summary>
    ''' FileMode.Append positions the stream at the current end, so new tagged values follow those
    ''' already in the file.
    ''' </summary>
    Public Sub OpenExistingFileForAppending(ByVal filename As String, ByVal filepath As String)
        If Not PreCheckOk(filepath) Then Exit Sub
        If Not File.Exists(filepath & filename) Then
            EMessage("Attempted to open file which does not exist")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToOpenButFileDoesNotExist
        Else
            fname = filename
            fpath = filepath
            fs = New FileStream(pathandname, FileMode.Append, FileAccess.Write)
            bw = New BinaryWriter(fs)
            fReadWriteStatus = fsReadWriteStatus.fsOk
            fStatus = fsFileStatus.fsOpenForWriting
        End If
    End Sub

    ''' <summary>
    ''' Although the file must already exist, FileMode.Create truncates it to zero length, so all
    ''' previous contents are discarded.
    ''' </summary>
    Public Sub OpenExistingFileForOverwriting(ByVal filename As String, ByVal filepath As String)
        If Not PreCheckOk(filepath) Then Exit Sub
        If Not File.Exists(filepath & filename) Then
            EMessage("Attempted to open file which does not exist")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToOpenButFileDoesNotExist
        Else
            fname = filename
            fpath = filepath
            fs = New FileStream(pathandname, FileMode.Create, FileAccess.Write)
            bw = New BinaryWriter(fs)
            fReadWriteStatus = fsReadWriteStatus.fsOk
            fStatus = fsFileStatus.fsOpenForWriting
        End If
    End Sub

    ''' <summary>
    ''' Reading starts at offset zero, and values must be read back in the order written, using Read
    ''' for single values and ReadCollection for collections.
    ''' </summary>
    Public Sub OpenExistingFileForReading(ByVal filename As String, ByVal filepath As String)
        If Not PreCheckOk(filepath) Then Exit Sub
        If Not File.Exists(filepath & filename) Then
            EMessage("Attempted to open file which does not exist")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToOpenButFileDoesNotExist
        Else
            fname = filename
            fpath = filepath
            fs = New FileStream(pathandname, FileMode.Open, FileAccess.Read)
            br = New BinaryReader(fs)
            fReadWriteStatus = fsReadWriteStatus.fsOk
            fStatus = fsFileStatus.fsOpenForReading
        End If
    End Sub

    Public Sub CloseFile()
        ' Closing with nothing open is reported as a status and leaves every other piece of state
        ' unchanged.
        If fStatus = fsFileStatus.fsNotReady Then
            EMessage("Attempted to close file but no file open")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToCloseFileButNoFileOpen
            Exit Sub
        Else
            ' The writer or reader is closed before the stream, so the writer's buffered data is
            ' flushed before the stream itself is released.
            If Not IsNothing(bw) Then bw.Close()
            If Not IsNothing(br) Then br.Close()
            If Not IsNothing(fs) Then
                fs.Close()
                fs.Dispose()
            End If
            fReadWriteStatus = fsReadWriteStatus.fsOk
            ' Resetting to fsNotReady is what allows the next open call to pass PreCheckOk.
            fStatus = fsFileStatus.fsNotReady
            fname = ""
            fpath = ""
        End If
    End Sub

    ''' <summary>
    ''' Each argument is written as a tag followed by its value: for example, Write(5, "ab") emits
    ''' 'i' and the four bytes of 5, then 's', a length prefix and the string's bytes.
    ''' </summary>
    Public Sub Write(ByVal ParamArray data() As Object)
        Dim i As Integer
        Dim s As String

        ' A call with no arguments returns at once and leaves readwritestatus as it was.
        If data.Length <= 0 Then Exit Sub
        If fStatus = fsFileStatus.fsOpenForWriting Then
            For i = 0 To UBound(data)
                ' The Try sits inside the loop, so a failing argument is reported and the
                ' remaining arguments are still written, and the status left afterwards is that of
                ' the last argument.
                Try
                    ' Dispatch is on the runtime type name, so a Long, Single or other type
                    ' matches no test, writes nothing and still reaches OneIn with fsOk, while a
                    ' Nothing argument throws on GetType and is reported as a write error.
                    s = data(i).GetType.Name
                    If s = "Char" Then bw.Write("c"c) : bw.Write(CChar(data(i))) : GoTo OneIn
                    If s = "String" Then bw.Write("s"c) : bw.Write(CStr(data(i))) : GoTo OneIn
                    If s = "Int32" Then bw.Write("i"c) : bw.Write(CInt(data(i))) : GoTo OneIn
                    If s = "Double" Then bw.Write("d"c) : bw.Write(CDbl(data(i))) : GoTo OneIn
                    If s = "Decimal" Then bw.Write("x"c) : bw.Write(CDec(data(i))) : GoTo OneIn
                    ' A date is stored as culture-invariant text to the tick and parsed back with CDate
                    ' when read.
                    If s = "DateTime" Then bw.Write("t"c) : bw.Write(CDate(data(i)).ToString("yyyy-MM-dd'T'HH:mm:ss.fffffff", Globalization.CultureInfo.InvariantCulture)) : GoTo OneIn
                    If s = "Boolean" Then bw.Write("b"c) : bw.Write(CBool(data(i))) : GoTo OneIn
OneIn:
                    fReadWriteStatus = fsReadWriteStatus.fsOk
                Catch
                    EMessage("Tried to write data to file open for writing but error arose")
                    fReadWriteStatus = fsReadWriteStatus.fsTriedToWriteToFileOpenForWritingButErrorArose
                End Try
            Next i
        Else
            EMessage("Tried to write data to file but file not open for writing")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToWriteButFileNotOpenForWriting
        End If
    End Sub

    ''' <summary>
    ''' The frame is tag 'l' and an Int32 count taken from data.Count, followed by each item tagged
    ''' as in the ParamArray overload; the loop starts at 1 because VB Collections are 1-based.
    ''' </summary>
    Public Sub Write(ByVal data As Collection)
        Dim s As String
        Dim i As Integer

        If data.Count <= 0 Then Exit Sub
        If fStatus = fsFileStatus.fsOpenForWriting Then
            ' Here one Try covers the whole loop, so the first failing item stops every later item
            ' from being written.
            Try
                bw.Write("l"c)
                bw.Write(data.Count)
                For i = 1 To data.Count
                    s = data(i).GetType.Name
                    If s = "Char" Then bw.Write("c"c) : bw.Write(CChar(data(i))) : GoTo OneIn
                    If s = "String" Then bw.Write("s"c) : bw.Write(CStr(data(i))) : GoTo OneIn
                    If s = "Int32" Then bw.Write("i"c) : bw.Write(CInt(data(i))) : GoTo OneIn
                    If s = "Double" Then bw.Write("d"c) : bw.Write(CDbl(data(i))) : GoTo OneIn
                    If s = "Decimal" Then bw.Write("x"c) : bw.Write(CDec(data(i))) : GoTo OneIn
                    If s = "DateTime" Then bw.Write("t"c) : bw.Write(CDate(data(i)).ToString("yyyy-MM-dd'T'HH:mm:ss.fffffff", Globalization.CultureInfo.InvariantCulture)) : GoTo OneIn
                    If s = "Boolean" Then bw.Write("b"c) : bw.Write(CBool(data(i))) : GoTo OneIn
OneIn:
                    fReadWriteStatus = fsReadWriteStatus.fsOk
                Next i
            Catch
                EMessage("Tried to write data to file open for writing but error arose")
                fReadWriteStatus = fsReadWriteStatus.fsTriedToWriteToFileOpenForWritingButErrorArose
            End Try
        Else
            EMessage("Tried to write data to file but file not open for writing")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToWriteButFileNotOpenForWriting
        End If
    End Sub

    ''' <summary>
    ''' Returns the next single tagged value as an Object, or Nothing with status fsEOF once
    ''' PeekChar reports no further character.
    ''' </summary>
    Public Function Read() As Object
        Read = Nothing
        If fStatus = fsFileStatus.fsOpenForReading Then
            Try
                If br.PeekChar <> -1 Then
                    ' The tag read here selects which BinaryReader call decodes the payload,
                    ' mirroring the tags Write emits.
                    Select Case br.ReadChar
                        Case "c"c : Read = br.ReadChar
                        Case "s"c : Read = br.ReadString
                        Case "i"c : Read = br.ReadInt32
                        Case "d"c : Read = br.ReadDouble
                        Case "x"c : Read = br.ReadDecimal
                        Case "t"c : Read = CDate(br.ReadString)
                        Case "b"c : Read = br.ReadBoolean
                        ' A tag Read cannot decode, such as a collection's "l", returns Nothing with
                        ' status fsUnexpectedDataTypeRead.
                        Case Else
                            EMessage("Unexpected data type read")
                            fReadWriteStatus = fsReadWriteStatus.fsUnexpectedDataTypeRead
                            Exit Function
                    End Select
                    fReadWriteStatus = fsReadWriteStatus.fsOk
                Else
                    fReadWriteStatus = fsReadWriteStatus.fsEOF
                End If
            Catch ex As EndOfStreamException
                EMessage("Tried to read data from file open for reading but end of file has been reached")
                fReadWriteStatus = fsReadWriteStatus.fsEOF
            Catch ex As Exception
                EMessage("Tried to read data from file open for reading but error arose")
                fReadWriteStatus = fsReadWriteStatus.fsTriedToReadFromFileOpenForReadingButErrorsArose
            End Try
        Else
            EMessage("Tried to read data from file but file not open for reading")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading
        End If
    End Function

    ''' <summary>
    ''' data must already hold a value of the expected type, because only its runtime type name is
    ''' compared with that of the value read; on a mismatch data keeps its old value, but the read
    ''' value has already been consumed from the stream.
    ''' </summary>
    Public Sub Read(ByRef data As Object)
        Dim ob As Object
        ob = Read()
        If fReadWriteStatus = fsReadWriteStatus.fsOk Then
            If ob.GetType.Name = data.GetType.Name Then
                data = ob
            Else
                EMessage("Unexpected data type read")
                fReadWriteStatus = fsReadWriteStatus.fsUnexpectedDataTypeRead
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads one collection frame (the 'l' tag, the count, then up to that many tagged items) and
    ''' returns whatever was gathered, even when reading stops early.
    ''' </summary>
    Public Function ReadCollection() As Collection
        Dim c As New Collection
        Dim numitems As Integer
        Dim i As Integer
        Dim achar As Char

        If fStatus = fsFileStatus.fsOpenForReading Then
            If br.PeekChar <> -1 Then
                Try
                    achar = br.ReadChar
                    ' A first tag other than 'l' jumps to FoundBug, which returns an empty
                    ' collection with readwritestatus left from the previous call; the tag
                    ' character has still been consumed.
                    If achar.ToString <> "l" Then GoTo FoundBug
                    numitems = br.ReadInt32
                    For i = 1 To numitems
                        ' Reaching the end in the middle of a frame sets fsEOF for that item, and
                        ' the loop still runs its remaining iterations, each finding the end
                        ' again.
                        If br.PeekChar <> -1 Then
                            ' An unrecognised item tag adds nothing and reads no payload, so the
                            ' bytes that follow are read as the next item's tag.
                            Select Case br.ReadChar
                                Case "c"c : c.Add(br.ReadChar)
                                Case "s"c : c.Add(br.ReadString)
                                Case "i"c : c.Add(br.ReadInt32)
                                Case "d"c : c.Add(br.ReadDouble)
                                Case "x"c : c.Add(br.ReadDecimal)
                                Case "t"c : c.Add(CDate(br.ReadString))
                                Case "b"c : c.Add(br.ReadBoolean)
                                    ' Just skip if other stuff encountered ...
                                Case Else
                            End Select
                            fReadWriteStatus = fsReadWriteStatus.fsOk
                        Else
                            fReadWriteStatus = fsReadWriteStatus.fsEOF
                        End If
                    Next i
                Catch ex As EndOfStreamException
                    EMessage("Tried to read data from file open for reading but end of file has been reached")
                    fReadWriteStatus = fsReadWriteStatus.fsEOF
                Catch ex As Exception
                    EMessage("Tried to read data from file open for reading but error arose")
                    fReadWriteStatus = fsReadWriteStatus.fsTriedToReadFromFileOpenForReadingButErrorsArose
                End Try
FoundBug:
            Else
                fReadWriteStatus = fsReadWriteStatus.fsEOF
            End If
        Else
            EMessage("Tried to read data from file but file not open for reading")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToReadButFileNotOpenForReading
        End If

        Return c
    End Function

    ' Functions called internally - not externally directly available ...

    Private Function PreCheckOk(ByRef filepath As String) As Boolean
        ' Refuses to open while a file is open, so the current stream is replaced only after
        ' CloseFile.
        If fStatus <> fsFileStatus.fsNotReady Then
            EMessage("Attempted to open or create file without closing prior file")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToOpenOrCreateFileBeforeClosingPriorFile
            Return False
        End If
        ' Directory existence is checked on the path exactly as passed, before any trailing
        ' backslash is added.
        If Not Directory.Exists(filepath) Then
            EMessage("Attempted to access a directory that does not exist")
            fReadWriteStatus = fsReadWriteStatus.fsTriedToAccessDirectoryThatDoesNotExist
            Return False
        End If
        ' Because filepath is ByRef, the added backslash flows back into the calling open method,
        ' turning "C:\data" into "C:\data\".
        If Not filepath.EndsWith("\") Then filepath = filepath & "\"
        Return True
    End Function

    Private Sub EMessage(ByVal msg As String)
        ' MsgBox blocks until it is dismissed, so enabling displayerrormessages makes every
        ' reported failure wait for the user.
        If fDisplayErrorMessages Then MsgBox(msg, MsgBoxStyle.Critical, "Error")
    End Sub

End Class

''' <summary>
''' fsNotReady is the first member and therefore 0, which is the value a new instance starts in.
''' </summary>
Public Enum fsFileStatus
    fsNotReady
    fsOpenForWriting
    fsOpenForReading
End Enum

''' <summary>
''' fsOk is the first member and therefore 0; fsEOF is set both at a clean end of file and when a
''' value is cut short.
''' </summary>
Public Enum fsReadWriteStatus
    fsOk
    fsTriedToWriteButFileNotOpenForWriting
    fsTriedToWriteToFileOpenForWritingButErrorArose
    fsTriedToReadButFileNotOpenForReading
    fsTriedToReadFromFileOpenForReadingButErrorsArose
    fsTriedToCreateNewButFileAlreadyExists
    fsTriedToOpenButFileDoesNotExist
    fsTriedToOpenOrCreateFileBeforeClosingPriorFile
    fsTriedToCloseFileButNoFileOpen
    fsTriedToAccessDirectoryThatDoesNotExist
    fsUnexpectedDataTypeRead
    fsEOF
End Enum
