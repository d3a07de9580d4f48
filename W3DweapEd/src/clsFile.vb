''' <summary>
''' Keeps a file's bytes in one array so callers can read, write, insert, append and delete them,
''' then write all of it or a slice back. Load replaces the buffer, or with doAdd appends another
''' file to it. Save writes to the stored or the given name, and first renames any existing file to
''' a backup. The Unloaded flag marks an empty object: Length then reports 0, and Load, AddByte and
''' InsertByte start a new array instead of extending the old one.
''' </summary>
Class clsFile
    ' category: Files
    ' purpose : Loads a CLF to memory and allows Access to its Bytes

#Region " Declarations "
    Public Filename As String
    Private aBytes() As Byte
    ''' <summary>
    ''' True until bytes are loaded or added, and Clear sets it again, because the array itself
    ''' keeps one element when empty.
    ''' </summary>
    Private Unloaded As Boolean = True
    Public ReadOnly Property Length() As Integer
        Get
            ' The number of bytes, 0 while nothing is loaded.
            If Unloaded Then Length = 0 Else Length = aBytes.Length
        End Get
    End Property
#End Region

#Region " Load/Save/Close "

    ''' <summary>
    ''' Loads at once. If opening fails, the object stays empty but Filename is already set.
    ''' </summary>
    Public Sub New(ByVal aFilename As String)
        Load(aFilename)
    End Sub

    Public Sub New()
        ' nothing to do
    End Sub

    Public Function Load(ByVal aFilename As String, Optional ByVal doAdd As Boolean = False) As Boolean
        Dim InFile As Integer
        Dim BackupBytes() As Byte
        Dim Length As Integer

        ' Appending to an empty object is treated as a fresh load.
        If Unloaded Then
            doAdd = False
        End If
        If Not doAdd Then
            Clear()
        End If
        Filename = aFilename
        InFile = OpenFileForRead(Filename, False)
        If InFile = 0 Then
            MsgBox("File '" & Filename & "' could not be opened!", MsgBoxStyle.Critical, "Error")
            Load = False
            Exit Function
        End If

        If Not doAdd Then
            ReDim aBytes(LOF(InFile) - 1)
            Unloaded = False
            FileGet(InFile, aBytes)
        Else
            ' Append path: with 10 loaded bytes (last index 9) and a 4-byte file, the array grows
            ' to index 13 and the new bytes land at 10..13. Length here is the local variable, not
            ' the property.
            Length = UBound(aBytes)
            ReDim BackupBytes(LOF(InFile) - 1)
            ReDim Preserve aBytes(Length + LOF(InFile))
            FileGet(InFile, BackupBytes)
            Array.Copy(BackupBytes, 0, aBytes, Length + 1, BackupBytes.Length)
        End If
        FileClose(InFile)


        Load = True
    End Function

    Public Function Save(Optional ByVal aFilename As String = "", Optional ByVal StartOffset As Integer = 0, Optional ByVal aLength As Integer = -1) As Boolean
        Dim OutFile As Integer
        Dim Buffer() As Byte

        If Not aFilename = "" Then
            Filename = aFilename
        End If
        If Filename = "" Then
            MsgBox("You need to specify a Filename!", MsgBoxStyle.Critical, "File Error")
            Return False
        End If

        If aLength = -1 Then
            ' -1 means up to the end: with 10 bytes and StartOffset 4, six bytes are written.
            aLength = UBound(aBytes) - StartOffset + 1
        End If

        ' make a backup of an existing file:
        '    vital_mdl.kmt --> vital_mdl.old
        If FileIsPresent(Filename) Then
            Dim aLast As Integer
            aLast = GetLast(Filename, ".")
            aLast = Len(Filename) - aLast
            Dim NewDest As String
            ' A name without a dot keeps all of it: vital_mdl --> vital_mdl.old
            If aLast = Len(Filename) Then NewDest = Filename & ".old" Else NewDest = MidLeft(Filename, -aLast) & "old"
            ' Rename fails when the target exists, so an older backup is removed first.
            If FileIsPresent(NewDest) Then
                Kill(NewDest)
            End If
            Rename(Filename, NewDest)
        End If

        ' open
        OutFile = OpenFileForWrite(Filename)
        ' By this point any existing file has already been renamed to its backup name.
        If OutFile = 0 Then
            Return False
        End If

        ' write
        If StartOffset = 0 And aLength = UBound(aBytes) + 1 Then
            FilePut(OutFile, aBytes)
        Else
            ReDim Buffer(aLength - 1)
            Array.Copy(aBytes, StartOffset, Buffer, 0, aLength)
            FilePut(OutFile, Buffer)
        End If

        ' close
        FileClose(OutFile)
        Return True
    End Function


#End Region

#Region " Byte Editing "

    ''' <summary>
    ''' Returns the index the byte was placed at. A Position of 0 or more is handed to InsertByte.
    ''' Otherwise the byte is appended: with 5 bytes it is stored at index 5 and the array grows to
    ''' 6.
    ''' </summary>
    Public Function AddByte(ByVal Value As Byte, Optional ByVal Position As Integer = -1) As Integer
        ' add a byte to the end of the file
        Dim OldLength As Integer

        If Unloaded Then
            Position = -1
        End If
        If Position > -1 Then
            InsertByte(Position, Value, 1)
        Else
            If Unloaded Then
                Unloaded = False
                OldLength = 0
                ' Clear leaves a one-element array, so it is replaced rather than extended.
                ReDim aBytes(OldLength)
            Else
                OldLength = aBytes.Length
                ReDim Preserve aBytes(OldLength)
            End If
            Position = OldLength
            aBytes(Position) = Value
        End If
        Return Position
    End Function

    Public Sub InsertByte(ByVal Position As Integer, Optional ByVal Value As Byte = 0, Optional ByVal Amount As Integer = 1)
        ' insert one or more bytes

        If Unloaded Then
            Position = 0
        End If
        ' Front insert: Value fills indexes 0..Amount-1 and the old bytes move behind it. For
        ' example, 3 bytes with Amount 2 gives 5 bytes, with the old ones at 2..4.
        If Position = 0 Then
            Dim Buf() As Byte
            Dim IsU As Boolean
            IsU = Unloaded
            If Unloaded Then
                Unloaded = False
                ReDim Buf(Amount - 1)
            Else
                ' Buf is still unset here, so this only allocates the old length plus Amount.
                ReDim Preserve Buf(UBound(aBytes) + Amount)
            End If
            Dim i As Integer
            For i = 0 To Amount - 1
                Buf(Position + i) = Value
            Next
            If Not IsU Then
                Array.Copy(aBytes, 0, Buf, Amount, aBytes.Length)
            End If
            aBytes = Buf
        ElseIf Position <= UBound(aBytes) Then
            Dim Buf2() As Byte
            ReDim Buf2(UBound(aBytes) + Amount)
            Array.Copy(aBytes, 0, Buf2, 0, Position)
            Dim i As Integer
            For i = 0 To Amount - 1
                Buf2(Position + i) = Value
            Next
            Array.Copy(aBytes, Position, Buf2, Position + Amount, UBound(aBytes) - (Position - 1))
            aBytes = Buf2
        Else
            Dim i As Integer
            For i = 1 To Amount
                AddByte(Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Needs a loaded buffer and Position + Amount no greater than Length. With 10 bytes, Position
    ''' 3 and Amount 2, indexes 0..2 stay, the 5 bytes from index 5 move to 3..7, and 8 bytes
    ''' remain.
    ''' </summary>
    Public Sub DelByte(ByVal Position As Integer, Optional ByVal Amount As Integer = 1)
        ' delete 1 or more bytes

        Dim Buf() As Byte
        ReDim Buf(UBound(aBytes) - Amount)

        Array.Copy(aBytes, 0, Buf, 0, Position)
        Array.Copy(aBytes, Position + Amount, Buf, Position, UBound(aBytes) - (Position - 1) - Amount)

        aBytes = Buf
    End Sub


    ''' <summary>
    ''' Default property, so obj(i) reads or writes a byte directly. An index outside the array
    ''' throws.
    ''' </summary>
    Default Public Property Bytes(ByVal Position As Integer) As Byte
        Get
            Bytes = aBytes(Position)
        End Get
        Set(ByVal NewValue As Byte)
            aBytes(Position) = NewValue
        End Set
    End Property


    Public Sub Clear()
        Unloaded = True

        ReDim aBytes(0)
    End Sub

    ''' <summary>
    ''' Returns the internal array itself, so writes through it change this object. After Clear it
    ''' holds one element although Length is 0.
    ''' </summary>
    Public Function getBytes() As Byte()
        getBytes = aBytes
    End Function
#End Region

End Class
