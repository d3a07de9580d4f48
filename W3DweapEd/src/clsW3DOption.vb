''' <summary>
''' Builds rows of controls on a panel for editing named values. Each option takes its start value
''' from WPack.Variable and sends edits to FrameMain.VarChange. A ControlNum counter, passed by
''' reference, is the row index: the base constructor advances it one row, and each DefOptionItem
''' call places a control at that row and advances it by the control's height in rows.
''' </summary>
Class clsW3DOption
    Protected MyPanel As System.Windows.Forms.Panel
    Public Variable As String
    Public Description As String

    Public Sub New(ByRef OptionPanel As System.Windows.Forms.Panel, ByVal VarName As String, ByVal Desc As String, ByRef ControlNum As Integer)
        MyPanel = OptionPanel
        Variable = VarName
        Description = Desc
        ControlNum += 1
    End Sub

    Protected Sub DefOptionItem(ByRef theControl As System.Windows.Forms.Control, ByRef ControlNum As Integer, Optional ByVal NewText As String = "", Optional ByRef NewTag As System.Object = Nothing, Optional ByVal HeightMulti As Integer = 1)
        theControl.Left = 8
        ' Rows are ControlHeight tall. For example, a text option entered with ControlNum 0 puts
        ' its label at row 1 and its text box at row 2, and leaves ControlNum at 3.
        theControl.Top = ControlNum * ControlHeight
        theControl.Width = MyPanel.Width - 32
        theControl.Height = ControlHeight * HeightMulti
        theControl.Text = NewText
        theControl.Tag = NewTag
        ControlNum += HeightMulti
    End Sub
End Class

Class clsW3DOptionText
    Inherits clsW3DOption

    Protected WithEvents aTextBox As New TextBox
    Protected aLabel As New Label

    Public Sub New(ByRef OptionPanel As System.Windows.Forms.Panel, ByVal VarName As String, ByVal Desc As String, ByRef ControlNum As Integer)
        MyBase.New(OptionPanel, VarName, Desc, ControlNum)

        DefOptionItem(aLabel, ControlNum, Desc)
        DefOptionItem(aTextBox, ControlNum, WPack.Variable(VarName), Me)
        MyPanel.Controls.AddRange(New Control() {aLabel, aTextBox})
    End Sub

    Protected Overridable Sub aTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles aTextBox.Leave
        FrameMain.VarChange(Variable, aTextBox.Text)
    End Sub
End Class

Class clsW3DOptionNumber
    Inherits clsW3DOptionText

    Public Sub New(ByRef OptionPanel As System.Windows.Forms.Panel, ByVal VarName As String, ByVal Desc As String, ByRef ControlNum As Integer)
        MyBase.New(OptionPanel, VarName, Desc, ControlNum)

        aTextBox.Width = 64
    End Sub

    ''' <summary>
    ''' As an override, this is the version the base Handles clause calls. The converted text is
    ''' what gets checked, but the raw text is what gets stored. On bad input, focus goes back to
    ''' the box.
    ''' </summary>
    Protected Overrides Sub aTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim MyValue As String = DecLocal(aTextBox.Text)

        If IsNumeric(MyValue) Then
            FrameMain.VarChange(Variable, aTextBox.Text)
        Else
            MsgBox("You have to enter a numeric Value!", MsgBoxStyle.Critical, "Error")
            aTextBox.Focus()
        End If
    End Sub
End Class

Class clsW3DOptionCheck
    Inherits clsW3DOption

    Protected WithEvents aCheckBox As New CheckBox

    Public Sub New(ByRef OptionPanel As System.Windows.Forms.Panel, ByVal VarName As String, ByVal Desc As String, ByRef ControlNum As Integer)
        MyBase.New(OptionPanel, VarName, Desc, ControlNum)

        DefOptionItem(aCheckBox, ControlNum, Desc, Me)
        ' Setting Checked raises CheckedChanged when the stored value is true, so VarChange
        ' already runs once during construction.
        aCheckBox.Checked = CBool(WPack.Variable(VarName))
        MyPanel.Controls.AddRange(New Control() {aCheckBox})
    End Sub

    Protected Sub aCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCheckBox.CheckedChanged
        FrameMain.VarChange(Variable, aCheckBox.Checked)
    End Sub
End Class
