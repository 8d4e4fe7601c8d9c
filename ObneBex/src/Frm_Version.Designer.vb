<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_Version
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl_AppName = New System.Windows.Forms.Label()
        Me.Lbl_Version = New System.Windows.Forms.Label()
        Me.Cmd_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Lbl_AppName
        '
        Me.Lbl_AppName.AutoSize = True
        Me.Lbl_AppName.Location = New System.Drawing.Point(20, 20)
        Me.Lbl_AppName.Name = "Lbl_AppName"
        Me.Lbl_AppName.Size = New System.Drawing.Size(220, 12)
        Me.Lbl_AppName.TabIndex = 0
        Me.Lbl_AppName.Text = "ObneBex BellatraOrcaLink 連携アプリ"
        '
        'Lbl_Version
        '
        Me.Lbl_Version.AutoSize = True
        Me.Lbl_Version.Location = New System.Drawing.Point(20, 45)
        Me.Lbl_Version.Name = "Lbl_Version"
        Me.Lbl_Version.Size = New System.Drawing.Size(100, 12)
        Me.Lbl_Version.TabIndex = 1
        Me.Lbl_Version.Text = "バージョン 2.00.03"
        '
        'Cmd_Close
        '
        Me.Cmd_Close.Location = New System.Drawing.Point(185, 75)
        Me.Cmd_Close.Name = "Cmd_Close"
        Me.Cmd_Close.Size = New System.Drawing.Size(75, 23)
        Me.Cmd_Close.TabIndex = 2
        Me.Cmd_Close.Text = "閉じる"
        Me.Cmd_Close.UseVisualStyleBackColor = True
        '
        'Frm_Version
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(280, 110)
        Me.Controls.Add(Me.Cmd_Close)
        Me.Controls.Add(Me.Lbl_Version)
        Me.Controls.Add(Me.Lbl_AppName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm_Version"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BellatraOrcaLink [バージョン情報]"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lbl_AppName As System.Windows.Forms.Label
    Friend WithEvents Lbl_Version As System.Windows.Forms.Label
    Friend WithEvents Cmd_Close As System.Windows.Forms.Button
End Class
