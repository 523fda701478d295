<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli20042PasswordInput
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtPassword = New DevExpress.XtraEditors.TextEdit()
        Me.btnPassword = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPassword
        '
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtPassword.Location = New System.Drawing.Point(0, 0)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(282, 22)
        Me.txtPassword.TabIndex = 0
        '
        'btnPassword
        '
        Me.btnPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPassword.Location = New System.Drawing.Point(0, 22)
        Me.btnPassword.Name = "btnPassword"
        Me.btnPassword.Size = New System.Drawing.Size(282, 29)
        Me.btnPassword.TabIndex = 1
        Me.btnPassword.Text = "OK"
        '
        'cli20042PasswordInput
        '
        Me.AcceptButton = Me.btnPassword
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(282, 51)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.IconOptions.Image = My.Resources.Resources.iCclientsocket_641
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "cli20042PasswordInput"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Password"
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnPassword As DevExpress.XtraEditors.SimpleButton
End Class
