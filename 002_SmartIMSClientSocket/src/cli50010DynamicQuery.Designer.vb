<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli50010DynamicQuery
    Inherits SmartIMSClientSocket.smartScreenBase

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
        Me.mmSQL = New DevExpress.XtraEditors.MemoEdit()
        Me.btnExecute = New DevExpress.XtraEditors.SimpleButton()
        Me.grdResult = New DevExpress.XtraGrid.GridControl()
        Me.gvResult = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.mmSQL.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mmSQL
        '
        Me.mmSQL.Dock = System.Windows.Forms.DockStyle.Top
        Me.mmSQL.Location = New System.Drawing.Point(0, 0)
        Me.mmSQL.Name = "mmSQL"
        Me.mmSQL.Size = New System.Drawing.Size(784, 150)
        Me.mmSQL.TabIndex = 0
        '
        'btnExecute
        '
        Me.btnExecute.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnExecute.Location = New System.Drawing.Point(0, 150)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(784, 28)
        Me.btnExecute.TabIndex = 1
        Me.btnExecute.Text = "Execute"
        '
        'grdResult
        '
        Me.grdResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdResult.Location = New System.Drawing.Point(0, 178)
        Me.grdResult.MainView = Me.gvResult
        Me.grdResult.Name = "grdResult"
        Me.grdResult.Size = New System.Drawing.Size(784, 383)
        Me.grdResult.TabIndex = 2
        Me.grdResult.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResult})
        '
        'gvResult
        '
        Me.gvResult.GridControl = Me.grdResult
        Me.gvResult.Name = "gvResult"
        Me.gvResult.OptionsBehavior.Editable = False
        '
        'cli50010DynamicQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.grdResult)
        Me.Controls.Add(Me.btnExecute)
        Me.Controls.Add(Me.mmSQL)
        Me.Name = "cli50010DynamicQuery"
        Me.Text = "Dynamic Query"
        CType(Me.mmSQL.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mmSQL As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents btnExecute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents grdResult As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvResult As DevExpress.XtraGrid.Views.Grid.GridView
End Class
