Partial Class OSFormCreateReference
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents lblHeading As System.Windows.Forms.Label
  Friend WithEvents pnlButtons As System.Windows.Forms.Panel
  Friend WithEvents mTree As System.Windows.Forms.TreeView
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents XpToolBar1 As dramevel.bi.et.common.BExControls.BExXPToolbar
  Friend WithEvents btnNewFolder As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
  Friend WithEvents btnDeleteFolder As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
  Friend WithEvents mContextMenu As System.Windows.Forms.ContextMenu
  Friend WithEvents cmNewFolder As System.Windows.Forms.MenuItem
  Friend WithEvents cmDeleteFolder As System.Windows.Forms.MenuItem
  Friend WithEvents cmRenameFolder As System.Windows.Forms.MenuItem
  Friend WithEvents mInitTimer As System.Windows.Forms.Timer
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OSFormCreateReference))
    Me.lblHeading = New System.Windows.Forms.Label
    Me.mTree = New System.Windows.Forms.TreeView
    Me.pnlButtons = New System.Windows.Forms.Panel
    Me.btnCancel = New System.Windows.Forms.Button
    Me.btnOK = New System.Windows.Forms.Button
    Me.XpToolBar1 = New dramevel.bi.et.common.BExControls.BExXPToolbar
    Me.btnNewFolder = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Me.btnDeleteFolder = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Me.mContextMenu = New System.Windows.Forms.ContextMenu
    Me.cmNewFolder = New System.Windows.Forms.MenuItem
    Me.cmDeleteFolder = New System.Windows.Forms.MenuItem
    Me.cmRenameFolder = New System.Windows.Forms.MenuItem
    Me.mInitTimer = New System.Windows.Forms.Timer(Me.components)
    Me.pnlButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblHeading
    '
    Me.lblHeading.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblHeading.Location = New System.Drawing.Point(8, 5)
    Me.lblHeading.Name = "lblHeading"
    Me.lblHeading.Size = New System.Drawing.Size(288, 21)
    Me.lblHeading.TabIndex = 0
    Me.lblHeading.Text = "Please select a favorite folder"
    '
    'mTree
    '
    Me.mTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.mTree.FullRowSelect = True
    Me.mTree.HideSelection = False
    Me.mTree.ImageIndex = -1
    Me.mTree.Location = New System.Drawing.Point(8, 32)
    Me.mTree.Name = "mTree"
    Me.mTree.SelectedImageIndex = -1
    Me.mTree.Size = New System.Drawing.Size(364, 200)
    Me.mTree.TabIndex = 1
    '
    'pnlButtons
    '
    Me.pnlButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pnlButtons.Controls.Add(Me.btnCancel)
    Me.pnlButtons.Controls.Add(Me.btnOK)
    Me.pnlButtons.Location = New System.Drawing.Point(8, 240)
    Me.pnlButtons.Name = "pnlButtons"
    Me.pnlButtons.Size = New System.Drawing.Size(352, 24)
    Me.pnlButtons.TabIndex = 2
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btnCancel.Location = New System.Drawing.Point(256, 1)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(94, 22)
    Me.btnCancel.TabIndex = 5
    Me.btnCancel.Text = "Cancel"
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btnOK.Location = New System.Drawing.Point(152, 1)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(94, 22)
    Me.btnOK.TabIndex = 4
    Me.btnOK.Text = "OK"
    '
    'XpToolBar1
    '
    Me.XpToolBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.XpToolBar1.Bar = New Syncfusion.Windows.Forms.Tools.XPMenus.Bar(Nothing, "", CType(81, Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle), Nothing, Nothing)
    Me.XpToolBar1.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnNewFolder, Me.btnDeleteFolder})
    Me.XpToolBar1.Location = New System.Drawing.Point(320, 0)
    Me.XpToolBar1.Name = "XpToolBar1"
    Me.XpToolBar1.Size = New System.Drawing.Size(56, 23)
    Me.XpToolBar1.TabIndex = 3
    Me.XpToolBar1.TabStop = True
    Me.XpToolBar1.Text = "XpToolBar1"
    '
    'btnNewFolder
    '
    Me.btnNewFolder.CategoryIndex = -1
    Me.btnNewFolder.ID = ""
    '
    'btnDeleteFolder
    '
    Me.btnDeleteFolder.CategoryIndex = -1
    Me.btnDeleteFolder.ID = ""
    '
    'mContextMenu
    '
    Me.mContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmNewFolder, Me.cmDeleteFolder, Me.cmRenameFolder})
    '
    'cmNewFolder
    '
    Me.cmNewFolder.Index = 0
    Me.cmNewFolder.Text = "cmNewFolder"
    '
    'cmDeleteFolder
    '
    Me.cmDeleteFolder.Index = 1
    Me.cmDeleteFolder.Text = "cmDeleteFolder"
    '
    'cmRenameFolder
    '
    Me.cmRenameFolder.Index = 2
    Me.cmRenameFolder.Text = "cmRenameFolder"
    '
    'mInitTimer
    '
    Me.mInitTimer.Interval = 50
    '
    'OSFormCreateReference
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(376, 269)
    Me.Controls.Add(Me.XpToolBar1)
    Me.Controls.Add(Me.pnlButtons)
    Me.Controls.Add(Me.mTree)
    Me.Controls.Add(Me.lblHeading)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MinimumSize = New System.Drawing.Size(300, 250)
    Me.Name = "OSFormCreateReference"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Add to favorites"
    Me.pnlButtons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
