''' <summary>
''' Wraps one record of the parent package's byte buffer, running from its start offset up to the
''' next "CTNR" marker, and reads and writes its named fields through the layout in
''' BaseType.IdentBytes. A field either sits at a fixed offset or follows the fields before it, so
''' getValuePos walks the layout with a byte cursor that getProperty advances; a field whose
''' Requirement field is false takes no bytes. getXML and DrawNodes render the record as XML text or
''' tree nodes. They number records through a shared ByRef counter and then recurse into the
''' containers an XDataBank lists or a resource-details record points to. Names, string edits and
''' tree selection are passed back to the parent package.
''' </summary>
Friend Class clsW3DContainer

#Region " Variables "

    ''' <summary>
    ''' 1-based index this record takes in Parent.Container; it is used in "O:&lt;ID&gt;-&gt;Field"
    ''' tree tags and variable names, and is the key passed to ChangedContainerName.
    ''' </summary>
    Public ID As Integer

    ''' <summary>
    ''' Traversal number set by getXML and DrawNodes on each pass; WormsID and the default Name are
    ''' built from it, so they follow the most recent pass.
    ''' </summary>
    Public ObjID As Integer

    ''' <summary>
    ''' Layout shared by all records of the same type: the field list, its actions and the type
    ''' names all come from here.
    ''' </summary>
    Public BaseType As clsW3DContainerType

    ''' <summary>
    ''' Absolute offsets into the parent's byte buffer; the length is fixed at construction.
    ''' </summary>
    Private aStartOffset As Integer
    Private aLength As Integer

    Private Parent As clsW3DPackage

    Private aName As String

#End Region

#Region " Properties "

    Public Property StartOffset() As Integer
        Get
            Return Me.aStartOffset
        End Get
        Set(ByVal Value As Integer)
            Me.aStartOffset = Value
        End Set
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            Return Me.aLength
        End Get
    End Property

    Public ReadOnly Property EndOffset() As Integer
        Get
            ' Inclusive last byte: a record at 100 with length 60 ends at 159.
            Return Me.aStartOffset + Me.aLength - 1
        End Get
    End Property

    Public ReadOnly Property Bytes(ByVal Position As Integer) As Byte
        Get
            ' Position is relative to StartOffset and is not checked against Length, so a large
            ' value reads into the following record.
            Return Me.Parent.WFile(Me.aStartOffset + Position)
        End Get
    End Property

    Public Property Name() As String
        Get
            ' An unset name falls back to the generated "obj-N" id, which GetVariableArray uses to
            ' tell unnamed records apart.
            If Me.aName <> "" Then
                Return Me.aName
            Else
                Return Me.WormsID
            End If
        End Get
        Set(ByVal Value As String)
            ' Empty names and any name containing "obj-" in any case are ignored, so a custom name
            ' never looks like a generated id; an accepted name is reported to the parent by ID.
            If Value <> "" And InStr(Value, "obj-", CompareMethod.Text) = 0 Then
                Me.aName = Value
                Me.Parent.ChangedContainerName(ID)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Built from ObjID, not ID, so it changes with traversal order.
    ''' </summary>
    Public ReadOnly Property WormsID() As String
        Get
            Return "obj-" & Me.ObjID
        End Get
    End Property

#End Region

#Region " Construction "

    Public Sub New(ByRef newBaseType As clsW3DContainerType, ByVal newStartOffset As Integer, ByRef newParent As clsW3DPackage)
        Dim NextStart As Integer
        Parent = newParent
        ' ID is Parent.Container.Count + 1, the index this record gets if it is appended to the
        ' collection next; two records built before either is added get the same ID.
        ID = Parent.Container.Count + 1
        BaseType = newBaseType
        aStartOffset = newStartOffset
        ' The search begins one byte past the start so a marker at StartOffset itself is not
        ' matched; start 100 and next marker at 160 give length 60.
        NextStart = findString(Me.Parent.WFile.getBytes, aStartOffset + 1, "CTNR")
        If NextStart >= 0 Then
            aLength = NextStart - aStartOffset
        Else
            ' Without a later marker the record runs to the last byte of the buffer.
            aLength = UBound(Me.Parent.WFile.getBytes) - aStartOffset + 1
        End If

        BaseType.AddContainer(Me.ID)

        ' The package keeps a single XDataBank id, so a later XDataBank record overwrites it.
        If Me.BaseType.Name = "XDataBank" Then
            Me.Parent.XDataBankID = ID
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs the type's actions from index 1; index 0 is never visited. SetContainerName reads this
    ''' record's Value as a container index and gives that container this record's Name. Any error,
    ''' such as a bad index or failed conversion, ends the whole loop silently through Err1.
    ''' </summary>
    Public Sub DoActions()
        On Error GoTo Err1
        Dim i As Integer
        With Me.BaseType
            For i = 1 To UBound(.Actions)
                Select Case .Actions(i)
                    Case "SetContainerName" : Me.Parent.Container(CInt(Me.getProperty("Value"))).Name = Me.getProperty("Name") 'Container CTNRAddr = (Name:Name, Value:CTNRID)
                End Select

            Next
        End With

        Exit Sub
Err1:
    End Sub

    ''' <summary>
    ''' Default property, so container("Field") reads or writes a field by name as a raw typed
    ''' value.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As Object
        Get
            Return Me.getProperty(Name)
        End Get
        Set(ByVal Value As Object)
            Me.setProperty(Name, Value)
        End Set
    End Property

    ''' <summary>
    ''' An ArgumentException from the lookup is reported as False, and a known field typed bNone
    ''' also counts as absent.
    ''' </summary>
    Public Function hasProperty(ByVal Name As String) As Boolean
        Try
            Return CType(Me.BaseType.IdentBytes(Name), aByteIdent).Type <> ByteIdentType.bNone
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ActPos is a cursor relative to StartOffset holding the offset of the last byte consumed; a
    ''' field's Position counts from the byte after it. With ActPos 6, Position 1 and a 4-byte
    ''' field, the value is read at 7 and ActPos ends at 10, ready for the next field. Passing -1
    ''' makes getValuePos walk the layout to find the cursor, while fixed fields ignore the incoming
    ''' cursor and read at Position.
    ''' </summary>
    Public Function getProperty(ByVal Name As String, Optional ByRef ActPos As Integer = -1) As Object
        With CType(Me.BaseType.IdentBytes(Name), aByteIdent)
            Dim myPos As Integer

            If .isFixed Then
                myPos = .Position
                ActPos = .Position - 1
            Else
                If ActPos = -1 Then
                    ActPos = Me.getValuePos(Name)
                End If

                myPos = ActPos + .Position
                ActPos += .Position - 1
            End If

            ' The size is measured at the field's own bytes, so variable-length types move the
            ' cursor by what is actually stored.
            ActPos += Me.Parent.getIdentTypeSize(.Type, StartOffset + myPos)

            Select Case .Type
                Case ByteIdentType.bNone : Return ""
                Case ByteIdentType.bBoolean : Return getBoolean(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bBoolBig : Return getBoolean(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bByte : Return getByte(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bShort : Return getShort(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bInteger : Return getInteger(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bUInteger : Return getUInteger(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bFloat : Return getFloat(Me.Parent.WFile.getBytes, StartOffset + myPos)
                Case ByteIdentType.bString : Return Me.Parent.getVarString(StartOffset + myPos, 0)
                Case ByteIdentType.bVarNum : Return Me.Parent.getVarNum(StartOffset + myPos, 0)
                Case Else
                    ' An unrecognised type shows a message and the function returns Nothing.
                    MsgBox("Property '" & Name & "' not found!", MsgBoxStyle.Critical, "Error")
            End Select
        End With
    End Function

    ''' <summary>
    ''' Writes at the same offset getProperty would read, converting with CBool, CByte, CShort and
    ''' the like, so a value outside the field type's range raises a conversion error. Writes to
    ''' bBoolBig and bVarNum fields are ignored.
    ''' </summary>
    Public Sub setProperty(ByVal Name As String, ByVal Value As Object)
        With CType(Me.BaseType.IdentBytes(Name), aByteIdent)
            Dim myPos As Integer
            Dim tint As Integer

            ' As in getProperty, a fixed field sits at its own Position.
            If .isFixed Then
                myPos = .Position
            Else
                myPos = Me.getValuePos(Name) + .Position
            End If

            Select Case .Type
                Case ByteIdentType.bNone
                Case ByteIdentType.bBoolean : setBoolean(Me.Parent.WFile.getBytes, StartOffset + myPos, CBool(Value), 1)
                Case ByteIdentType.bBoolBig 'do nothing
                Case ByteIdentType.bByte : setByte(Me.Parent.WFile.getBytes, StartOffset + myPos, CByte(Value))
                Case ByteIdentType.bShort : setShort(Me.Parent.WFile.getBytes, StartOffset + myPos, CShort(Value))
                Case ByteIdentType.bInteger : setInteger(Me.Parent.WFile.getBytes, StartOffset + myPos, CInt(Value))
                Case ByteIdentType.bUInteger : setUInteger(Me.Parent.WFile.getBytes, StartOffset + myPos, CType(Value, UInt32))
                Case ByteIdentType.bFloat : setFloat(Me.Parent.WFile.getBytes, StartOffset + myPos, CSng(Value))
                Case ByteIdentType.bString
                    ' A string field stores an index into the parent's string table: the text is
                    ' changed there and reported through ChangedString, and this record's bytes
                    ' stay as they are; an index of 0 or less changes nothing.
                    tint = Me.Parent.getVarNum(StartOffset + myPos, 0)
                    If tint > 0 Then
                        Me.Parent.Strings(tint).Text = CStr(Value)
                        Me.Parent.ChangedString(tint)
                    End If
                Case ByteIdentType.bVarNum 'do nothing
                Case Else : MsgBox("Property '" & Name & "' not found!", MsgBoxStyle.Critical, "Error")
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Text form used by XML and tree output: booleans lowercased to "true" or "false", floats
    ''' passed through DecPoint, other types through CStr or ToString. ActPos is passed through, so
    ''' this advances the same cursor getProperty does.
    ''' </summary>
    Public Function getPropertyStr(ByVal Name As String, Optional ByRef ActPos As Integer = -1) As String
        With CType(Me.BaseType.IdentBytes(Name), aByteIdent)
            Select Case .Type
                Case ByteIdentType.bBoolean, ByteIdentType.bBoolBig
                    Return LCase(Me.getProperty(Name, ActPos))
                Case ByteIdentType.bFloat
                    Return DecPoint(CStr(Me.getProperty(Name, ActPos)))
                Case ByteIdentType.bString
                    Return CStr(Me.getProperty(Name, ActPos))
                Case ByteIdentType.bUInteger
                    Return Me.getProperty(Name, ActPos).ToString
                Case Else
                    Return CStr(Me.getProperty(Name, ActPos))
            End Select
        End With

    End Function

    ''' <summary>
    ''' Inverse of getPropertyStr: only "true" in any case gives True and any other text gives
    ''' False. Floats go through DecLocal before CSng, and UInt32.Parse raises on text that is not
    ''' an unsigned whole number. Other types pass the string on for setProperty to convert.
    ''' </summary>
    Public Sub setPropertyStr(ByVal Name As String, ByVal Value As String)
        With CType(Me.BaseType.IdentBytes(Name), aByteIdent)
            Select Case .Type
                Case ByteIdentType.bBoolean, ByteIdentType.bBoolBig
                    Me.setProperty(Name, LCase(Value) = "true")
                Case ByteIdentType.bFloat
                    Me.setProperty(Name, CSng(DecLocal(Value)))
                Case ByteIdentType.bUInteger
                    Me.setProperty(Name, UInt32.Parse(Value))
                Case Else
                    Me.setProperty(Name, Value)
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Returns the cursor value just before a variable field, starting at 6 and replaying every
    ''' earlier field with getProperty's cursor logic. Fields with ValueNum below 1 take no bytes,
    ''' one-value fields are read once, and multi-value fields are read as "Name-&gt;Sub" entries in
    ''' ValueNames order. Layout entries whose names already hold "-&gt;" are skipped because their
    ''' parent entry reads them. Each Requirement check is a getProperty call of its own and can
    ''' start another walk.
    ''' </summary>
    Private Function getValuePos(ByRef getName As String) As Integer
        Dim First As Integer = 6
        Dim Check As Boolean
        Dim i As Integer
        Dim tstr As String

        If Me.BaseType.IdentBytes(getName).isFixed Then
            ' Fixed fields answer directly, using the same Position - 1 convention as getProperty.
            Return Me.BaseType.IdentBytes(getName).Position - 1
        Else
            For i = 1 To Me.BaseType.IdentBytes.Count
                tstr = Me.BaseType.IdentBytes(i).Name
                Check = True
                ' A field whose Requirement property is false is skipped and takes no bytes, so this
                ' record has no such field: asking for it raises ArgumentException, as an unknown
                ' name does. The Requirement field must convert to Boolean.
                If Me.BaseType.IdentBytes(i).Requirement <> "" Then Check = Me.getProperty(Me.BaseType.IdentBytes(i).Requirement)
                If getName = tstr Then
                    If Check Then Return First
                    Throw New ArgumentException("'" & getName & "' is not in this record.")
                End If
                If Check Then
                    If Me.BaseType.IdentBytes(i).ValueNum < 1 Then
                    ElseIf Me.BaseType.IdentBytes(i).ValueNum = 1 Then
                        Me.getPropertyStr(tstr, First)
                    Else
                        If InStr(Me.BaseType.IdentBytes(i).Name, "->") = 0 Then
                            Dim VarNum As Integer
                            For VarNum = 0 To Me.BaseType.IdentBytes(i).ValueNum - 1
                                ' A sub-value name is matched before its bytes are read, so the
                                ' cursor returned is the one in front of it.
                                If getName = tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum) Then Return First
                                Me.getPropertyStr(tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum), First)
                            Next
                        End If
                    End If
                End If
            Next
            ' An unknown name shows a message and returns cursor 0.
            MsgBox("Value '" & getName & "' not found!", MsgBoxStyle.Critical, "Error")
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Looks up the name at this layout index and reads it by name, taking the same path as any
    ''' other read.
    ''' </summary>
    Public Function getIdentByte(ByVal IdentByteID As Integer) As Object
        With CType(Me.BaseType.IdentBytes(IdentByteID), aByteIdent)
            Return Me.getProperty(.Name)
        End With
    End Function

#Region " XML "

    ''' <summary>
    ''' Appends this record and then, after its closing tag, each record it refers to, in order.
    ''' aObjID is a shared counter: each call takes the next number as this record's ObjID, so ids
    ''' follow document order.
    ''' </summary>
    Public Sub getXML(ByRef Text As String, ByRef aObjID As Integer)
        Dim i As Integer
        Dim Num As Integer
        Dim NextConts(0) As Integer

        ' The cursor starts at byte 6, as in getValuePos, so the XDataBank's Section is read at byte 7.
        Num = 6
        aObjID = aObjID + 1
        Me.setObjID(aObjID)
        Dim myOffset As Integer = aObjID
        AddTextLine(Text, "    <" & Me.BaseType.FullName & " id='" & Me.WormsID & "'>", False)
        Select Case Me.BaseType.Name
            Case "XDataBank"
                ' Items start at byte 8. Zero bytes are skipped, a nonzero byte with no items
                ' pending starts a count, and each following item holds a container index. The
                ' count read passes curOffset as the second argument, while item reads pass 0 and
                ' move on by getVarNumSize.
                Dim curOffset As Integer = 8
                Dim RemainItems As Integer
                Dim tInt As Integer

                AddTextLine(Text, "      <Section>" & Me.getPropertyStr("Section", Num) & "</Section>", False)
                Do While curOffset <= Me.aLength - 1
                    If Me.Bytes(curOffset) > 0 Then
                        If RemainItems = 0 Then
                            RemainItems = Me.Parent.getVarNum(StartOffset + curOffset, curOffset)
                        ElseIf RemainItems > 0 Then
                            RemainItems -= 1
                            ' myOffset predicts the ObjID the child receives in the recursion
                            ' below; a resource-details child takes one more, because its own
                            ' getXML visits its Value target next. From aObjID 1 with a plain
                            ' item, a resource-details item and another plain item, the hrefs are
                            ' obj-2, obj-3 and obj-5.
                            myOffset += 1
                            tInt = Me.Parent.getVarNum(StartOffset + curOffset, 0)
                            AddTextLine(Text, "      <" & Me.Parent.Container(tInt).BaseType.Name2 & " href='obj-" & myOffset & "'/>", False)
                            AddCont(NextConts, tInt)
                            If Me.Parent.Container(tInt).BaseType.Name = "XContainerResourceDetails" Then myOffset += 1
                            curOffset += Me.Parent.getVarNumSize(StartOffset + curOffset)
                        End If
                    Else
                        curOffset += 1
                    End If
                Loop
            Case "XContainerResourceDetails"
                Dim newlink As String
                ' -1 makes the first read locate Value through getValuePos; Name and Flags then
                ' continue from the cursor it leaves.
                Num = -1
                myOffset += 1
                ' The record Value points at is queued and takes the next id, which the href below
                ' predicts.
                AddCont(NextConts, CInt(Me.getProperty("Value", Num)))
                newlink = "obj-" & myOffset
                AddTextLine(Text, "      <Value href='" & newlink & "'/>", False)
                AddTextLine(Text, "      <Name>" & Me.getPropertyStr("Name", Num) & "</Name>", False)
                AddTextLine(Text, "      <Flags>" & Me.getPropertyStr("Flags", Num) & "</Flags>", False)
            Case Else
                Me.getXMLContainer(Text, aObjID)
        End Select
        AddTextLine(Text, "    </" & Me.BaseType.FullName & ">", False)
        ' Slot 0 of NextConts is unused, so an upper bound of 0 means nothing was queued.
        If UBound(NextConts) > 0 Then
            For i = 1 To UBound(NextConts)
                Me.Parent.Container(NextConts(i)).getXML(Text, aObjID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes each layout field of a generic record in order with one shared cursor. Fields
    ''' starting with "#" are read so the cursor advances, but are not written. Fields with ValueNum
    ''' below 1 become empty elements even when hidden, and multi-value fields become one element
    ''' with an attribute per sub-value. Fields whose Requirement is false produce nothing.
    ''' </summary>
    Private Sub getXMLContainer(ByRef Text As String, ByRef aObjID As Integer)
        Dim First As Integer = 6
        Dim Check As Boolean
        Dim Visible As Boolean
        Dim i As Integer
        Dim tstr As String
        Dim tValue As String

        For i = 1 To Me.BaseType.IdentBytes.Count
            tstr = Me.BaseType.IdentBytes(i).Name
            Check = True
            Visible = True
            If Mid(tstr, 1, 1) = "#" Then Visible = False
            If Me.BaseType.IdentBytes(i).Requirement <> "" Then Check = Me.getProperty(Me.BaseType.IdentBytes(i).Requirement)
            If Check Then
                If Me.BaseType.IdentBytes(i).ValueNum < 1 Then
                    AddTextLine(Text, "      <" & tstr & "/>", False)
                ElseIf Me.BaseType.IdentBytes(i).ValueNum = 1 Then
                    tValue = Me.getPropertyStr(tstr, First)
                    If Visible Then AddTextLine(Text, "      <" & tstr & ">" & tValue & "</" & tstr & ">", False)
                Else
                    If InStr(Me.BaseType.IdentBytes(i).Name, "->") = 0 Then
                        tValue = "      <" & tstr & " "
                        Dim VarNum As Integer
                        For VarNum = 0 To Me.BaseType.IdentBytes(i).ValueNum - 1
                            tValue &= Me.BaseType.IdentBytes(i).ValueNames(VarNum) & "='" & Me.getPropertyStr(tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum), First) & "' "
                        Next
                        tValue &= "/>"
                        If Visible Then AddTextLine(Text, tValue, False)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Grows the array by one and stores the id at the new top index, which it returns; slot 0
    ''' stays a placeholder.
    ''' </summary>
    Private Function AddCont(ByRef NextConts() As Integer, ByVal ContID As Integer) As Integer
        Dim tIndex As Integer
        tIndex = UBound(NextConts) + 1
        ReDim Preserve NextConts(tIndex)
        NextConts(tIndex) = ContID
        Return tIndex
    End Function

#End Region

#Region " TreeNodes "

    ''' <summary>
    ''' Tree counterpart of getXML: takes the next id from the shared counter. A type whose FullName
    ''' contains "ResourceDetails" in any case is drawn as a single Reference node unless Complex is
    ''' set. With DontDrawName the fields go straight into ParentNode instead of under a "FullName
    ''' (obj-N)" heading.
    ''' </summary>
    Public Sub DrawNodes(ByRef ParentNode As TreeNodeCollection, ByRef aObjID As Integer, Optional ByVal Complex As Boolean = False, Optional ByVal DontDrawName As Boolean = False)
        aObjID = aObjID + 1
        Me.setObjID(aObjID)
        If InStr(Me.BaseType.FullName, "ResourceDetails", CompareMethod.Text) > 0 And Complex = False Then
            Me.DrawReferenceNode(ParentNode, aObjID, Complex, DontDrawName)
        Else
            If DontDrawName Then
                Me.DrawAllNodes(ParentNode, aObjID, Complex, DontDrawName)
            Else
                Dim BaseNode As TreeNode = ParentNode.Add(Me.BaseType.FullName & " (" & Me.WormsID & ")")
                Me.DrawAllNodes(BaseNode.Nodes, aObjID, Complex, DontDrawName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws this record's content into meNode, then calls DrawNodes for each queued record so they
    ''' appear as siblings in the same collection. It takes no id itself, since DrawNodes already
    ''' has.
    ''' </summary>
    Public Sub DrawAllNodes(ByRef meNode As TreeNodeCollection, ByRef aObjID As Integer, Optional ByVal Complex As Boolean = False, Optional ByVal DontDrawName As Boolean = False)
        Dim First As Integer = 6
        Dim newNode As TreeNode
        Dim i As Integer
        Dim NextConts(0) As Integer
        Dim myOffset As Integer = aObjID
        Select Case Me.BaseType.Name
            Case "XDataBank"
                ' Same item scan as getXML, but children are only queued here and drawn after the
                ' loop.
                Dim curOffset As Integer = 8
                Dim RemainItems As Integer
                Dim tInt As Integer

                newNode = meNode.Add("Section = " & Me.getPropertyStr("Section", First))
                Do While curOffset <= Me.aLength - 1
                    If Me.Bytes(curOffset) > 0 Then
                        If RemainItems = 0 Then
                            RemainItems = Me.Parent.getVarNum(StartOffset + curOffset, curOffset)
                        ElseIf RemainItems > 0 Then
                            RemainItems -= 1
                            myOffset += 1
                            tInt = Me.Parent.getVarNum(StartOffset + curOffset, 0)
                            AddCont(NextConts, tInt)
                            If Me.Parent.Container(tInt).BaseType.Name = "XContainerResourceDetails" Then myOffset += 1
                            curOffset += Me.Parent.getVarNumSize(StartOffset + curOffset)
                        End If
                    Else
                        curOffset += 1
                    End If
                Loop
            Case "XContainerResourceDetails"
                Dim newlink As String
                myOffset += 1
                AddCont(NextConts, CInt(Me.getPropertyStr("Value", First)))
                newlink = "obj-" & myOffset
                newNode = meNode.Add("Value = " & newlink)
                ' Name and Flags are drawn only while the predicted id is below 500.
                If myOffset < 500 Then
                    newNode = meNode.Add("Name = " & Me.getPropertyStr("Name", First))
                    newNode = meNode.Add("Flags = " & Me.getPropertyStr("Flags", First))
                    ' Tags take the form "O:<ID>->Field", the same form GetVariableArray gives
                    ' unnamed records, and every tagged node is handed to CheckSel.
                    newNode.Tag = "O:" + CStr(ID) + "->Flags"
                    Me.Parent.CheckSel(newNode)
                End If
            Case Else
                Me.DrawAllNormalNodes(meNode, aObjID, Complex, DontDrawName)
        End Select

        If UBound(NextConts) > 0 Then
            For i = 1 To UBound(NextConts)
                Me.Parent.Container(NextConts(i)).DrawNodes(meNode, aObjID, Complex, DontDrawName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tree version of getXMLContainer: fields whose names contain "#" anywhere are hidden but
    ''' still read, so the cursor stays in step. Hidden multi-value fields read every sub-value for
    ''' the same reason. Fields with ValueNum below 1 show as "[Name]" whether hidden or not.
    ''' </summary>
    Private Sub DrawAllNormalNodes(ByRef meNode As TreeNodeCollection, ByRef aObjID As Integer, Optional ByVal Complex As Boolean = False, Optional ByVal DontDrawName As Boolean = False)
        Dim First As Integer = 6
        Dim Check As Boolean
        Dim Visible As Boolean
        Dim i As Integer
        Dim tstr As String
        Dim tValue As String
        Dim newNode As TreeNode
        For i = 1 To Me.BaseType.IdentBytes.Count
            tstr = Me.BaseType.IdentBytes(i).Name
            Check = True
            Visible = True
            If InStr(tstr, "#", CompareMethod.Text) > 0 Then Visible = False
            If Me.BaseType.IdentBytes(i).Requirement <> "" Then Check = Me.getProperty(Me.BaseType.IdentBytes(i).Requirement)
            If Check Then
                If Me.BaseType.IdentBytes(i).ValueNum < 1 Then
                    meNode.Add("[" & tstr & "]")
                ElseIf Me.BaseType.IdentBytes(i).ValueNum = 1 Then
                    tValue = Me.getPropertyStr(tstr, First)
                    If Visible Then
                        newNode = meNode.Add(tstr & " = " & tValue)
                        newNode.Tag = "O:" + CStr(Me.ID) + "->" + tstr
                        Me.Parent.CheckSel(newNode)
                    End If
                Else
                    If InStr(Me.BaseType.IdentBytes(i).Name, "->") = 0 Then
                        If Visible Then
                            Dim TN As TreeNode = meNode.Add(tstr)
                            Dim VarNum As Integer
                            For VarNum = 0 To Me.BaseType.IdentBytes(i).ValueNum - 1
                                newNode = TN.Nodes.Add(Me.BaseType.IdentBytes(i).ValueNames(VarNum) & " = " & Me.getPropertyStr(tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum), First))
                                newNode.Tag = "O:" & CStr(Me.ID) & "->" & tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum)
                                Me.Parent.CheckSel(newNode)
                            Next
                        Else
                            Dim VarNum As Integer
                            For VarNum = 0 To Me.BaseType.IdentBytes(i).ValueNum - 1
                                Me.getPropertyStr(tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum), First)
                            Next
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collapses a resource-details record into one "Reference" node. Value must come before Name
    ''' in the layout, because its text is kept in tRef. If Value's first value name is "href", the
    ''' Name field makes the node show the name and draws container tRef inside it without a
    ''' heading. Otherwise the node reads "Name = tRef" and is tagged as this record's Value.
    ''' </summary>
    Private Sub DrawReferenceNode(ByRef meNode As TreeNodeCollection, ByRef aObjID As Integer, Optional ByVal Complex As Boolean = False, Optional ByVal DontDrawName As Boolean = False)
        Dim First As Integer = 6
        Dim Check As Boolean
        Dim Visible As Boolean
        Dim i As Integer
        Dim tstr As String
        Dim tName As String
        Dim tValue As Boolean
        Dim tRef As String
        Dim tNum As Integer
        Dim newNode As TreeNode
        Dim subNode As TreeNode
        newNode = meNode.Add("Reference")
        For i = 1 To Me.BaseType.IdentBytes.Count
            tstr = Me.BaseType.IdentBytes(i).Name
            Check = True
            Visible = True
            ' tNum takes the Value field's ValueNum when that field is met and keeps it for later
            ' fields; until then it is 0, so earlier fields only set the node text to their
            ' bracketed name.
            If Me.BaseType.IdentBytes(i).Name = "Value" Then tNum = Me.BaseType.IdentBytes(i).ValueNum
            If InStr(tstr, "#", CompareMethod.Text) > 0 Then Visible = False
            If Me.BaseType.IdentBytes(i).Requirement <> "" Then Check = Me.getProperty(Me.BaseType.IdentBytes(i).Requirement)
            If Check Then
                If tNum < 1 Then
                    newNode.Text = "[" & tstr & "]"
                ElseIf tNum = 1 Then
                    Dim newValue As String = Me.getPropertyStr(tstr, First)
                    Select Case tstr
                        Case "Name" : tName = newValue
                            If tValue Then
                                newNode.Text = tName
                                Me.Parent.Container(Int(tRef)).DrawNodes(newNode.Nodes, aObjID, Complex, True)
                            Else
                                newNode.Text = tName & " = " & tRef
                                newNode.Tag = "O:" + CStr(Me.ID) + "->Value"
                                Me.Parent.CheckSel(newNode)
                            End If
                        Case "Value" : tRef = newValue : tValue = Me.BaseType.IdentBytes(i).ValueNames(0) = "href"
                    End Select
                Else
                    If InStr(Me.BaseType.IdentBytes(i).Name, "->") = 0 Then
                        Select Case tstr
                            Case "Name" : newNode.Text = Me.getPropertyStr(tstr, First)
                            Case "Value"
                                Dim VarNum As Integer
                                For VarNum = 0 To Me.BaseType.IdentBytes(i).ValueNum - 1
                                    subNode = newNode.Nodes.Add(Me.BaseType.IdentBytes(i).ValueNames(VarNum) & " = " & Me.getPropertyStr(tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum), First))
                                    subNode.Tag = "O:" & CStr(Me.ID) & "->" & tstr & "->" & Me.BaseType.IdentBytes(i).ValueNames(VarNum)
                                    Me.Parent.CheckSel(subNode)
                                Next
                            Case Else : Me.getPropertyStr(tstr, First)
                        End Select
                    End If
                End If
            End If
            ' The node is removed only for a field that is both hidden and switched off by its
            ' Requirement.
            If Not (Visible Or Check) Then newNode.Remove()
        Next
    End Sub

#End Region

#Region " Variables "

    ''' <summary>
    ''' Appends one "Record-&gt;Field" entry per layout field, skipping fields whose names contain
    ''' "unknown" in any case. A named record uses its Name and is filtered by BaseVar against that
    ''' name. An unnamed one, whose Name is still "obj-N", uses "O:&lt;ID&gt;" as in tree tags. An
    ''' empty BaseVar lets every entry through, and VarList must already be an array, since its
    ''' upper bound is read.
    ''' </summary>
    Public Sub GetVariableArray(ByRef VarList() As String, Optional ByVal BaseVar As String = "")
        Dim i, myNum As Integer
        Dim newName As String
        For i = 1 To Me.BaseType.IdentBytes.Count
            newName = Me.BaseType.IdentBytes(i).Name
            If InStr(newName, "unknown", CompareMethod.Text) = 0 Then
                myNum = UBound(VarList) + 1
                If InStr(Name, "obj-", CompareMethod.Text) = 0 Then
                    If BaseVar = "" Or LCase(BaseVar) = LCase(Name) Then
                        ReDim Preserve VarList(myNum)
                        VarList(myNum) = Name & "->" & newName
                    End If
                Else
                    If BaseVar = "" Or LCase(BaseVar) = "o:" + CStr(Me.ID) Then
                        ReDim Preserve VarList(myNum)
                        VarList(myNum) = "O:" + CStr(Me.ID) + "->" + newName
                    End If
                End If
            End If
        Next
    End Sub

#End Region

    Private Sub setObjID(ByVal NewID As Integer)
        If Me.ObjID <> NewID Then
            Me.ObjID = NewID
        End If
    End Sub

End Class
