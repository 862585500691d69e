Partial Class OSDialogFormWhereUsed
	Inherits System.Windows.Forms.Form

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents mTree As System.Windows.Forms.TreeView
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OSDialogFormWhereUsed))
      Me.lblMessage = New System.Windows.Forms.Label
      Me.mTree = New System.Windows.Forms.TreeView
      Me.btnOK = New System.Windows.Forms.Button
      Me.SuspendLayout()
      '
      'lblMessage
      '
      Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lblMessage.Location = New System.Drawing.Point(8, 8)
      Me.lblMessage.Name = "lblMessage"
      Me.lblMessage.Size = New System.Drawing.Size(344, 32)
      Me.lblMessage.TabIndex = 0
      Me.lblMessage.Text = "(Message)"
      '
      'mTree
      '
      Me.mTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
      Me.mTree.ImageIndex = -1
      Me.mTree.Location = New System.Drawing.Point(8, 48)
      Me.mTree.Name = "mTree"
      Me.mTree.SelectedImageIndex = -1
      Me.mTree.Size = New System.Drawing.Size(344, 200)
      Me.mTree.TabIndex = 1
      '
      'btnOK
      '
      Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnOK.Location = New System.Drawing.Point(260, 256)
      Me.btnOK.Name = "btnOK"
      Me.btnOK.Size = New System.Drawing.Size(94, 22)
      Me.btnOK.TabIndex = 3
      Me.btnOK.Text = "OK"
      '
      'OSDialogFormWhereUsed
      '
      Me.AcceptButton = Me.btnOK
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(360, 285)
      Me.Controls.Add(Me.btnOK)
      Me.Controls.Add(Me.mTree)
      Me.Controls.Add(Me.lblMessage)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "OSDialogFormWhereUsed"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "OSDialogFormWhereUsed"
      Me.ResumeLayout(False)

   End Sub
End Class
