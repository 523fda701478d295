<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli20020ProcessLog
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mmLog = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.mmLog.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mmLog
        '
        Me.mmLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mmLog.Location = New System.Drawing.Point(0, 0)
        Me.mmLog.Name = "mmLog"
        Me.mmLog.Properties.ReadOnly = True
        Me.mmLog.Size = New System.Drawing.Size(584, 361)
        Me.mmLog.TabIndex = 0
        '
        'cli20020ProcessLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.mmLog)
        Me.IconOptions.Image = My.Resources.Resources.iCclientsocket_641
        Me.MinimizeBox = False
        Me.Name = "cli20020ProcessLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Process Log"
        CType(Me.mmLog.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mmLog As DevExpress.XtraEditors.MemoEdit
End Class
