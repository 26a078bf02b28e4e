<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.brw = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'brw
        '
        Me.brw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.brw.Location = New System.Drawing.Point(0, 0)
        Me.brw.MinimumSize = New System.Drawing.Size(20, 20)
        Me.brw.Name = "brw"
        Me.brw.Size = New System.Drawing.Size(666, 657)
        Me.brw.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(666, 657)
        Me.Controls.Add(Me.brw)
        Me.Name = "Form1"
        Me.Text = "Blue Sky Viewer"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents brw As System.Windows.Forms.WebBrowser

End Class
