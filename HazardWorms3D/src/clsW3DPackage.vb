' Reads a Worms 3D XOM archive into memory, gives access to its values by name, and keeps the raw
' bytes consistent when those values change. Load walks the top-level blocks in file order. TYPE
' blocks register container types with their expected counts, STRS fills the string table and its
' offsets, and each CTNR block is handed to the first type that still expects containers. Only
' after the whole walk does every container fill its values, so all strings and containers are
' registered first. Callers then read or write values as "Container->Property", save the byte
' buffer, or export it as XML or tree nodes.
Imports System.Windows.Forms

Public Class clsW3DPackage
    '#################################################################################
    ' Worms 3D XOM-Archive file Loader/Saver
    ' Dieser Teil der DLL wird zur Verarbeitung von XOM Dateien verwendet.
    ' XOM Dateien sind Archive welche fast die gesamten in einem Level von Worms 3D
    '  enthaltenen Objekte beinhalten.
    '#################################################################################

    '-- Teilobjekte -----------------------------------------------------------------------------------
    Friend WFile As New clsFile

    '-- Properties -----------------------------------------------------------------------------------
    Public ReadOnly Property Version() As Single
        Get
            Version = 1.2F
        End Get
    End Property
    Public Property Filename() As String
        Get
            Return WFile.Filename
        End Get
        Set(value As String)
            WFile.Filename = value
        End Set
    End Property
    Public ReadOnly Property isUnsaved() As Boolean
        Get
            ' Unsaved lives in the module, so every package instance shares it: a write through
            ' any instance marks all of them unsaved, and Clear, Load or Save on any one resets
            ' it.
            isUnsaved = Unsaved
        End Get
    End Property
    ''' <summary>
    ''' VarName has the form "Container-&gt;Property". For "O:3-&gt;x", SepPos is 4, the property
    ''' begins at 4 + 2 and is "x", and container 3 is taken by index. An unknown container gives
    ''' "". An unknown property shows a message and returns Nothing, because the result was never
    ''' assigned.
    ''' </summary>
    Default Public Property Variable(ByVal VarName As String) As String
        Get
            Dim Cont As clsW3DContainer
            Dim SepPos As Integer
            Dim ReqPropertyName As String

            SepPos = InStr(VarName, ClassSep, CompareMethod.Text)
            Cont = VariableCont(VarName)
            ReqPropertyName = Mid(VarName, SepPos + Len(ClassSep))
            If Cont Is Nothing Then
                Variable = ""
            Else
                Try
                    Variable = Cont.getPropertyStr(ReqPropertyName)
                Catch ex As ArgumentException
                    MsgBox("Property '" & VarName & "' not found!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
                End Try
            End If
        End Get
        Set(value As String)
            Dim Cont As clsW3DContainer
            Dim SepPos As Integer
            Dim ReqPropertyName As String

            SepPos = InStr(VarName, ClassSep, CompareMethod.Text)
            Cont = VariableCont(VarName)
            ReqPropertyName = Mid(VarName, SepPos + Len(ClassSep))
            ' The flag is set before the container is checked, so even a write to an unknown
            ' container marks the package as changed.
            Unsaved = True
            If Cont Is Nothing Then
                Exit Property
            End If
            Try
                Cont.setPropertyStr(ReqPropertyName, value)
            Catch ex As ArgumentException
                MsgBox("Property '" & VarName & "' not found!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
            End Try
        End Set
    End Property
    Public ReadOnly Property Seperator() As String
        Get
            Seperator = ClassSep
        End Get
    End Property

    '-- Innere Variablen -----------------------------------------------------------------------------
    Friend ContainerType As New Collection              '<- contains a collection of all different known Container Types in worldfile
    ''' <summary>
    ''' Items are first keyed "O:n". ChangedContainerName later re-keys an item by its name but
    ''' keeps its position, so index n stays valid for the "O:" form.
    ''' </summary>
    Friend Container As New Collection                  '<- contains all known objects/containers of this archive
    ''' <summary>
    ''' Slot 0 is a placeholder, both from the start and after Clear. AddString fills from 1, so
    ''' string i belongs to offset-table entry i-1.
    ''' </summary>
    Friend Strings(0) As aSTRS                         '<- all known String left in their Strings section in this archive
    ''' <summary>
    ''' The block's data length sits at +8 and its offset table at +16, both read by Load and
    ''' rewritten by ChangedString.
    ''' </summary>
    Friend StrBasePos As Integer                        'Pos where Strings Block starts
    Friend StrStartPos As Integer                       'Pos where the Strings Data starts
    Friend XDataBankID As Integer
    Public Event CheckSelection(ByVal theNode As TreeNode)

    '-- meine Funktionen -----------------------------------------------------------------------------
    Private Function VariableCont(ByVal VarName As String) As clsW3DContainer
        Dim SepPos As Integer
        Dim ConName As String
        Dim ContID As Integer
        Dim OCont As clsW3DContainer

        ' The "O:" form uses the number directly as a 1-based collection index. Any other name is
        ' looked up as a key and then re-read through its ID. An unknown name, or an "O:" number
        ' that is no index, returns Nothing after the message.
        SepPos = InStr(VarName, ClassSep, CompareMethod.Text)
        ' A VarName without "->" gives SepPos 0, so Mid with length -1 raises ArgumentException
        ' and ends in the handler below.
        Try
            ConName = Mid(VarName, 1, SepPos - 1)
            If Left(ConName, 2) = "O:" Then
                ContID = CInt(Mid(ConName, 3))
            Else
                ContID = Container(ConName).ID
            End If
            OCont = Container.Item(ContID)
        Catch ex As Exception When TypeOf ex Is ArgumentException Or TypeOf ex Is IndexOutOfRangeException Or TypeOf ex Is InvalidCastException Or TypeOf ex Is OverflowException
            MsgBox("Container '" & VarName & "' not found!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
            Exit Function
        End Try
        VariableCont = OCont
    End Function
    Friend Function AddContainerType(ByVal Name As String, ByVal ContNumSpec As Integer) As Integer
        Dim aContType As New clsW3DContainerType(Name, Me)

        aContType.ContainerNumSpec = ContNumSpec
        ' The name is the collection key, so a second TYPE block whose cut name repeats one
        ' already added makes Collection.Add raise ArgumentException. Load does not catch it.
        ContainerType.Add(aContType, Name)
        AddContainerType = ContainerType.Count
    End Function
    Friend Function AddContainer(ByVal TypeName As String, ByVal StartOffset As Integer) As Integer
        Dim outObj As New clsW3DContainer(ContainerType.Item(TypeName), StartOffset, Me)

        ' The key is built from the count before adding plus one, so "O:n" names index n at the
        ' moment of insertion.
        Container.Add(outObj, "O:" & CStr(Container.Count + 1))
        AddContainer = Container.Count
    End Function
    Friend Function AddContainer2(ByVal TypeName As String, ByVal StartOffset As Integer) As Integer
        Dim ContID As Integer

        ContID = AddContainer(TypeName, StartOffset)
        ' Load uses the returned length to jump to the next block and treats zero as a type
        ' without a known layout.
        AddContainer2 = Container(ContID).Length
    End Function
    Friend Function AddString(ByVal Text As String, ByVal Pos As Integer) As Integer
        Dim NewArraySize As Integer

        ' The array grows by exactly one slot per call, and the returned index is that new slot.
        NewArraySize = UBound(Strings) + 1
        ReDim Preserve Strings(NewArraySize)
        Strings(NewArraySize).Text = Text
        Strings(NewArraySize).Pos = Pos
        Strings(NewArraySize).OldLen = Len(Text)
        AddString = NewArraySize
    End Function
    Public Sub Clear()
        Dim i As Integer

        ' Count is read once when the loop starts, and index 1 is removed on each pass, so the
        ' collection empties without skipping items as indices shift.
        For i = 1 To ContainerType.Count
            ContainerType.Remove(1)
        Next
        For i = 1 To Container.Count
            Container.Remove(1)
        Next
        ReDim Strings(0)
        XDataBankID = 0
        WFile.Clear()
        Unsaved = False
    End Sub
    Friend Sub ChangedString(ByVal StrID As Integer)
        Dim Ch As Integer
        Dim i, incr As Integer
        Dim aCont As clsW3DContainer
        Dim StrPos As Integer

        ' Example: "abc" becomes "abcde", so Ch = 2. The block length grows by 2, two zero bytes
        ' go in at the string's start, and every later string offset and container start moves by
        ' 2. An unchanged length does nothing.
        If Strings(StrID).OldLen <> Len(Strings(StrID).Text) Then
            Ch = Len(Strings(StrID).Text) - Strings(StrID).OldLen
            Strings(StrID).OldLen = Len(Strings(StrID).Text)

            'setzt Block-Länge neu
            incr = getInteger(WFile.getBytes, StrBasePos + 8)
            incr = incr + Ch
            setInteger(WFile.getBytes, StrBasePos + 8, incr)
            StrPos = StrStartPos + Strings(StrID).Pos
            If Ch > 0 Then
                ' Bytes are inserted or removed at the start of the string, and setString then
                ' writes the new text from that same position over the adjusted span.
                WFile.InsertByte(StrPos, 0, Ch)
            ElseIf Ch < 0 Then
                WFile.DelByte(StrPos, 0 - Ch)
            End If
            setString(WFile.getBytes, StrPos, Strings(StrID).Text, True)
            ' Only strings stored after the changed one move. Each moved string i has its table
            ' entry at +16 + 4*(i-1) rewritten, the same layout Load reads.
            For i = 1 To UBound(Strings)
                If Strings(i).Pos > Strings(StrID).Pos Then
                    Strings(i).Pos = Strings(i).Pos + Ch
                    setInteger(WFile.getBytes, StrBasePos + 16 + 4 * (i - 1), Strings(i).Pos)
                End If
            Next
            ' Every container start moves by Ch, which keeps the offsets right for containers
            ' placed after the string block.
            For Each aCont In Container
                aCont.StartOffset = aCont.StartOffset + Ch
            Next
        End If
    End Sub
    Friend Function CutName(ByVal BaseName As String) As String
        ' Names longer than 31 characters are cut to 31. Load applies this to every TYPE name, so
        ' collection keys never exceed that length.
        If Len(BaseName) > 31 Then
            CutName = Mid(BaseName, 1, 31)
        Else
            CutName = BaseName
        End If
    End Function
    Friend Sub ChangedContainerName(ByVal ContID As Integer)
        Dim aCont As clsW3DContainer

        ' The container is removed and then re-added Before its old index under its new name key,
        ' so its position is kept. If it was the last item, no item sits at that index any more,
        ' so it is appended instead.
        aCont = Container.Item(ContID)
        Container.Remove(ContID)
        If Container.Count >= ContID Then
            Container.Add(aCont, aCont.Name, ContID)
        Else
            Container.Add(aCont, aCont.Name)
        End If
    End Sub
    Friend Sub CheckSel(ByVal theNode As TreeNode)
        RaiseEvent CheckSelection(theNode)
    End Sub
    ''' <summary>
    ''' One byte below &amp;H80 is the value itself. Otherwise a second byte adds (b1 - 1) * 128.
    ''' For &amp;H85 &amp;H02 that gives 133 + 128 = 261, the same as (133 - 128) + 2 * 128.
    ''' </summary>
    Friend Function getVarNum(ByVal atOffset As Integer, Optional ByRef Position As Integer = 0) As Integer
        Dim NSize As Integer
        Dim var As Integer

        var = -1
        NSize = getVarNumSize(atOffset)
        ' Position grows by 1 or 2 through ByRef, so callers can chain reads across consecutive
        ' fields.
        Position = Position + NSize
        If NSize > 0 Then
            var = getByte(WFile.getBytes, atOffset)
            If NSize = 2 Then
                var = var + (getByte(WFile.getBytes, atOffset + 1) - &H1) * &H80
            End If
        End If
        getVarNum = var
    End Function
    Friend Function getVarNumSize(ByVal atOffset As Integer) As Integer
        If getByte(WFile.getBytes, atOffset) >= &H80 Then
            getVarNumSize = 2
        Else
            getVarNumSize = 1
        End If
    End Function
    Friend Function getVarString(ByVal atOffset As Integer, Optional ByRef Position As Integer = 0) As String
        Dim StringID As Integer

        StringID = getVarNum(atOffset, Position)
        ' ID 0 is the table placeholder. For any ID outside 1 to UBound, the function is never
        ' assigned and returns Nothing.
        If StringID > 0 And StringID <= UBound(Strings) Then
            getVarString = Strings(StringID).Text
        Else
            'doesn't work for 'StringID = 0'
        End If
    End Function
    Friend Function getIdentTypeSize(ByVal IdentType As ByteIdentType, Optional ByRef Position As Integer = 0) As Integer
        Select Case IdentType
            Case ByteIdentType.bNone : getIdentTypeSize = 0
            Case ByteIdentType.bByte, ByteIdentType.bBoolean : getIdentTypeSize = 1
            Case ByteIdentType.bShort : getIdentTypeSize = 2
            Case ByteIdentType.bInteger, ByteIdentType.bUInteger, ByteIdentType.bFloat, ByteIdentType.bBoolBig : getIdentTypeSize = 4
            ' For these two types, Position is used as a file offset, so the size comes from the
            ' first byte stored there.
            Case ByteIdentType.bString, ByteIdentType.bVarNum : getIdentTypeSize = getVarNumSize(Position)
            Case Else : getIdentTypeSize = 0
        End Select
    End Function
    Public Function Load(ByVal FileToLoad As String, Optional ByVal ForceLoadNames As Boolean = False) As Boolean
        Dim fLength As Integer                         'Gesamtlänge der XOM Datei
        Dim i As Integer
        Dim ctr As Integer                              'Offset innerhalb der XOM-Datei in dem die active Node startet
        Dim ContTypNum As Integer                       'number of Container Typs found so far
        Dim ContLength As Integer
        Dim cAccTypeNum As Integer = 0                  'Containertyp-Anzahl
        Dim ident As String
        Dim ProbeLength As Integer
        Dim HOffset, StrOffset As Integer
        Dim HSearched As String                         'Name des gesuchten Typen
        Dim HLength As Integer
        Dim NewContainerTypeName As String
        Dim contTypFound As Boolean
        '
        'Datei laden und Container aufteilen / benennen
        '
        ctr = 0
        'Vorhanden Objekte ausrotten
        Clear()

        ' If the file cannot be read, Load returns False, the default value that was never set.
        If WFile.Load(FileToLoad, False) = False Then Exit Function
        fLength = WFile.Length

        ' ctr always points at the next block tag. Each case advances ctr past its block, and an
        ' unknown tag ends the walk.
        Do
            ident = getString(WFile.getBytes, ctr, 4)
            Select Case ident
                Case "MOIK"
                    ContTypNum = getInteger(WFile.getBytes, ctr + 24)
                    ProbeLength = getInteger(WFile.getBytes, ctr + 28)
                    ' The MOIK header takes a fixed 64 bytes.
                    ctr = ctr + 64
                Case "TYPE"
                    ' The type name sits at +32 in a 32-byte field, and the number of containers
                    ' of this type is read from +8.
                    HSearched = CutName(getString(WFile.getBytes, ctr + 32, 32))
                    HOffset = getInteger(WFile.getBytes, ctr + 8)
                    'meinen Container Array erweitern und das Ergebnis eintragen
                    AddContainerType(HSearched, HOffset)

                    ctr = ctr + 64
                Case "GUID"
                    ctr = ctr + 16
                Case "SCHM"
                    ctr = ctr + 16
                Case "STRS"
                    '  Strings sektion
                    HOffset = getInteger(WFile.getBytes, ctr + 4) - 1
                    HLength = getInteger(WFile.getBytes, ctr + 8)
                    StrStartPos = ctr + 16 + (4 * HOffset)
                    StrBasePos = ctr
                    '  Strings Array initialisieren/aufbauen
                    For i = 1 To HOffset
                        StrOffset = getInteger(WFile.getBytes, ctr + 16 + (4 * (i - 1)))
                        HOffset = StrStartPos + StrOffset
                        AddString(getString(WFile.getBytes, HOffset, 0), StrOffset)
                    Next

                    ' The next block begins right after HLength bytes of string data.
                    ctr = StrStartPos + HLength         'Position auf das Ende vom STRS Block setzen

                Case "CTNR"
                    contTypFound = False
                    ContLength = 0
                    cAccTypeNum = cAccTypeNum + 1
                    'ermittel was der nächste Container ist
                    'And set adjacent infos like length of what my know data structure
                    For Each aContType As clsW3DContainerType In ContainerType
                        If aContType.ContainerNum < aContType.ContainerNumSpec Then
                            contTypFound = True
                            ContLength = AddContainer2(aContType.Name, ctr)
                            If ContLength = 0 Then
                                NewContainerTypeName = aContType.Name
                            End If
                            Exit For
                        End If
                    Next
                    If ContLength > 0 Then
                        ctr = ctr + ContLength          'Position auf das Ende vom CTNR Block setzen
                    ElseIf contTypFound = False Then
                        MsgBox("Container processing aborted cause of a unspecified Container!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
                        Exit Do
                    Else
                        MsgBox("Container processing aborted cause of unknown Container Type '" & NewContainerTypeName & "'!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
                        Exit Do
                    End If
                Case Else
                    MsgBox("Package aborted cause of an Unknown Base Node: " & ident, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
                    Exit Do
            End Select
        Loop Until ctr >= fLength

        '
        'Bekanntes Elemente mit Werten füllen
        '
        For i = 1 To Container.Count
            ' Values are filled only after the walk, so any container can read strings and other
            ' containers registered later in the file.
            Container(i).DoActions()
        Next
        '
        'abschliessende Dinge erledigen
        If ForceLoadNames = True Then
            ' Building a tree into a discarded node runs DrawNodes over the shown containers once,
            ' right after loading.
            getObjIDs()
        End If
        ' An abort inside the walk still reaches this point, so Load returns True with whatever
        ' containers were registered before the abort.
        Unsaved = False
        Load = True
    End Function
    Public Function Save(Optional ByVal aFilename As String = "") As Boolean
        ' An empty name saves back to the file that was loaded. The flag is cleared only when the
        ' write succeeds.
        If aFilename = "" Then aFilename = WFile.Filename
        If WFile.Save(aFilename, 0, -1) = False Then Exit Function
        Unsaved = False
        Save = True
    End Function
    Public Function ToXML() As String
        Dim xOstring As String
        Dim head As Integer

        ' Only the first XDataBank container writes its fragment. Without one, the output holds
        ' just the archive and object wrappers.
        AddTextLine(xOstring, "<?xml version='1.0' ?>", False)
        AddTextLine(xOstring, "<xomArchive>", False)
        AddTextLine(xOstring, "  <xomObjects>", False)
        'Container suchen und ein XOM Fragment rein schreiben lassen
        For Each aCont As clsW3DContainer In Container
            If aCont.BaseType.FullName = "XDataBank" Then
                aCont.getXML(xOstring, head)
                Exit For
            End If
        Next
        AddTextLine(xOstring, "  </xomObjects>", False)
        AddTextLine(xOstring, "</xomArchive>", False)
        xOstring = xOstring & ZUB

        Return xOstring
    End Function
    Public Sub ToTreeNodes(ByRef ParentNode As TreeNodeCollection, Optional ByVal Complex As Boolean = False)
        'Complex = False anzeigen was die Standardansicht ist
        Dim head As Integer
        Dim xOFound As Boolean = False
        head = 0
        ' The target collection is emptied first, so repeated calls replace the tree rather than
        ' append to it.
        ParentNode.Clear()
        'Container suchen
        For Each Item As clsW3DContainer In Container
            If Item.BaseType.FullName = "XDataBank" Then
                Item.DrawNodes(ParentNode, head, Complex, Not Complex)
                xOFound = True
                Exit For
            End If
        Next
        ' Without an XDataBank root, every container is drawn at the top level, in collection
        ' order.
        If xOFound = False Then
            For Each Item As clsW3DContainer In Container
                Item.DrawNodes(ParentNode, head, Complex, Not Complex)
            Next
        End If
    End Sub
    Public Function GetVariableArray(Optional ByVal BaseVar As String = "") As String()
        Dim oStr(0) As String

        ' Each container receives the same array and base filter in turn, so the result follows
        ' the collection order.
        For Each item As clsW3DContainer In Container
            item.GetVariableArray(oStr, BaseVar)
        Next
        Return oStr
    End Function
    Public Function GetContainerType(ByVal VarName As String) As String
        Dim tCont As clsW3DContainer

        ' A name without "->" is used directly as a collection key. If that key is missing, the
        ' collection raises its ArgumentException to the caller, with no message shown.
        If InStr(VarName, Seperator) > 0 Then
            tCont = VariableCont(VarName)
        Else
            tCont = Container(VarName)
        End If
        ' An unknown name has had its message from VariableCont and gives Nothing.
        If tCont IsNot Nothing Then GetContainerType = tCont.BaseType.Name
    End Function
    Public Function GetVariableType(ByVal VarName As String) As String
        Dim ProPos As Integer
        Dim PropName As String
        Dim tCont As clsW3DContainer

        tCont = VariableCont(VarName)
        ProPos = InStr(VarName, Seperator) + Len(Seperator)
        PropName = Mid(VarName, ProPos)
        ' Any type without a case here reports "None", and so does an unknown container.
        If tCont Is Nothing Then Return "None"
        Select Case tCont.BaseType.IdentBytes(PropName).Type
            Case ByteIdentType.bByte : Return "Byte"
            Case ByteIdentType.bShort : Return "Short"
            Case ByteIdentType.bInteger : Return "Integer"
            Case ByteIdentType.bUInteger : Return "UInteger"
            Case ByteIdentType.bFloat : Return "Float"
            Case ByteIdentType.bString : Return "String"
            Case ByteIdentType.bVarNum : Return "VarNum"
            Case ByteIdentType.bBoolean : Return "Boolean"
            Case ByteIdentType.bBoolBig : Return "BigBoolean"
            Case Else : Return "None"
        End Select
    End Function
    Public Function HasVariable(ByVal VarName As String) As Boolean
        Dim SepPos As Integer
        Dim ConName As String
        Dim ContID As Integer
        Dim ReqPropertyName As String
        Dim OCont As clsW3DContainer

        ' This mirrors VariableCont but stays silent, and any lookup failure simply gives False.
        SepPos = InStr(VarName, ClassSep, CompareMethod.Text)
        ReqPropertyName = Mid(VarName, SepPos + Len(ClassSep))
        Try
            ConName = Mid(VarName, 1, SepPos - 1)
            If Left(ConName, 2) = "O:" Then
                ContID = CInt(Mid(ConName, 3))
            Else
                ContID = Container(ConName).ID
            End If
            OCont = Container.Item(ContID)
        Catch ex As Exception When TypeOf ex Is ArgumentException Or TypeOf ex Is IndexOutOfRangeException Or TypeOf ex Is InvalidCastException Or TypeOf ex Is OverflowException
            Return False
        End Try
        If OCont Is Nothing Then
            Return False
        Else
            Try
                ' The value is read only as a probe. An unknown property surfaces as
                ' ArgumentException and gives False.
                OCont.getPropertyStr(ReqPropertyName)
            Catch ex As ArgumentException
                Return False
            End Try
            Return True
        End If
    End Function

    '-- debugging hilfen ----------------------------------------------------------------------
    Private Sub getObjIDs()
        Dim MyTree As New TreeNode
        ToTreeNodes(MyTree.Nodes)
    End Sub
End Class
