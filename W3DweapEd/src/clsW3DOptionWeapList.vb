Option Explicit On
Imports Hazard.Worms3D

Friend Class clsW3DOptionWeapList
    Inherits clsW3DOption
    Protected WithEvents aListBox As New ComboBox
    Protected aLabel As New Label
    ''' <summary>
    ''' Maps display name to full item name, since the sorted list loses source order.
    ''' </summary>
    Protected TagList As Collection

    Public Sub New(ByRef OptionPanel As Panel, ByVal VarName As String, ByVal Desc As String, ByRef ControlNum As Integer)
        MyBase.New(OptionPanel, VarName, Desc, ControlNum)
        DefOptionItem(aLabel, ControlNum, Desc, Nothing, 1)
        DefOptionItem(aListBox, ControlNum, WPack.Variable(VarName), Me, 1)
        With aListBox
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Sorted = True
        End With
        ' Fill first: selecting raises SelectedIndexChanged, whose handler reads TagList and
        ' reports to the main window.
        Call GetWeaponList(aListBox)
        Call SelectActWeapon(aListBox)
        MyPanel.Controls.AddRange(New Control() {aLabel, aListBox})
    End Sub


    Private Sub aListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles aListBox.SelectedIndexChanged
        ' Anytime user selects a weapon from the list a variable change event gets fired.
        FrameMain.VarChange(Me.Variable, CStr(TagList(aListBox.SelectedItem)))
    End Sub

    Private Sub SelectActWeapon(ByVal theList As ComboBox)
        ' Set selection in combo box to the actual weapon filename in variable.
        Dim FilePath As String
        FilePath = WPack.Variable(Variable)

        ' If no weapon is selected then set selection to NONE
        If FilePath = "" Then
            theList.SelectedItem = "_None_"
            theList.Enabled = False
        Else
            theList.Enabled = True
            theList.SelectedItem = MidRight(FilePath, -7)
        End If
    End Sub

    Private Sub GetWeaponList(ByVal theList As ComboBox)
        ' Fill combo list with all weapons
        Dim strTpName As String
        Dim WeaponList As String()
        Dim ItemName As String
        Dim SepPos As Integer
        Dim iTemp As Integer
        Dim strTempTypeName As String
        Dim IsWeapon As Boolean
        WeaponList = WPack.GetVariableArray("")
        IsWeapon = False
        DrawingList = True
        theList.BeginUpdate()
        theList.Items.Clear()
        TagList = New Collection

        ' Add "_None_" selection to list
        theList.Items.Add("_None_")
        TagList.Add("", "_None_")
        For iTemp = 1 To UBound(WeaponList)
            ' Each entry needs the separator; otherwise SepPos is 0 and Mid throws on length -1.
            SepPos = InStr(WeaponList(iTemp), WPack.Seperator)
            strTempTypeName = Mid(WeaponList(iTemp), 1, SepPos - 1)
            ' Only the first entry of each same-name run is handled, so entries must be grouped by
            ' name.
            If ItemName <> strTempTypeName Then
                ItemName = strTempTypeName
                IsWeapon = False

                If LCase(MidLeft(WeaponList(iTemp), 7)) = "kweapon" Then
                    strTpName = "Weapon"
                    IsWeapon = True
                ElseIf LCase(MidLeft(WeaponList(iTemp), 8)) = "kutility" Then
                    strTpName = "Utility"
                End If
                If IsWeapon Then
                    ' -(6 + 1) = -7, the same argument SelectActWeapon uses, so both yield
                    ' matching display names.
                    strTpName = MidRight(ItemName, -(Len(strTpName) + 1))

                    theList.Items.Add(strTpName)
                    ' Collection keys are case-insensitive and unique, so a repeated display name
                    ' or _None_ throws here.
                    TagList.Add(ItemName, strTpName)
                End If
            End If
        Next

        theList.EndUpdate()
    End Sub


End Class
