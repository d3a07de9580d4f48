''' <summary>
''' Main form of an editor for the weapon settings in WeapTwk.xom. At startup it checks the
''' XomAccess library, loads the file into WPack and a default copy into WPackDefault, and then
''' lists the weapons. Choosing a list entry turns its display name back into a variable prefix
''' through ListTags and rebuilds the option controls for that prefix. Edits return through
''' VarChange, which ignores them while DrawingList is set during a redraw. Restore copies the
''' default values into WPack, and the data is written by Save or by answering Yes when the form
''' closes.
''' </summary>
Public Class frmMain

  <System.STAThread()> Public Shared Sub Main()
    System.Windows.Forms.Application.Run(New frmMain)
  End Sub
  ''' <summary>
  ''' Maps each displayed list name (the key) to the variable prefix it came from. RedrawList
  ''' replaces it, and Collection.Add raises an error if the same key is added twice.
  ''' </summary>
  Private ListTags As New Collection

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    DLLVersionCheck()

  End Sub

#Region "Startup Checks..."
  Private Sub DLLVersionCheck()
    Try
      ' The library is used only inside DLLVersionCheck2, so a missing or outdated file raises its
      ' exception at this call, where it can still be caught. Mono reports a missing library as a
      ' BadImageFormatException.
      DLLVersionCheck2()

    Catch ex As MissingMethodException
      DLLOldVersion()

    Catch ex As IO.FileNotFoundException
      DLLFileNotFound()

    Catch ex As BadImageFormatException
      DLLFileNotFound()

    End Try
  End Sub

  Private Sub DLLVersionCheck2()
    ' File presence is checked first to give a clear message. DLLFileNotFound ends the program, so
    ' WPack is never touched when the file is missing.
    If FileIsPresent(AppPath() & "\XomAccess.dll") = False Then DLLFileNotFound()

    ' Since Versions before 1.20 have no Version Function, we'll get an
    ' MissingMethodException from the Runtime
    Try
      ' Any reported version below 1.2, for example 1.1, stops the program.
      If WPack.Version < 1.2 Then DLLOldVersion()
    Catch ex As System.MissingMethodException
      DLLOldVersion()
    End Try
  End Sub

  Private Sub DLLFileNotFound()
    ' The End statement below stops the whole application at once, so the form's Closing handler
    ' does not run.
    MsgBox("File 'XomAccess.dll' not found! Please make sure you've copied it together with this Tool.", MsgBoxStyle.Critical, "Error")
    End
  End Sub

  Private Sub DLLOldVersion()
    MsgBox("Your 'XomAccess.dll' is an old Version. Please use the file that was included with this Tool or a newer Version.", MsgBoxStyle.Critical, "Error")
    End
  End Sub

#End Region
#Region " Runtime Functions "
  Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Publishes the form and its option group through shared fields for use outside this class.
    FrameMain = Me
    OptionList = grpOptions
    Me.Text = ProgramName

    ' The check also runs in the constructor, so it happens twice before any data is loaded.
    DLLVersionCheck()

    If WPack.Load(AppPath() & "\Data\WeapTwk.xom", True) Then
      ' The default copy is made only when it does not exist yet. It therefore keeps the values
      ' from the first run, and later saves to WeapTwk.xom do not change it.
      If FileIsPresent(AppPath() & "\Data\WeapTwk_default.xom") = False Then FileCopy(AppPath() & "\Data\WeapTwk.xom", AppPath() & "\Data\WeapTwk_default.xom")
      WPackDefault.Load(AppPath() & "\Data\WeapTwk_default.xom", True)
    Else
      MsgBox("Please make sure you have this Tool in your Worms3D main folder!", MsgBoxStyle.Critical, "SaveGame File not found!")
      Me.Close()
      Exit Sub
    End If


    ' Clean List
    RedrawList()

  End Sub

  Private Sub lstWeaps_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstWeaps.SelectedIndexChanged
    ' SelectedItem is the display name, which serves as the Collection key to find the prefix.
    ' ActWeapon holds that prefix for the rest of the program.
    ActWeapon = ListTags.Item(lstWeaps.SelectedItem)
    RedrawAttribs(ActWeapon)

    txtWeapType.Text = GetContName(WPack.GetContainerType(ActWeapon)) & " " & lstWeaps.SelectedItem
  End Sub

  Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
    Me.Close()
  End Sub

  Private Sub butSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSave.Click
    WPack.Save("")
  End Sub

  Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
    butSave_Click(sender, e)
  End Sub

#End Region
#Region " Help related Functions "

  Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
    MsgBox(ProgramName & ZUB & ZUB & "by Sam Sample (sam.sample@example.com)", MsgBoxStyle.Information, "About")
  End Sub


#End Region
#Region " Drawing Functions "
  Public Sub RedrawList()
    Dim ActType As String
    Dim IsAType As Boolean = False

    Dim List As String()
    List = WPack.GetVariableArray("")

    ' While DrawingList is True, VarChange does not write control changes back into WPack.
    DrawingList = True
    lstWeaps.BeginUpdate()
    lstWeaps.Items.Clear()

    ListTags = New Collection

    Dim i As Integer
    Dim TName As String
    Dim TType As String
    ' The loop starts at index 1, so element 0 of the array is never listed.
    For i = 1 To UBound(List)
      ' A new entry is considered only when the first part changes. Consecutive variables that
      ' share a prefix therefore give one list entry.
      If getPart(List(i), 1) <> ActType Then
        ActType = getPart(List(i), 1)
        IsAType = False
        ' The prefix test ignores case.
        If LCase(MidLeft(List(i), 7)) = "kweapon" Then
          TType = "Weapon"
          IsAType = True

        ElseIf LCase(MidLeft(List(i), 8)) = "kutility" Then
          TType = "Utility"

        End If

        If IsAType Then
          TName = TType & " " & MidRight(getPart(List(i), 1), -(Len(TType) + 1))

          lstWeaps.Items.Add(TName)
          ' The display name, not the prefix, is the key. This lets the selection handler look up
          ' the prefix from SelectedItem.
          ListTags.Add(getPart(List(i), 1), TName)
        End If
      End If
    Next

    lstWeaps.EndUpdate()
    DrawingList = False
  End Sub


  Private Sub RedrawAttribs(ByVal BaseVar As String)
    Dim Attribs As String()
    Attribs = WPack.GetVariableArray(BaseVar)

    Dim i As Integer

    Dim TabPos As Integer = 0
    ' Setting values on the new controls must not count as user edits, so DrawingList guards the
    ' rebuild.
    DrawingList = True
    grpOptions.Controls.Clear()
    For i = 1 To UBound(Attribs)
      AddOption(Attribs(i), TabPos)
    Next
    DrawingList = False
  End Sub


  ''' <summary>
  ''' Walks the name from delimiter to delimiter, where a delimiter is "." or WPack.Seperator. It
  ''' returns the part numbered PartNum, counting from 1, or "" when the name has fewer parts.
  ''' </summary>
  Private Function getPart(ByVal aName As String, ByVal PartNum As Integer) As String
    Dim bPos As Integer = 1
    Dim ePos As Integer
    Dim nPart As Integer = 0

    While bPos <> 0
      ePos = getNextPos(aName, bPos, True)
      nPart += 1
      If nPart = PartNum Then
        Return Mid2(aName, bPos, ePos)

      End If

      bPos = getNextPos(aName, bPos)
    End While

    Return ""
  End Function

  ''' <summary>
  ''' With beforeSymbol set, returns the position just before the nearest delimiter, or Len(aName)
  ''' if none is found. Otherwise returns the position just after it, or 0, which ends getPart's
  ''' loop. Example: "a.b" from position 1 gives 3.
  ''' </summary>
  Private Function getNextPos(ByVal aName As String, ByVal ActPos As Integer, Optional ByVal beforeSymbol As Boolean = False) As Integer
    Dim nPos1 As Integer
    Dim nPos2 As Integer
    If beforeSymbol = True Then
      nPos1 = InStr(ActPos, aName, ".") - 1
      nPos2 = InStr(ActPos, aName, WPack.Seperator) - 1

      ' we need no Check for "0" cause InStr returns correctly a 0 there

      ' if the Symbol isn't found we look for the end of the Name
      If nPos1 <= 0 Then nPos1 = Len(aName)
      If nPos2 <= 0 Then nPos2 = Len(aName)
    Else
      nPos1 = InStr(ActPos, aName, ".") + 1
      nPos2 = InStr(ActPos, aName, WPack.Seperator) + Len(WPack.Seperator)

      ' InStr returns 0 when nothing is found, so a result of 1 here, or Len(Seperator) below,
      ' means not found.
      If nPos1 = 1 Then nPos1 = 0
      If nPos2 = Len(WPack.Seperator) Then nPos2 = 0
    End If

    ' Chooses the nearer of the two found positions. It returns 0 only when neither delimiter was
    ' found.
    If nPos1 > 0 And (nPos1 <= nPos2 Or nPos2 = 0) Then Return nPos1
    If nPos2 > 0 And (nPos2 <= nPos1 Or nPos1 = 0) Then Return nPos2
    Return 0
  End Function

  Private Function GetContName(ByVal BaseContName As String) As String
    ' Names must match exactly as written, including the shortened ones. Any other name gives
    ' "Unknown".
    Select Case BaseContName
      Case "BaseWeaponContainer" : Return "Basic"
      Case "PayloadWeaponPropertiesContaine" : Return "Explosive"
      Case "JumpingPayloadWeaponPropertiesC" : Return "Jumping"
      Case "HomingPayloadWeaponPropertiesCo" : Return "Homing"
      Case "FlyingPayloadWeaponPropertiesCo" : Return "Flying"
      Case "GunWeaponPropertiesContainer" : Return "Gun"
      Case "MeleeWeaponPropertiesContainer" : Return "Melee"
      Case Else : Return "Unknown"
    End Select
  End Function
#End Region
  Private Sub butRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRestore.Click
    Dim TypName As String
    Dim Ctrl As Object
    ' Each option control carries its variable name in Tag.Variable. The default value goes both
    ' into WPack and onto the control.
    For Each Ctrl In grpOptions.Controls
      TypName = Ctrl.GetType.Name
      Select Case TypName
        Case "TextBox"
          WPack.Variable(Ctrl.Tag.Variable) = WPackDefault.Variable(Ctrl.Tag.Variable)
          Ctrl.Text = WPackDefault.Variable(Ctrl.Tag.Variable)

        Case "CheckBox"
          WPack.Variable(Ctrl.Tag.Variable) = WPackDefault.Variable(Ctrl.Tag.Variable)
          Ctrl.Checked = CBool(WPackDefault.Variable(Ctrl.Tag.Variable))

        Case "Label" ' Do Nothing

        Case Else
          MsgBox("Unknown Control: " & TypName)

      End Select
    Next
  End Sub

  Friend Sub VarChange(ByVal VarName As String, ByVal NewValue As String)
    ' Changes made during a redraw are dropped, so only user edits reach WPack.
    If DrawingList = False Then WPack.Variable(VarName) = NewValue
  End Sub

  Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    If WPack.isUnsaved Then
      Select Case MsgBox("Do you want to save your Changes before Exit?", MsgBoxStyle.YesNoCancel, "Unsaved Data")
        Case MsgBoxResult.Yes : WPack.Save("")
        Case MsgBoxResult.No ' do nothing
        ' Cancel keeps the form open. Yes saves first and then lets it close.
        Case MsgBoxResult.Cancel : e.Cancel = True
      End Select
    End If
  End Sub
End Class
