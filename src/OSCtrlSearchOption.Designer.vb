Partial Class OSCtrlSearchOption
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing AndAlso mDateEditForm IsNot Nothing Then
            mDateEditForm.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cbxAttribute As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbxAttribute = New System.Windows.Forms.ComboBox
        Me.edtText = New System.Windows.Forms.TextBox
        Me.btnValueHelp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cbxAttribute
        '
        Me.cbxAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAttribute.Location = New System.Drawing.Point(0, 0)
        Me.cbxAttribute.Name = "cbxAttribute"
        Me.cbxAttribute.Size = New System.Drawing.Size(160, 21)
        Me.cbxAttribute.TabIndex = 0
        '
        'edtText
        '
        Me.edtText.Location = New System.Drawing.Point(168, 0)
        Me.edtText.Name = "edtText"
        Me.edtText.TabIndex = 2
        Me.edtText.Text = ""
        '
        'btnValueHelp
        '
        Me.btnValueHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnValueHelp.Location = New System.Drawing.Point(276, 0)
        Me.btnValueHelp.Name = "btnValueHelp"
        Me.btnValueHelp.Size = New System.Drawing.Size(21, 21)
        Me.btnValueHelp.TabIndex = 3
        '
        'OSCtrlSearchOption
        '
        Me.Controls.Add(Me.btnValueHelp)
        Me.Controls.Add(Me.edtText)
        Me.Controls.Add(Me.cbxAttribute)
        Me.Name = "OSCtrlSearchOption"
        Me.Size = New System.Drawing.Size(296, 48)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents edtText As System.Windows.Forms.TextBox
    Friend WithEvents btnValueHelp As System.Windows.Forms.Button

End Class
