Partial Class frmMain
  Inherits System.Windows.Forms.Form

  Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
  Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
  Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
  Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
  Friend WithEvents butCancel As System.Windows.Forms.Button
  Friend WithEvents butSave As System.Windows.Forms.Button
  Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents lstWeaps As System.Windows.Forms.ListBox
  Friend WithEvents butRestore As System.Windows.Forms.Button
  Friend WithEvents grpOptions As System.Windows.Forms.Panel
  Friend WithEvents txtWeapType As System.Windows.Forms.Label
  Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

#Region " Windows Form Designer generated code "

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer. 
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
    Me.Label1 = New System.Windows.Forms.Label
    Me.butSave = New System.Windows.Forms.Button
    Me.butCancel = New System.Windows.Forms.Button
    Me.MainMenu1 = New System.Windows.Forms.MainMenu
    Me.mnuFile = New System.Windows.Forms.MenuItem
    Me.mnuSave = New System.Windows.Forms.MenuItem
    Me.mnuExit = New System.Windows.Forms.MenuItem
    Me.mnuHelp = New System.Windows.Forms.MenuItem
    Me.mnuAbout = New System.Windows.Forms.MenuItem
    Me.lstWeaps = New System.Windows.Forms.ListBox
    Me.txtWeapType = New System.Windows.Forms.Label
    Me.grpOptions = New System.Windows.Forms.Panel
    Me.butRestore = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 8)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(144, 16)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Weapons:"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'butSave
    '
    Me.butSave.Location = New System.Drawing.Point(8, 312)
    Me.butSave.Name = "butSave"
    Me.butSave.Size = New System.Drawing.Size(72, 24)
    Me.butSave.TabIndex = 2
    Me.butSave.Text = "Save"
    '
    'butCancel
    '
    Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.butCancel.Location = New System.Drawing.Point(80, 312)
    Me.butCancel.Name = "butCancel"
    Me.butCancel.Size = New System.Drawing.Size(72, 24)
    Me.butCancel.TabIndex = 3
    Me.butCancel.Text = "Exit"
    '
    'MainMenu1
    '
    Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuHelp})
    '
    'mnuFile
    '
    Me.mnuFile.Index = 0
    Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSave, Me.mnuExit})
    Me.mnuFile.Text = "File"
    '
    'mnuSave
    '
    Me.mnuSave.Index = 0
    Me.mnuSave.Text = "Save"
    '
    'mnuExit
    '
    Me.mnuExit.Index = 1
    Me.mnuExit.Text = "Exit"
    '
    'mnuHelp
    '
    Me.mnuHelp.Index = 1
    Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAbout})
    Me.mnuHelp.Text = "Help"
    '
    'mnuAbout
    '
    Me.mnuAbout.Index = 0
    Me.mnuAbout.Text = "About"
    '
    'lstWeaps
    '
    Me.lstWeaps.Location = New System.Drawing.Point(8, 24)
    Me.lstWeaps.Name = "lstWeaps"
    Me.lstWeaps.Size = New System.Drawing.Size(144, 277)
    Me.lstWeaps.Sorted = True
    Me.lstWeaps.TabIndex = 5
    '
    'txtWeapType
    '
    Me.txtWeapType.Location = New System.Drawing.Point(160, 8)
    Me.txtWeapType.Name = "txtWeapType"
    Me.txtWeapType.Size = New System.Drawing.Size(208, 16)
    Me.txtWeapType.TabIndex = 8
    Me.txtWeapType.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'grpOptions
    '
    Me.grpOptions.AutoScroll = True
    Me.grpOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.grpOptions.Location = New System.Drawing.Point(160, 24)
    Me.grpOptions.Name = "grpOptions"
    Me.grpOptions.Size = New System.Drawing.Size(208, 280)
    Me.grpOptions.TabIndex = 9
    '
    'butRestore
    '
    Me.butRestore.Location = New System.Drawing.Point(264, 312)
    Me.butRestore.Name = "butRestore"
    Me.butRestore.Size = New System.Drawing.Size(104, 24)
    Me.butRestore.TabIndex = 12
    Me.butRestore.Text = "Restore Default"
    '
    'frmMain
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(378, 347)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.butRestore, Me.grpOptions, Me.txtWeapType, Me.lstWeaps, Me.butCancel, Me.butSave, Me.Label1})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.Menu = Me.MainMenu1
    Me.MinimizeBox = False
    Me.Name = "frmMain"
    Me.Text = "Worms 3D Weapon Editor"
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
