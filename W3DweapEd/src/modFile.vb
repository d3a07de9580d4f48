Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.FileSystem
Imports Microsoft.VisualBasic.Constants
Imports Microsoft.VisualBasic.Strings

Module modFile

#Region " Global Vars and Constants "

#End Region

#Region " Private Vars und Konstanten "

#End Region

#Region " File Read-Write (By Offset) "

  ''' <summary>
  ''' Returns the file length in bytes, or 0 if the file cannot be opened.
  ''' </summary>
  Friend Function GetLOF(ByRef Path As String) As Integer
    On Error GoTo L0

    Dim tFile As Short = FreeFile()

    FileOpen(tFile, Path, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, 1)
    GetLOF = LOF(tFile)
    FileClose(tFile)
Exit Function

L0:
    Exit Function
  End Function
  ''' <summary>
  ''' Offset is zero-based, but FileGet positions start at 1, hence the + 1. A read error returns 0,
  ''' which looks the same as a zero byte.
  ''' </summary>
  Friend Function getByte(ByRef FileNum As Integer, ByRef Offset As Integer) As Byte
    On Error GoTo L0

    Dim aByte As Byte
    
    FileGet(FileNum, aByte, Offset + 1)
    getByte = aByte
Exit Function

L0:
    Exit Function
  End Function
  ''' <summary>
  ''' Uses the same zero-based to one-based conversion as getByte, but errors are not trapped here.
  ''' </summary>
  Friend Sub setByte(ByRef FileNum As Integer, ByRef Offset As Integer, ByRef aWert As Byte)
    FilePut(FileNum, aWert, Offset + 1)
  End Sub

  '' Get a String from a file
  '' There are 2 ways to get a string, from a position of the offset to the defined length, or to the last character.
  '' The last character is always 0 !
  Friend Function getString(ByRef FileNum As Integer, ByVal Offset As Integer, Optional ByVal Length As Integer = 0) As String
    ' A fixed Length stops early at the first zero byte. With Length 0, reading continues until a
    ' zero byte, and that byte is never part of the result. If nothing was read, or on error, the
    ' result is Nothing.
    On Error GoTo L0

    Dim Loopcount As Integer = 0
    Dim aByte As Byte
    Dim aString As String

    '' Get String with predefined length
    If Length > 0 Then
      For Loopcount = 0 To Length - 1
        aByte = getByte(FileNum, Offset + Loopcount)
        If aByte = 0 Then Exit For
        aString = aString & Chr(aByte)
      Next Loopcount

    '' Get String with undefined length ( until the last char(0) is found)
    Else
      Do
        aByte = getByte(FileNum, Offset + Loopcount)
        If aByte > 0 Then aString = aString & Chr(aByte)
        Loopcount = Loopcount + 1
      Loop Until (aByte = 0)
    End If

    getString = aString
Exit Function
L0:
    Exit Function
  End Function
  Friend Sub setString(ByRef FileNum As Integer, ByRef Offset As Integer, ByRef aWert As String, ByRef aNULL As Boolean)
    Dim aByte As Byte

    FilePut(FileNum, aWert, Offset + 1, False)

    ' add a null character if required
    If aNULL = True Then FilePut(FileNum, aByte, Offset + 1 + Len(aWert))
  End Sub

  '' Get a single floating point number
  Friend Function getFloat(ByRef FileNum As Integer, ByRef StartOffset As Integer, Optional ByVal Flipped As Boolean = False) As Single
    Dim i As Integer = 0
    Dim temp(3) As Byte

    For i = 0 To 3
      If Flipped = True Then
        temp(i) = getByte(FileNum, StartOffset + (3 - i))
      Else
        temp(i) = getByte(FileNum, StartOffset + i)
      End If
    Next i

    getFloat = BitConverter.ToSingle(temp, 0)
  End Function

  '' Set a single floating point number
  Friend Sub setFloat(ByRef FileNum As Integer, ByRef StartOffset As Integer, ByVal aValue As Single, Optional ByVal Flipped As Boolean = False)
    Dim aByteBuffer() As Byte
    Dim i As Integer

    aByteBuffer = BitConverter.GetBytes(aValue)
    For i = 0 To 3
      If Flipped = True Then
        setByte(FileNum, StartOffset + i, aByteBuffer(3 - i))
      Else
        setByte(FileNum, StartOffset + i, aByteBuffer(i))
      End If
    Next i
  End Sub

#End Region

#Region " File Read-Write (By Array) "

  ''' <summary>
  ''' In the array versions, Offset is a plain zero-based index with no + 1. An index out of range
  ''' throws.
  ''' </summary>
  Friend Function getByte(ByRef ByteArray() As Byte, ByRef Offset As Integer) As Byte
    getByte = ByteArray(Offset)
  End Function
  Friend Sub setByte(ByRef ByteArray() As Byte, ByRef Offset As Integer, ByRef aWert As Byte)
    ByteArray(Offset) = aWert
  End Sub

  '' Get a String from a byte array
  '' There are 2 ways to get a string, from a position of the offset to the defined length, or to the last character.
  '' The last character is always 0 !
  Friend Function getString(ByRef ByteArray() As Byte, ByVal Offset As Integer, Optional ByVal Length As Integer = 0) As String
    ' Same rules as the file version, but there is no error trap. With Length 0, a zero byte must
    ' occur before the end of the array.
    Dim Loopcount As Integer = 0
    Dim aByte As Byte
    Dim aString As String

    '' Get String with predefined length
    If Length > 0 Then
      For Loopcount = 0 To Length - 1
        aByte = getByte(ByteArray, Offset + Loopcount)
        If aByte = 0 Then Exit For
        aString = aString & Chr(aByte)
      Next Loopcount

    '' Get String with undefined length ( until the last char(0) is found)
    Else
      Do
        aByte = getByte(ByteArray, Offset + Loopcount)
        If aByte > 0 Then aString = aString & Chr(aByte)
        Loopcount = Loopcount + 1
      Loop Until (aByte = 0)
    End If

    getString = aString
  End Function
  ''' <summary>
  ''' Each character is stored as its Asc code, one byte per character. With aNULL, Offset +
  ''' Len(aWert) must still be inside the array.
  ''' </summary>
  Friend Sub setString(ByRef ByteArray() As Byte, ByRef Offset As Integer, ByRef aWert As String, ByRef aNULL As Boolean)
    Dim loopCount As Integer

    For loopCount = 0 To Len(aWert) - 1
      ByteArray(Offset + loopCount) = Asc(Mid(aWert, loopCount + 1, 1))
    Next loopCount

    ' add a null character if required
    If aNULL = True Then ByteArray(Offset + Len(aWert)) = 0
  End Sub
  ''' <summary>
  ''' Linear scan from StartOffset that tests the first character and then compares Len(FindValue)
  ''' bytes. Returns the first match index or -1. FindValue must not be empty. The scan ends where
  ''' fewer than Len(FindValue) bytes are left, as no match can start there.
  ''' </summary>
  Friend Function findString(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal FindValue As String) As Integer
    Dim blnFound As Boolean = False
    Dim Loopcount As Integer

    For Loopcount = StartOffset To UBound(ByteArray) - Len(FindValue) + 1
      If ByteArray(Loopcount) = Asc(Mid(FindValue, 1, 1)) Then
        If getString(ByteArray, Loopcount, Len(FindValue)) = FindValue Then
          blnFound = True
          Exit For
        End If
      End If
    Next Loopcount

    ' After Exit For, Loopcount still holds the match index.
    If blnFound = True Then Return Loopcount Else Return -1

  End Function
  '' Search a string in a Byte Array, jumping from one byte equal to its first character to the next
  Friend Function findString2(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal FindValue As String) As Integer
    Dim Loopcount As Integer
    Dim result As Integer

    Loopcount = StartOffset
    result = -1

    Do
      Loopcount = Array.IndexOf(ByteArray, CByte(Asc(Mid(FindValue, 1, 1))), Loopcount)

      ' No match can start where fewer than Len(FindValue) bytes are left.
      If Loopcount >= 0 And Loopcount <= UBound(ByteArray) - Len(FindValue) + 1 Then
        If getString(ByteArray, Loopcount, Len(FindValue)) = FindValue Then
          result = Loopcount
        Else
          Loopcount = Loopcount + 1
        End If
      Else
        result = -1
        Exit Do
      End If
    Loop While result < 0

    Return result
  End Function
  ''' <summary>
  ''' Any nonzero byte counts as True.
  ''' </summary>
  Friend Function getBoolean(ByRef ByteArray() As Byte, ByRef StartOffset As Integer) As Boolean
    Dim aByte As Byte
    Dim aBoolean As Boolean

    aByte = getByte(ByteArray, StartOffset)
    If aByte = 0 Then
      aBoolean = False
    Else
      aBoolean = True
    End If

    getBoolean = aBoolean
  End Function
  ''' <summary>
  ''' True is written as TrueNum, 255 by default. Pass 1 for formats that store 1.
  ''' </summary>
  Friend Sub setBoolean(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal aValue As Boolean, Optional ByVal TrueNum As Byte = 255)
    Dim aByte As Byte

    If aValue = True Then
      setByte(ByteArray, StartOffset, TrueNum)
    Else
      aByte = 0
      setByte(ByteArray, StartOffset, aByte)
    End If
  End Sub
  ''' <summary>
  ''' These helpers use BitConverter's machine byte order and have no Flipped option. Each reads or
  ''' writes exactly 2 or 4 bytes from StartOffset.
  ''' </summary>
  Friend Function getShort(ByRef ByteArray() As Byte, ByRef StartOffset As Integer) As Short
    Return BitConverter.ToInt16(ByteArray, StartOffset)
  End Function
  Friend Sub setShort(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal aValue As Short)
    Dim aByteBuffer() As Byte
    Dim i As Integer

    aByteBuffer = BitConverter.GetBytes(aValue)
    For i = 0 To 1
      ByteArray(StartOffset + i) = aByteBuffer(i)
    Next i
  End Sub
  Friend Function getInteger(ByRef ByteArray() As Byte, ByRef StartOffset As Integer) As Integer
    Return BitConverter.ToInt32(ByteArray, StartOffset)
  End Function
  Friend Sub setInteger(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal aValue As Integer)
    Dim aByteBuffer() As Byte
    Dim i As Integer

    aByteBuffer = BitConverter.GetBytes(aValue)
    For i = 0 To 3
      ByteArray(StartOffset + i) = aByteBuffer(i)
    Next i
  End Sub
  Friend Function getUInteger(ByRef ByteArray() As Byte, ByRef StartOffset As Integer) As UInteger
    Return BitConverter.ToUInt32(ByteArray, StartOffset)
  End Function
  Friend Sub setUInteger(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal aValue As UInteger)
    Dim aByteBuffer() As Byte
    Dim i As Integer

    aByteBuffer = BitConverter.GetBytes(aValue)
    For i = 0 To 3
      ByteArray(StartOffset + i) = aByteBuffer(i)
    Next i
  End Sub
  Friend Function getFloat(ByRef ByteArray() As Byte, ByRef StartOffset As Integer) As Single
    Return BitConverter.ToSingle(ByteArray, StartOffset)
  End Function
  Friend Sub setFloat(ByRef ByteArray() As Byte, ByRef StartOffset As Integer, ByVal aValue As Single)
    Dim aByteBuffer() As Byte
    Dim i As Integer

    aByteBuffer = BitConverter.GetBytes(aValue)
    For i = 0 To 3
      ByteArray(StartOffset + i) = aByteBuffer(i)
    Next i
  End Sub

#End Region

#Region " File / Dir Stuff "

  ''' <summary>
  ''' Late-bound Scripting.FileSystemObject, so the Microsoft Scripting Runtime must be registered.
  ''' </summary>
  Friend Function FileIsPresent(ByVal FilePath As String) As Boolean
    Return CreateObject("Scripting.FilesystemObject").FileExists(FilePath)
  End Function

  Friend Function DirIsPresent(ByVal DirPath As String) As Boolean
    Return CreateObject("Scripting.FilesystemObject").FolderExists(DirPath)
  End Function

  '' opens a file and returns the filenumber. It ASKS for non existing files
  Friend Function OpenFileForRead(ByRef Path As String, Optional ByRef ErrMsg As Boolean = False) As Integer
    Dim aFile As Integer

    If FileIsPresent(Path) = True Then
      aFile = FreeFile()

      FileOpen(aFile, Path, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)

      Return aFile
    Else
      If ErrMsg = True Then
        MsgBox("File not found: '" & Path & "'", MsgBoxStyle.Critical, "File not found")
      End If
      Return nothing
    End If
  End Function

  '' opens a file and returns the filenumber. It OVERWRITES Existing files!!!
  '' Rename or Check FileIsPresent() before.
  Friend Function OpenFileForWrite(ByRef Path As String) As Integer
    Dim aFile As Integer

    aFile = FreeFile()

    FileOpen(aFile, Path, OpenMode.Binary, OpenAccess.Write)

    Return aFile
  End Function

  Friend Sub CloseOpenFile(ByRef FileNum As Integer)
    FileClose(FileNum)
  End Sub

  Friend Function getLine(ByRef FileNum As Integer) As String
    ' On a read error this returns Nothing instead of raising.
    On Error Resume Next

    Return LineInput(FileNum)
  End Function

  '' load whole Text File into 1 string, keeping CRLF's
  Friend Function File2Text(ByRef Path As String) As String
    ' Mode 1 is ForReading. On failure it shows a message and returns whatever was read, which is
    ' Nothing if the open failed.
    On Error GoTo Error_Open
    Dim aStream, objFSO
    Dim retVal As String

    objFSO = CreateObject("Scripting.FilesystemObject")

    aStream = objFSO.OpenTextFile(Path, 1)
    retVal = aStream.ReadAll
    aStream.Close()

    Return retVal

Error_Open:
    If aStream IsNot Nothing Then aStream.Close()
    MsgBox("Error opening '" & Path & "' for read.", MsgBoxStyle.Exclamation, "Error")
    Return retVal
  End Function

  '' Save string to file
  Friend Function Text2File(ByRef theText As String, ByRef Path As String)
    Dim aFile As Short

    ' Binary write mode does not shorten an existing file, so deleting first ensures the file
    ' holds only theText.
    If Dir(Path) <> "" Then Kill(Path)
    aFile = OpenFileForWrite(Path)
    FilePut(aFile, theText, , False)
    FileClose(aFile)
  End Function

  ''' <summary>
  ''' Reads line by line, and a [Name] line starts a block. Inside the matching block, lines
  ''' starting with // are skipped. The key is the text before the first '=' and must match exactly,
  ''' spaces and case included, and the first match wins. Returns "" when not found, and Nothing
  ''' when the file is missing.
  ''' </summary>
  Friend Function GetINIVar(ByRef INIPath As String, ByRef Block As String, ByRef Attrib As String) As String
    If FileIsPresent(INIPath) = False Then Exit Function

    Dim aFile As Short, aPos As Short
    Dim tVar As String, tLine As String, tBlock As String

    aFile = OpenFileForRead(INIPath, False)

    While EOF(aFile) = False
      tLine = getLine(aFile)

      If GetContent(tLine, "[", "]", 1, 1) <> "" Then
        tBlock = GetContent(tLine, "[", "]", 1, 1)

      ElseIf tBlock = Block And Mid(tLine, 1, 2) <> "//" Then
        aPos = InStr(1, tLine, "=")

        ' A line ending in '=' is skipped, so an empty value reads as not found.
        If aPos > 0 And aPos < Len(tLine) Then
          tVar = Mid(tLine, 1, aPos - 1)

          If tVar = Attrib Then
            FileClose(aFile)

            Return Mid(tLine, aPos + 1)
          End If
        End If
      End If
    End While

    FileClose(aFile)

    Return ""
  End Function

  '' gets the path of the executing application
  Friend Function AppPath() As String
    Return Application.StartupPath
  End Function

  '' extract Filename without Path
  Friend Function getFilename(ByVal Filepath As String, Optional ByVal includeExtension As Boolean = True) As String
    Dim Int As Integer
    Dim Pos As Integer

    Int = GetLast(Filepath, "\")
    If includeExtension = True Then
      Return Mid(Filepath, Int + 1)
    Else
      Pos = GetLast(Filepath, ".")
      ' Without a dot the whole name is kept.
      If Pos = 0 Then Pos = Len(Filepath) + 1
      Return Mid2(Filepath, Int + 1, Pos - 1)
    End If
  End Function

  '' extract File extension from Filepath
  Friend Function getFileExtension(ByVal Filepath As String, Optional ByVal includeDot As Boolean = False) As String
    Dim Int As Integer

    Int = GetLast(Filepath, ".")
    ' A path without a dot has no extension.
    If Int = 0 Then
      Return ""
    End If
    ' Stepping back one position keeps the dot in the result.
    If includeDot = True Then
      Int = Int - 1
    End If

    Return Mid(Filepath, Int + 1)
  End Function

  '' extract full Pathname from Filepath
  Friend Function getPathname(ByVal Filepath As String, Optional ByVal includeLastSeperator As Boolean = False) As String
    Dim Int As Integer

    Int = GetLast(Filepath, "\")
    If Int = 0 Then
      Return ""
    End If

    If includeLastSeperator = False Then Int = Int - 1

    Return Mid(Filepath, 1, Int)
  End Function

  '' safer File Move than VB's FileCopy method
  Friend Sub myMove(ByRef srcPath As String, ByRef trgPath As String)
    On Error GoTo ERR_MOVE

    If FileIsPresent(srcPath) Then
      makeOld(trgPath)

      Rename(srcPath, trgPath)
    End If
    Exit Sub
  ERR_MOVE:
    Call MsgBox("Error moving '" & srcPath & "' to '" & trgPath & "'!", MsgBoxStyle.Exclamation, "Move Error")
  End Sub

  '' safer File Copy than VB's FileCopy method
  Friend Sub myCopy(ByRef srcPath As String, ByRef trgPath As String)
    On Error GoTo ERR_COPY

    If FileIsPresent(srcPath) Then
      makeOld(trgPath)

      Call FileCopy(srcPath, trgPath)
    End If
    Exit Sub
  ERR_COPY:
    Call MsgBox("Error copying '" & srcPath & "' to '" & trgPath & "'!", MsgBoxStyle.Exclamation, "Copy Error")
  End Sub

  '' safer File Delete than VB's Kill method
  Friend Sub myDelete(ByRef Path As String)
    On Error GoTo ERR_DEL
    If FileIsPresent(Path) Then
      Call Kill(Path)
    End If
    Exit Sub
  ERR_DEL:
    Call MsgBox("Error deleting '" & Path & "'!", MsgBoxStyle.Exclamation, "Delete Error")
  End Sub

  '' safer File Exec without WSC
  Friend Sub myExec(ByRef Path As String, Optional ByRef addParam As String = "")
    If FileIsPresent(Path) Then
      ' addParam is appended as-is, so it must begin with a space. Path is quoted, as it may hold
      ' spaces. Shell returns without waiting.
      Shell(Chr(34) & Path & Chr(34) & addParam, AppWinStyle.NormalFocus, False, -1)
    End If
  End Sub

  '' Rename Path to Path.Old. Careful, does not ask for existing Olds !!!
  Friend Sub makeOld(ByRef Path As String)
    On Error GoTo ERR_OLD
    Dim Int As Short, NewPath As String

    If FileIsPresent(Path) Then
      Int = InStrRev(Path, ".")
      NewPath = Path
      If Int > 1 Then NewPath = Mid(NewPath, 1, Int - 1)
      NewPath = NewPath & ".old"

      myDelete(NewPath)
      Rename(Path, NewPath)
    End If
    Exit Sub
  ERR_OLD:
    Call MsgBox("Error oldening '" & Path & "'!", MsgBoxStyle.Exclamation, "Oldening Error")
  End Sub

#End Region

#Region " Dir/Folder Stuff "

  '' The VB built-in Rmdir function cannot delete populated folders
  Friend Sub KillFolder(ByVal FolderPath As String)
    Dim aDir As String
    Dim aSubDir(0) As String

    ' Remove files
    aDir = Dir(FolderPath & "\*", FileAttribute.Normal)
    While aDir <> ""
      Kill(FolderPath & "\" & aDir)
      aDir = Dir()
    End While

    ' Collect subdirectories
    aDir = Dir(FolderPath & "\*", FileAttribute.Directory)
    While aDir <> ""
      ' Dir with the Directory attribute also returns plain files, so each entry is tested.
      If GetAttr(FolderPath & "\" & aDir) And FileAttribute.Directory Then
        Dim iUB As Integer = UBound(aSubDir) + 1
        ReDim Preserve aSubDir(iUB)
        aSubDir(iUB) = FolderPath & "\" & aDir
      End If

      aDir = Dir()
    End While

    ' Remove subdirectories
    Dim i As Integer
    ' Starts at 1 because slot 0 is never filled.
    For i = 1 To UBound(aSubDir)
      KillFolder(aSubDir(i))
    Next i

    ' Remove directory
    RmDir(FolderPath)
  End Sub

#End Region

End Module
