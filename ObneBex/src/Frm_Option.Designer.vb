<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_Option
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_Option))
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txt_BellatraSvrHostUrl = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Cmb_OrcaOperationType = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Dat_LinkStartDate = New System.Windows.Forms.DateTimePicker()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Cmd_Cancel = New System.Windows.Forms.Button()
        Me.Cmd_Ok = New System.Windows.Forms.Button()
        Me.Grp_Option = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Chk_OpAct_LinkGetPatient = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Txt_TimeoutSec = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Txt_WatchingOrcaApiSec = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Grp_OrcaBasic = New System.Windows.Forms.GroupBox()
        Me.Lbl_PaNoKetaDesp = New System.Windows.Forms.Label()
        Me.Txt_PaNoKeta = New System.Windows.Forms.TextBox()
        Me.Lbl_PaNoKeta = New System.Windows.Forms.Label()
        Me.Grp_SslAuthOpt = New System.Windows.Forms.GroupBox()
        Me.Txt_SslCertFilePasswd = New System.Windows.Forms.TextBox()
        Me.Lbl_SslCertFilePasswd = New System.Windows.Forms.Label()
        Me.Cmd_OpenFile_SslCertFile = New System.Windows.Forms.Button()
        Me.Txt_SslCertFile = New System.Windows.Forms.TextBox()
        Me.Lbl_SslCertFile = New System.Windows.Forms.Label()
        Me.Chk_CloudSslAuthFlag = New System.Windows.Forms.CheckBox()
        Me.Grp_SvrCnntOpt = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_AuthUserPasswd = New System.Windows.Forms.TextBox()
        Me.Lbl_AuthUserNameDesp = New System.Windows.Forms.Label()
        Me.Lbl_AuthPasswd = New System.Windows.Forms.Label()
        Me.Txt_AuthUserName = New System.Windows.Forms.TextBox()
        Me.Lbl_AuthUserName = New System.Windows.Forms.Label()
        Me.Lbl_PortNoDesp = New System.Windows.Forms.Label()
        Me.Txt_PortNo = New System.Windows.Forms.TextBox()
        Me.Lbl_PortNo = New System.Windows.Forms.Label()
        Me.Txt_OrcaSvrAddress = New System.Windows.Forms.TextBox()
        Me.Lbl_OrcaSvrName = New System.Windows.Forms.Label()
        Me.Grp_ApiEventOption = New System.Windows.Forms.GroupBox()
        Me.Chk_ApiEventOpExNotCmdContinue = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Txt_ApiEventWatchingSec = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Cmb_BellatraLinkMode = New System.Windows.Forms.ComboBox()
        Me.GroupBox3.SuspendLayout()
        Me.Grp_Option.SuspendLayout()
        Me.Grp_OrcaBasic.SuspendLayout()
        Me.Grp_SslAuthOpt.SuspendLayout()
        Me.Grp_SvrCnntOpt.SuspendLayout()
        Me.Grp_ApiEventOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Cmb_BellatraLinkMode)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Txt_BellatraSvrHostUrl)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Cmb_OrcaOperationType)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Dat_LinkStartDate)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 10)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GroupBox3.Size = New System.Drawing.Size(645, 156)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "全般設定 "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(376, 27)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(163, 12)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "(例： https://BELLATRA-xxx/BELLATRA/)"
        '
        'Txt_BellatraSvrHostUrl
        '
        Me.Txt_BellatraSvrHostUrl.Location = New System.Drawing.Point(130, 25)
        Me.Txt_BellatraSvrHostUrl.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_BellatraSvrHostUrl.Name = "Txt_BellatraSvrHostUrl"
        Me.Txt_BellatraSvrHostUrl.Size = New System.Drawing.Size(236, 19)
        Me.Txt_BellatraSvrHostUrl.TabIndex = 18
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 27)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(93, 12)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "AHISサーバーURL"
        '
        'Cmb_OrcaOperationType
        '
        Me.Cmb_OrcaOperationType.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Cmb_OrcaOperationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_OrcaOperationType.FormattingEnabled = True
        Me.Cmb_OrcaOperationType.Location = New System.Drawing.Point(130, 56)
        Me.Cmb_OrcaOperationType.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Cmb_OrcaOperationType.Name = "Cmb_OrcaOperationType"
        Me.Cmb_OrcaOperationType.Size = New System.Drawing.Size(236, 20)
        Me.Cmb_OrcaOperationType.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 58)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(95, 12)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "ORCAの運用方式"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(274, 93)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(314, 12)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "(基準日として設定した日付以降に更新されたデータと連携します)"
        '
        'Dat_LinkStartDate
        '
        Me.Dat_LinkStartDate.Location = New System.Drawing.Point(130, 88)
        Me.Dat_LinkStartDate.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Dat_LinkStartDate.Name = "Dat_LinkStartDate"
        Me.Dat_LinkStartDate.Size = New System.Drawing.Size(123, 19)
        Me.Dat_LinkStartDate.TabIndex = 13
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 93)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 12)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "連携の開始日"
        '
        'Cmd_Cancel
        '
        Me.Cmd_Cancel.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.Cmd_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cmd_Cancel.ForeColor = System.Drawing.Color.White
        Me.Cmd_Cancel.Location = New System.Drawing.Point(530, 664)
        Me.Cmd_Cancel.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Cmd_Cancel.Name = "Cmd_Cancel"
        Me.Cmd_Cancel.Size = New System.Drawing.Size(125, 27)
        Me.Cmd_Cancel.TabIndex = 4
        Me.Cmd_Cancel.Text = "キャンセル"
        Me.Cmd_Cancel.UseVisualStyleBackColor = False
        '
        'Cmd_Ok
        '
        Me.Cmd_Ok.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Cmd_Ok.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cmd_Ok.ForeColor = System.Drawing.Color.White
        Me.Cmd_Ok.Location = New System.Drawing.Point(400, 664)
        Me.Cmd_Ok.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Cmd_Ok.Name = "Cmd_Ok"
        Me.Cmd_Ok.Size = New System.Drawing.Size(125, 27)
        Me.Cmd_Ok.TabIndex = 5
        Me.Cmd_Ok.Text = "OK"
        Me.Cmd_Ok.UseVisualStyleBackColor = False
        '
        'Grp_Option
        '
        Me.Grp_Option.Controls.Add(Me.Label4)
        Me.Grp_Option.Controls.Add(Me.Chk_OpAct_LinkGetPatient)
        Me.Grp_Option.Controls.Add(Me.Label3)
        Me.Grp_Option.Controls.Add(Me.Label10)
        Me.Grp_Option.Controls.Add(Me.Txt_TimeoutSec)
        Me.Grp_Option.Controls.Add(Me.Label9)
        Me.Grp_Option.Controls.Add(Me.Label13)
        Me.Grp_Option.Controls.Add(Me.Txt_WatchingOrcaApiSec)
        Me.Grp_Option.Controls.Add(Me.Label1)
        Me.Grp_Option.Location = New System.Drawing.Point(9, 446)
        Me.Grp_Option.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_Option.Name = "Grp_Option"
        Me.Grp_Option.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_Option.Size = New System.Drawing.Size(645, 119)
        Me.Grp_Option.TabIndex = 16
        Me.Grp_Option.TabStop = False
        Me.Grp_Option.Text = "動作設定 "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(175, 28)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(280, 12)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "(ORCAで登録・更新された患者情報を自動で取得します)"
        '
        'Chk_OpAct_LinkGetPatient
        '
        Me.Chk_OpAct_LinkGetPatient.AutoSize = True
        Me.Chk_OpAct_LinkGetPatient.Location = New System.Drawing.Point(130, 25)
        Me.Chk_OpAct_LinkGetPatient.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Chk_OpAct_LinkGetPatient.Name = "Chk_OpAct_LinkGetPatient"
        Me.Chk_OpAct_LinkGetPatient.Size = New System.Drawing.Size(43, 16)
        Me.Chk_OpAct_LinkGetPatient.TabIndex = 24
        Me.Chk_OpAct_LinkGetPatient.Text = "する"
        Me.Chk_OpAct_LinkGetPatient.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(14, 25)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 12)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "患者情報の自動連携"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(166, 58)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(369, 12)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "秒  (規定値 30秒) (サーバーが応答するまでのタイムアウト秒数を設定します)"
        '
        'Txt_TimeoutSec
        '
        Me.Txt_TimeoutSec.Location = New System.Drawing.Point(130, 55)
        Me.Txt_TimeoutSec.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_TimeoutSec.Name = "Txt_TimeoutSec"
        Me.Txt_TimeoutSec.Size = New System.Drawing.Size(28, 19)
        Me.Txt_TimeoutSec.TabIndex = 21
        Me.Txt_TimeoutSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 58)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(82, 12)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "タイムアウト秒数"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(166, 87)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(377, 12)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "秒  (規定値 10秒) (患者情報などORCAのデータ更新状況をチェックする間隔)"
        '
        'Txt_WatchingOrcaApiSec
        '
        Me.Txt_WatchingOrcaApiSec.Location = New System.Drawing.Point(130, 82)
        Me.Txt_WatchingOrcaApiSec.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_WatchingOrcaApiSec.Name = "Txt_WatchingOrcaApiSec"
        Me.Txt_WatchingOrcaApiSec.Size = New System.Drawing.Size(28, 19)
        Me.Txt_WatchingOrcaApiSec.TabIndex = 18
        Me.Txt_WatchingOrcaApiSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 84)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 12)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "データの監視間隔(秒)"
        '
        'Grp_OrcaBasic
        '
        Me.Grp_OrcaBasic.Controls.Add(Me.Lbl_PaNoKetaDesp)
        Me.Grp_OrcaBasic.Controls.Add(Me.Txt_PaNoKeta)
        Me.Grp_OrcaBasic.Controls.Add(Me.Lbl_PaNoKeta)
        Me.Grp_OrcaBasic.Location = New System.Drawing.Point(9, 391)
        Me.Grp_OrcaBasic.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_OrcaBasic.Name = "Grp_OrcaBasic"
        Me.Grp_OrcaBasic.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_OrcaBasic.Size = New System.Drawing.Size(645, 50)
        Me.Grp_OrcaBasic.TabIndex = 15
        Me.Grp_OrcaBasic.TabStop = False
        Me.Grp_OrcaBasic.Text = "ORCA基本設定"
        '
        'Lbl_PaNoKetaDesp
        '
        Me.Lbl_PaNoKetaDesp.AutoSize = True
        Me.Lbl_PaNoKetaDesp.Location = New System.Drawing.Point(163, 25)
        Me.Lbl_PaNoKetaDesp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_PaNoKetaDesp.Name = "Lbl_PaNoKetaDesp"
        Me.Lbl_PaNoKetaDesp.Size = New System.Drawing.Size(69, 12)
        Me.Lbl_PaNoKetaDesp.TabIndex = 18
        Me.Lbl_PaNoKetaDesp.Text = "桁 (例： 5桁)"
        '
        'Txt_PaNoKeta
        '
        Me.Txt_PaNoKeta.Location = New System.Drawing.Point(130, 19)
        Me.Txt_PaNoKeta.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_PaNoKeta.Name = "Txt_PaNoKeta"
        Me.Txt_PaNoKeta.Size = New System.Drawing.Size(28, 19)
        Me.Txt_PaNoKeta.TabIndex = 17
        '
        'Lbl_PaNoKeta
        '
        Me.Lbl_PaNoKeta.AutoSize = True
        Me.Lbl_PaNoKeta.Location = New System.Drawing.Point(14, 22)
        Me.Lbl_PaNoKeta.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_PaNoKeta.Name = "Lbl_PaNoKeta"
        Me.Lbl_PaNoKeta.Size = New System.Drawing.Size(87, 12)
        Me.Lbl_PaNoKeta.TabIndex = 16
        Me.Lbl_PaNoKeta.Text = "患者番号の桁数"
        '
        'Grp_SslAuthOpt
        '
        Me.Grp_SslAuthOpt.Controls.Add(Me.Txt_SslCertFilePasswd)
        Me.Grp_SslAuthOpt.Controls.Add(Me.Lbl_SslCertFilePasswd)
        Me.Grp_SslAuthOpt.Controls.Add(Me.Cmd_OpenFile_SslCertFile)
        Me.Grp_SslAuthOpt.Controls.Add(Me.Txt_SslCertFile)
        Me.Grp_SslAuthOpt.Controls.Add(Me.Lbl_SslCertFile)
        Me.Grp_SslAuthOpt.Controls.Add(Me.Chk_CloudSslAuthFlag)
        Me.Grp_SslAuthOpt.Location = New System.Drawing.Point(9, 310)
        Me.Grp_SslAuthOpt.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_SslAuthOpt.Name = "Grp_SslAuthOpt"
        Me.Grp_SslAuthOpt.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_SslAuthOpt.Size = New System.Drawing.Size(645, 77)
        Me.Grp_SslAuthOpt.TabIndex = 14
        Me.Grp_SslAuthOpt.TabStop = False
        Me.Grp_SslAuthOpt.Text = "(ORCAクラウド接続の)SSLクライアント認証         "
        '
        'Txt_SslCertFilePasswd
        '
        Me.Txt_SslCertFilePasswd.Location = New System.Drawing.Point(130, 48)
        Me.Txt_SslCertFilePasswd.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_SslCertFilePasswd.Name = "Txt_SslCertFilePasswd"
        Me.Txt_SslCertFilePasswd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Txt_SslCertFilePasswd.Size = New System.Drawing.Size(236, 19)
        Me.Txt_SslCertFilePasswd.TabIndex = 16
        '
        'Lbl_SslCertFilePasswd
        '
        Me.Lbl_SslCertFilePasswd.AutoSize = True
        Me.Lbl_SslCertFilePasswd.Location = New System.Drawing.Point(14, 50)
        Me.Lbl_SslCertFilePasswd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_SslCertFilePasswd.Name = "Lbl_SslCertFilePasswd"
        Me.Lbl_SslCertFilePasswd.Size = New System.Drawing.Size(88, 12)
        Me.Lbl_SslCertFilePasswd.TabIndex = 15
        Me.Lbl_SslCertFilePasswd.Text = "秘密鍵パスワード"
        '
        'Cmd_OpenFile_SslCertFile
        '
        Me.Cmd_OpenFile_SslCertFile.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.Cmd_OpenFile_SslCertFile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cmd_OpenFile_SslCertFile.ForeColor = System.Drawing.Color.White
        Me.Cmd_OpenFile_SslCertFile.Location = New System.Drawing.Point(434, 23)
        Me.Cmd_OpenFile_SslCertFile.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Cmd_OpenFile_SslCertFile.Name = "Cmd_OpenFile_SslCertFile"
        Me.Cmd_OpenFile_SslCertFile.Size = New System.Drawing.Size(35, 18)
        Me.Cmd_OpenFile_SslCertFile.TabIndex = 14
        Me.Cmd_OpenFile_SslCertFile.Text = "..."
        Me.Cmd_OpenFile_SslCertFile.UseVisualStyleBackColor = False
        '
        'Txt_SslCertFile
        '
        Me.Txt_SslCertFile.Location = New System.Drawing.Point(130, 23)
        Me.Txt_SslCertFile.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_SslCertFile.Name = "Txt_SslCertFile"
        Me.Txt_SslCertFile.Size = New System.Drawing.Size(300, 19)
        Me.Txt_SslCertFile.TabIndex = 13
        '
        'Lbl_SslCertFile
        '
        Me.Lbl_SslCertFile.AutoSize = True
        Me.Lbl_SslCertFile.Location = New System.Drawing.Point(14, 26)
        Me.Lbl_SslCertFile.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_SslCertFile.Name = "Lbl_SslCertFile"
        Me.Lbl_SslCertFile.Size = New System.Drawing.Size(87, 12)
        Me.Lbl_SslCertFile.TabIndex = 12
        Me.Lbl_SslCertFile.Text = "証明書ファイル名"
        '
        'Chk_CloudSslAuthFlag
        '
        Me.Chk_CloudSslAuthFlag.AutoSize = True
        Me.Chk_CloudSslAuthFlag.Location = New System.Drawing.Point(230, 0)
        Me.Chk_CloudSslAuthFlag.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Chk_CloudSslAuthFlag.Name = "Chk_CloudSslAuthFlag"
        Me.Chk_CloudSslAuthFlag.Size = New System.Drawing.Size(43, 16)
        Me.Chk_CloudSslAuthFlag.TabIndex = 0
        Me.Chk_CloudSslAuthFlag.Text = "する"
        Me.Chk_CloudSslAuthFlag.UseVisualStyleBackColor = True
        '
        'Grp_SvrCnntOpt
        '
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Label5)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Label2)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Txt_AuthUserPasswd)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_AuthUserNameDesp)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_AuthPasswd)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Txt_AuthUserName)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_AuthUserName)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_PortNoDesp)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Txt_PortNo)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_PortNo)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Txt_OrcaSvrAddress)
        Me.Grp_SvrCnntOpt.Controls.Add(Me.Lbl_OrcaSvrName)
        Me.Grp_SvrCnntOpt.Location = New System.Drawing.Point(9, 170)
        Me.Grp_SvrCnntOpt.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_SvrCnntOpt.Name = "Grp_SvrCnntOpt"
        Me.Grp_SvrCnntOpt.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_SvrCnntOpt.Size = New System.Drawing.Size(645, 135)
        Me.Grp_SvrCnntOpt.TabIndex = 13
        Me.Grp_SvrCnntOpt.TabStop = False
        Me.Grp_SvrCnntOpt.Text = "ORCAサーバー接続設定"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(370, 24)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(95, 12)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "(例： 192.168.1.xx)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(364, 98)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(183, 12)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "(※クラウドの場合APIキーを設定する)"
        '
        'Txt_AuthUserPasswd
        '
        Me.Txt_AuthUserPasswd.Location = New System.Drawing.Point(130, 96)
        Me.Txt_AuthUserPasswd.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_AuthUserPasswd.Name = "Txt_AuthUserPasswd"
        Me.Txt_AuthUserPasswd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Txt_AuthUserPasswd.Size = New System.Drawing.Size(230, 19)
        Me.Txt_AuthUserPasswd.TabIndex = 13
        '
        'Lbl_AuthUserNameDesp
        '
        Me.Lbl_AuthUserNameDesp.AutoSize = True
        Me.Lbl_AuthUserNameDesp.Location = New System.Drawing.Point(262, 73)
        Me.Lbl_AuthUserNameDesp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_AuthUserNameDesp.Name = "Lbl_AuthUserNameDesp"
        Me.Lbl_AuthUserNameDesp.Size = New System.Drawing.Size(80, 12)
        Me.Lbl_AuthUserNameDesp.TabIndex = 12
        Me.Lbl_AuthUserNameDesp.Text = "(例： ormaster)"
        '
        'Lbl_AuthPasswd
        '
        Me.Lbl_AuthPasswd.AutoSize = True
        Me.Lbl_AuthPasswd.Location = New System.Drawing.Point(14, 98)
        Me.Lbl_AuthPasswd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_AuthPasswd.Name = "Lbl_AuthPasswd"
        Me.Lbl_AuthPasswd.Size = New System.Drawing.Size(76, 12)
        Me.Lbl_AuthPasswd.TabIndex = 11
        Me.Lbl_AuthPasswd.Text = "認証パスワード"
        '
        'Txt_AuthUserName
        '
        Me.Txt_AuthUserName.Location = New System.Drawing.Point(130, 70)
        Me.Txt_AuthUserName.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_AuthUserName.Name = "Txt_AuthUserName"
        Me.Txt_AuthUserName.Size = New System.Drawing.Size(115, 19)
        Me.Txt_AuthUserName.TabIndex = 10
        '
        'Lbl_AuthUserName
        '
        Me.Lbl_AuthUserName.AutoSize = True
        Me.Lbl_AuthUserName.Location = New System.Drawing.Point(14, 73)
        Me.Lbl_AuthUserName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_AuthUserName.Name = "Lbl_AuthUserName"
        Me.Lbl_AuthUserName.Size = New System.Drawing.Size(81, 12)
        Me.Lbl_AuthUserName.TabIndex = 9
        Me.Lbl_AuthUserName.Text = "認証ユーザー名"
        '
        'Lbl_PortNoDesp
        '
        Me.Lbl_PortNoDesp.AutoSize = True
        Me.Lbl_PortNoDesp.Location = New System.Drawing.Point(209, 46)
        Me.Lbl_PortNoDesp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_PortNoDesp.Name = "Lbl_PortNoDesp"
        Me.Lbl_PortNoDesp.Size = New System.Drawing.Size(119, 12)
        Me.Lbl_PortNoDesp.TabIndex = 8
        Me.Lbl_PortNoDesp.Text = "(例： 8000 または 8080)"
        '
        'Txt_PortNo
        '
        Me.Txt_PortNo.Location = New System.Drawing.Point(130, 43)
        Me.Txt_PortNo.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_PortNo.Name = "Txt_PortNo"
        Me.Txt_PortNo.Size = New System.Drawing.Size(66, 19)
        Me.Txt_PortNo.TabIndex = 7
        '
        'Lbl_PortNo
        '
        Me.Lbl_PortNo.AutoSize = True
        Me.Lbl_PortNo.Location = New System.Drawing.Point(14, 46)
        Me.Lbl_PortNo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_PortNo.Name = "Lbl_PortNo"
        Me.Lbl_PortNo.Size = New System.Drawing.Size(57, 12)
        Me.Lbl_PortNo.TabIndex = 6
        Me.Lbl_PortNo.Text = "ポート番号"
        '
        'Txt_OrcaSvrAddress
        '
        Me.Txt_OrcaSvrAddress.Location = New System.Drawing.Point(130, 18)
        Me.Txt_OrcaSvrAddress.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_OrcaSvrAddress.Name = "Txt_OrcaSvrAddress"
        Me.Txt_OrcaSvrAddress.Size = New System.Drawing.Size(236, 19)
        Me.Txt_OrcaSvrAddress.TabIndex = 5
        '
        'Lbl_OrcaSvrName
        '
        Me.Lbl_OrcaSvrName.AutoSize = True
        Me.Lbl_OrcaSvrName.Location = New System.Drawing.Point(14, 21)
        Me.Lbl_OrcaSvrName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lbl_OrcaSvrName.Name = "Lbl_OrcaSvrName"
        Me.Lbl_OrcaSvrName.Size = New System.Drawing.Size(81, 12)
        Me.Lbl_OrcaSvrName.TabIndex = 4
        Me.Lbl_OrcaSvrName.Text = "接続先サーバー"
        '
        'Grp_ApiEventOption
        '
        Me.Grp_ApiEventOption.Controls.Add(Me.Chk_ApiEventOpExNotCmdContinue)
        Me.Grp_ApiEventOption.Controls.Add(Me.Label16)
        Me.Grp_ApiEventOption.Controls.Add(Me.Label14)
        Me.Grp_ApiEventOption.Controls.Add(Me.Txt_ApiEventWatchingSec)
        Me.Grp_ApiEventOption.Controls.Add(Me.Label15)
        Me.Grp_ApiEventOption.Location = New System.Drawing.Point(10, 570)
        Me.Grp_ApiEventOption.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_ApiEventOption.Name = "Grp_ApiEventOption"
        Me.Grp_ApiEventOption.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Grp_ApiEventOption.Size = New System.Drawing.Size(645, 81)
        Me.Grp_ApiEventOption.TabIndex = 17
        Me.Grp_ApiEventOption.TabStop = False
        Me.Grp_ApiEventOption.Text = "APIイベント受信時の動作設定"
        '
        'Chk_ApiEventOpExNotCmdContinue
        '
        Me.Chk_ApiEventOpExNotCmdContinue.AutoSize = True
        Me.Chk_ApiEventOpExNotCmdContinue.Location = New System.Drawing.Point(130, 50)
        Me.Chk_ApiEventOpExNotCmdContinue.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Chk_ApiEventOpExNotCmdContinue.Name = "Chk_ApiEventOpExNotCmdContinue"
        Me.Chk_ApiEventOpExNotCmdContinue.Size = New System.Drawing.Size(381, 16)
        Me.Chk_ApiEventOpExNotCmdContinue.TabIndex = 25
        Me.Chk_ApiEventOpExNotCmdContinue.Text = "受信したイベント(API)を連続で処理しない　(サーバー応答が悪い場合のみ)"
        Me.Chk_ApiEventOpExNotCmdContinue.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 53)
        Me.Label16.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(65, 12)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "（例外動作）"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(165, 25)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(301, 12)
        Me.Label14.TabIndex = 18
        Me.Label14.Text = "秒　(規定値 1秒) (AHISから受信したイベントを処理する間隔)"
        '
        'Txt_ApiEventWatchingSec
        '
        Me.Txt_ApiEventWatchingSec.Location = New System.Drawing.Point(130, 19)
        Me.Txt_ApiEventWatchingSec.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Txt_ApiEventWatchingSec.Name = "Txt_ApiEventWatchingSec"
        Me.Txt_ApiEventWatchingSec.Size = New System.Drawing.Size(28, 19)
        Me.Txt_ApiEventWatchingSec.TabIndex = 17
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(14, 22)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(89, 12)
        Me.Label15.TabIndex = 16
        Me.Label15.Text = "イベント監視間隔"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(16, 124)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(97, 12)
        Me.Label17.TabIndex = 20
        Me.Label17.Text = "AHISとの連携方法"
        '
        'Cmb_BellatraLinkMode
        '
        Me.Cmb_BellatraLinkMode.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Cmb_BellatraLinkMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_BellatraLinkMode.FormattingEnabled = True
        Me.Cmb_BellatraLinkMode.Location = New System.Drawing.Point(130, 121)
        Me.Cmb_BellatraLinkMode.Margin = New System.Windows.Forms.Padding(2)
        Me.Cmb_BellatraLinkMode.Name = "Cmb_BellatraLinkMode"
        Me.Cmb_BellatraLinkMode.Size = New System.Drawing.Size(236, 20)
        Me.Cmb_BellatraLinkMode.TabIndex = 21
        '
        'Frm_Option
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(664, 699)
        Me.Controls.Add(Me.Grp_ApiEventOption)
        Me.Controls.Add(Me.Grp_Option)
        Me.Controls.Add(Me.Grp_OrcaBasic)
        Me.Controls.Add(Me.Grp_SslAuthOpt)
        Me.Controls.Add(Me.Grp_SvrCnntOpt)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Cmd_Cancel)
        Me.Controls.Add(Me.Cmd_Ok)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm_Option"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BellatraOrcaLink [オプション設定]"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Grp_Option.ResumeLayout(False)
        Me.Grp_Option.PerformLayout()
        Me.Grp_OrcaBasic.ResumeLayout(False)
        Me.Grp_OrcaBasic.PerformLayout()
        Me.Grp_SslAuthOpt.ResumeLayout(False)
        Me.Grp_SslAuthOpt.PerformLayout()
        Me.Grp_SvrCnntOpt.ResumeLayout(False)
        Me.Grp_SvrCnntOpt.PerformLayout()
        Me.Grp_ApiEventOption.ResumeLayout(False)
        Me.Grp_ApiEventOption.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Dat_LinkStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Cmd_Cancel As System.Windows.Forms.Button
    Friend WithEvents Cmd_Ok As System.Windows.Forms.Button
    Friend WithEvents Grp_Option As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Txt_TimeoutSec As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Txt_WatchingOrcaApiSec As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Grp_OrcaBasic As System.Windows.Forms.GroupBox
    Friend WithEvents Lbl_PaNoKetaDesp As System.Windows.Forms.Label
    Friend WithEvents Txt_PaNoKeta As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_PaNoKeta As System.Windows.Forms.Label
    Friend WithEvents Grp_SslAuthOpt As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_SslCertFilePasswd As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_SslCertFilePasswd As System.Windows.Forms.Label
    Friend WithEvents Cmd_OpenFile_SslCertFile As System.Windows.Forms.Button
    Friend WithEvents Txt_SslCertFile As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_SslCertFile As System.Windows.Forms.Label
    Friend WithEvents Chk_CloudSslAuthFlag As System.Windows.Forms.CheckBox
    Friend WithEvents Grp_SvrCnntOpt As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Txt_AuthUserPasswd As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_AuthUserNameDesp As System.Windows.Forms.Label
    Friend WithEvents Lbl_AuthPasswd As System.Windows.Forms.Label
    Friend WithEvents Txt_AuthUserName As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_AuthUserName As System.Windows.Forms.Label
    Friend WithEvents Lbl_PortNoDesp As System.Windows.Forms.Label
    Friend WithEvents Txt_PortNo As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_PortNo As System.Windows.Forms.Label
    Friend WithEvents Txt_OrcaSvrAddress As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_OrcaSvrName As System.Windows.Forms.Label
    Friend WithEvents Cmb_OrcaOperationType As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Chk_OpAct_LinkGetPatient As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Txt_BellatraSvrHostUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Grp_ApiEventOption As System.Windows.Forms.GroupBox
    Friend WithEvents Chk_ApiEventOpExNotCmdContinue As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Txt_ApiEventWatchingSec As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Cmb_BellatraLinkMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
End Class
