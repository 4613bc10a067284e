Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.objStatus = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lstDbList = New System.Windows.Forms.ListBox()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.panPostgreSQL = New System.Windows.Forms.Panel()
        Me.txtNpgSQLPort = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtNpgSQLDbName = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLPassword = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLUserName = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLHostName = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmdPostgreSQLClear = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLOpenDBlist = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLConnect = New System.Windows.Forms.Button()
        Me.cmdMin = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.panTableInfo = New System.Windows.Forms.Panel()
        Me.panSetting = New System.Windows.Forms.Panel()
        Me.lblBase = New System.Windows.Forms.Label()
        Me.cmd05 = New System.Windows.Forms.Button()
        Me.cmd04 = New System.Windows.Forms.Button()
        Me.cmd03 = New System.Windows.Forms.Button()
        Me.cmd02 = New System.Windows.Forms.Button()
        Me.cmd01 = New System.Windows.Forms.Button()
        Me.lbl05 = New System.Windows.Forms.Label()
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCheckUserDB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCloseSetting = New System.Windows.Forms.Button()
        Me.cmdSetting = New System.Windows.Forms.Button()
        Me.chkMatchMonth = New System.Windows.Forms.CheckBox()
        Me.cmdUnCheckAll = New System.Windows.Forms.Button()
        Me.cmdCheckAll = New System.Windows.Forms.Button()
        Me.panIndex = New System.Windows.Forms.Panel()
        Me.txtINDEX_Num = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmdCreateBATfileINDEX = New System.Windows.Forms.Button()
        Me.cmdAppBatINDEX = New System.Windows.Forms.Button()
        Me.chkModeIndex = New System.Windows.Forms.CheckBox()
        Me.chkAddDbName = New System.Windows.Forms.CheckBox()
        Me.panVACUUM = New System.Windows.Forms.Panel()
        Me.cmdCreateBATfileVACUUM = New System.Windows.Forms.Button()
        Me.chkPara = New System.Windows.Forms.CheckBox()
        Me.cmdAppBatVACUUM = New System.Windows.Forms.Button()
        Me.txtVACUUM_Num = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRowsCount = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.objGrid = New System.Windows.Forms.DataGridView()
        Me.txtCheckNum = New System.Windows.Forms.TextBox()
        Me.cmdDisConnect = New System.Windows.Forms.Button()
        Me.chkAll_VACUUM = New System.Windows.Forms.CheckBox()
        Me.cmdOpenFolder = New System.Windows.Forms.Button()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.objStatus.SuspendLayout()
        Me.panPostgreSQL.SuspendLayout()
        Me.panTableInfo.SuspendLayout()
        Me.panSetting.SuspendLayout()
        Me.panIndex.SuspendLayout()
        Me.panVACUUM.SuspendLayout()
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'objStatus
        '
        Me.objStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessageStatus})
        Me.objStatus.Location = New System.Drawing.Point(0, 599)
        Me.objStatus.Name = "objStatus"
        Me.objStatus.Size = New System.Drawing.Size(1012, 22)
        Me.objStatus.TabIndex = 49
        Me.objStatus.Text = "StatusStrip1"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.BackColor = System.Drawing.Color.Green
        Me.lblMessageStatus.ForeColor = System.Drawing.Color.White
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(12, 17)
        Me.lblMessageStatus.Text = "-"
        '
        'lstDbList
        '
        Me.lstDbList.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lstDbList.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstDbList.FormattingEnabled = True
        Me.lstDbList.Location = New System.Drawing.Point(5, 505)
        Me.lstDbList.Name = "lstDbList"
        Me.lstDbList.Size = New System.Drawing.Size(256, 121)
        Me.lstDbList.TabIndex = 48
        Me.lstDbList.TabStop = False
        Me.objToolTip.SetToolTip(Me.lstDbList, "HostName : dbName : UserName")
        '
        'lstLog
        '
        Me.lstLog.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.Location = New System.Drawing.Point(5, 197)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(212, 212)
        Me.lstLog.TabIndex = 47
        Me.lstLog.TabStop = False
        '
        'panPostgreSQL
        '
        Me.panPostgreSQL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPort)
        Me.panPostgreSQL.Controls.Add(Me.Label19)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLDbName)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPassword)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLUserName)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLHostName)
        Me.panPostgreSQL.Controls.Add(Me.Label20)
        Me.panPostgreSQL.Controls.Add(Me.Label21)
        Me.panPostgreSQL.Controls.Add(Me.Label22)
        Me.panPostgreSQL.Controls.Add(Me.Label23)
        Me.panPostgreSQL.Controls.Add(Me.Label24)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLClear)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLOpenDBlist)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLConnect)
        Me.panPostgreSQL.Location = New System.Drawing.Point(5, 3)
        Me.panPostgreSQL.Name = "panPostgreSQL"
        Me.panPostgreSQL.Size = New System.Drawing.Size(212, 188)
        Me.panPostgreSQL.TabIndex = 46
        '
        'txtNpgSQLPort
        '
        Me.txtNpgSQLPort.Location = New System.Drawing.Point(75, 53)
        Me.txtNpgSQLPort.MaxLength = 6
        Me.txtNpgSQLPort.Name = "txtNpgSQLPort"
        Me.txtNpgSQLPort.Size = New System.Drawing.Size(68, 20)
        Me.txtNpgSQLPort.TabIndex = 401
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ForeColor = System.Drawing.Color.Green
        Me.Label19.Location = New System.Drawing.Point(41, 57)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 13)
        Me.Label19.TabIndex = 309
        Me.Label19.Text = "Port"
        '
        'txtNpgSQLDbName
        '
        Me.txtNpgSQLDbName.Location = New System.Drawing.Point(75, 125)
        Me.txtNpgSQLDbName.Name = "txtNpgSQLDbName"
        Me.txtNpgSQLDbName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLDbName.TabIndex = 404
        '
        'txtNpgSQLPassword
        '
        Me.txtNpgSQLPassword.Location = New System.Drawing.Point(75, 101)
        Me.txtNpgSQLPassword.Name = "txtNpgSQLPassword"
        Me.txtNpgSQLPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNpgSQLPassword.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLPassword.TabIndex = 403
        '
        'txtNpgSQLUserName
        '
        Me.txtNpgSQLUserName.Location = New System.Drawing.Point(75, 77)
        Me.txtNpgSQLUserName.Name = "txtNpgSQLUserName"
        Me.txtNpgSQLUserName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLUserName.TabIndex = 402
        '
        'txtNpgSQLHostName
        '
        Me.txtNpgSQLHostName.Location = New System.Drawing.Point(75, 29)
        Me.txtNpgSQLHostName.Name = "txtNpgSQLHostName"
        Me.txtNpgSQLHostName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLHostName.TabIndex = 400
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Green
        Me.Label20.Location = New System.Drawing.Point(16, 129)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(58, 13)
        Me.Label20.TabIndex = 308
        Me.Label20.Text = "DB Name"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.ForeColor = System.Drawing.Color.Green
        Me.Label21.Location = New System.Drawing.Point(14, 105)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(59, 13)
        Me.Label21.TabIndex = 307
        Me.Label21.Text = "Password"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.Color.Green
        Me.Label22.Location = New System.Drawing.Point(6, 81)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(67, 13)
        Me.Label22.TabIndex = 306
        Me.Label22.Text = "User name"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ForeColor = System.Drawing.Color.Green
        Me.Label23.Location = New System.Drawing.Point(6, 32)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(67, 13)
        Me.Label23.TabIndex = 305
        Me.Label23.Text = "Host name"
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label24.Location = New System.Drawing.Point(3, 3)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(202, 23)
        Me.Label24.TabIndex = 108
        Me.Label24.Text = "PostgreSQL"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdPostgreSQLClear
        '
        Me.cmdPostgreSQLClear.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPostgreSQLClear.Location = New System.Drawing.Point(139, 153)
        Me.cmdPostgreSQLClear.Name = "cmdPostgreSQLClear"
        Me.cmdPostgreSQLClear.Size = New System.Drawing.Size(63, 28)
        Me.cmdPostgreSQLClear.TabIndex = 105
        Me.cmdPostgreSQLClear.TabStop = False
        Me.cmdPostgreSQLClear.Text = "クリア"
        Me.cmdPostgreSQLClear.UseVisualStyleBackColor = False
        '
        'cmdPostgreSQLOpenDBlist
        '
        Me.cmdPostgreSQLOpenDBlist.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdPostgreSQLOpenDBlist.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdPostgreSQLOpenDBlist.Location = New System.Drawing.Point(5, 155)
        Me.cmdPostgreSQLOpenDBlist.Name = "cmdPostgreSQLOpenDBlist"
        Me.cmdPostgreSQLOpenDBlist.Size = New System.Drawing.Size(29, 23)
        Me.cmdPostgreSQLOpenDBlist.TabIndex = 12
        Me.cmdPostgreSQLOpenDBlist.TabStop = False
        Me.cmdPostgreSQLOpenDBlist.Text = "▼"
        Me.cmdPostgreSQLOpenDBlist.UseVisualStyleBackColor = False
        '
        'cmdPostgreSQLConnect
        '
        Me.cmdPostgreSQLConnect.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPostgreSQLConnect.Location = New System.Drawing.Point(75, 153)
        Me.cmdPostgreSQLConnect.Name = "cmdPostgreSQLConnect"
        Me.cmdPostgreSQLConnect.Size = New System.Drawing.Size(58, 28)
        Me.cmdPostgreSQLConnect.TabIndex = 3
        Me.cmdPostgreSQLConnect.TabStop = False
        Me.cmdPostgreSQLConnect.Text = "接続"
        Me.cmdPostgreSQLConnect.UseVisualStyleBackColor = False
        '
        'cmdMin
        '
        Me.cmdMin.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMin.Location = New System.Drawing.Point(907, 8)
        Me.cmdMin.Name = "cmdMin"
        Me.cmdMin.Size = New System.Drawing.Size(28, 25)
        Me.cmdMin.TabIndex = 116
        Me.cmdMin.TabStop = False
        Me.cmdMin.Text = "-"
        Me.objToolTip.SetToolTip(Me.cmdMin, "画面の最小化")
        Me.cmdMin.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Silver
        Me.cmdClose.Location = New System.Drawing.Point(941, 7)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 28)
        Me.cmdClose.TabIndex = 115
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "閉じる"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(499, 489)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(321, 30)
        Me.lblMessage.TabIndex = 114
        Me.lblMessage.Text = "-"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panTableInfo
        '
        Me.panTableInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panTableInfo.Controls.Add(Me.panSetting)
        Me.panTableInfo.Controls.Add(Me.cmdSetting)
        Me.panTableInfo.Controls.Add(Me.chkMatchMonth)
        Me.panTableInfo.Controls.Add(Me.cmdUnCheckAll)
        Me.panTableInfo.Controls.Add(Me.cmdCheckAll)
        Me.panTableInfo.Controls.Add(Me.panIndex)
        Me.panTableInfo.Controls.Add(Me.chkModeIndex)
        Me.panTableInfo.Controls.Add(Me.chkAddDbName)
        Me.panTableInfo.Controls.Add(Me.panVACUUM)
        Me.panTableInfo.Controls.Add(Me.txtRowsCount)
        Me.panTableInfo.Controls.Add(Me.cmdSearch)
        Me.panTableInfo.Controls.Add(Me.objGrid)
        Me.panTableInfo.Controls.Add(Me.txtCheckNum)
        Me.panTableInfo.Controls.Add(Me.cmdDisConnect)
        Me.panTableInfo.Controls.Add(Me.chkAll_VACUUM)
        Me.panTableInfo.Location = New System.Drawing.Point(223, 39)
        Me.panTableInfo.Name = "panTableInfo"
        Me.panTableInfo.Size = New System.Drawing.Size(782, 460)
        Me.panTableInfo.TabIndex = 117
        '
        'panSetting
        '
        Me.panSetting.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.panSetting.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panSetting.Controls.Add(Me.lblBase)
        Me.panSetting.Controls.Add(Me.cmd05)
        Me.panSetting.Controls.Add(Me.cmd04)
        Me.panSetting.Controls.Add(Me.cmd03)
        Me.panSetting.Controls.Add(Me.cmd02)
        Me.panSetting.Controls.Add(Me.cmd01)
        Me.panSetting.Controls.Add(Me.lbl05)
        Me.panSetting.Controls.Add(Me.lbl04)
        Me.panSetting.Controls.Add(Me.lbl03)
        Me.panSetting.Controls.Add(Me.lbl02)
        Me.panSetting.Controls.Add(Me.lbl01)
        Me.panSetting.Controls.Add(Me.Label8)
        Me.panSetting.Controls.Add(Me.Label7)
        Me.panSetting.Controls.Add(Me.Label6)
        Me.panSetting.Controls.Add(Me.Label5)
        Me.panSetting.Controls.Add(Me.Label4)
        Me.panSetting.Controls.Add(Me.txtCheckUserDB)
        Me.panSetting.Controls.Add(Me.Label3)
        Me.panSetting.Controls.Add(Me.cmdCloseSetting)
        Me.panSetting.Location = New System.Drawing.Point(176, 253)
        Me.panSetting.Name = "panSetting"
        Me.panSetting.Size = New System.Drawing.Size(430, 192)
        Me.panSetting.TabIndex = 416
        '
        'lblBase
        '
        Me.lblBase.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBase.Location = New System.Drawing.Point(102, 168)
        Me.lblBase.Name = "lblBase"
        Me.lblBase.Size = New System.Drawing.Size(120, 22)
        Me.lblBase.TabIndex = 134
        Me.lblBase.Text = "-"
        Me.lblBase.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBase.Visible = False
        '
        'cmd05
        '
        Me.cmd05.Location = New System.Drawing.Point(354, 140)
        Me.cmd05.Name = "cmd05"
        Me.cmd05.Size = New System.Drawing.Size(64, 23)
        Me.cmd05.TabIndex = 133
        Me.cmd05.Text = "作成"
        Me.cmd05.UseVisualStyleBackColor = True
        '
        'cmd04
        '
        Me.cmd04.Location = New System.Drawing.Point(354, 118)
        Me.cmd04.Name = "cmd04"
        Me.cmd04.Size = New System.Drawing.Size(64, 23)
        Me.cmd04.TabIndex = 132
        Me.cmd04.Text = "作成"
        Me.cmd04.UseVisualStyleBackColor = True
        '
        'cmd03
        '
        Me.cmd03.Location = New System.Drawing.Point(354, 96)
        Me.cmd03.Name = "cmd03"
        Me.cmd03.Size = New System.Drawing.Size(64, 23)
        Me.cmd03.TabIndex = 131
        Me.cmd03.Text = "作成"
        Me.cmd03.UseVisualStyleBackColor = True
        '
        'cmd02
        '
        Me.cmd02.Location = New System.Drawing.Point(354, 74)
        Me.cmd02.Name = "cmd02"
        Me.cmd02.Size = New System.Drawing.Size(64, 23)
        Me.cmd02.TabIndex = 130
        Me.cmd02.Text = "作成"
        Me.cmd02.UseVisualStyleBackColor = True
        '
        'cmd01
        '
        Me.cmd01.Location = New System.Drawing.Point(354, 52)
        Me.cmd01.Name = "cmd01"
        Me.cmd01.Size = New System.Drawing.Size(64, 23)
        Me.cmd01.TabIndex = 129
        Me.cmd01.Text = "作成"
        Me.cmd01.UseVisualStyleBackColor = True
        '
        'lbl05
        '
        Me.lbl05.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lbl05.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl05.Location = New System.Drawing.Point(229, 140)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(120, 22)
        Me.lbl05.TabIndex = 128
        Me.lbl05.Text = "-"
        Me.lbl05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl04
        '
        Me.lbl04.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lbl04.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl04.Location = New System.Drawing.Point(229, 118)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(120, 22)
        Me.lbl04.TabIndex = 127
        Me.lbl04.Text = "-"
        Me.lbl04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl03
        '
        Me.lbl03.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lbl03.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl03.Location = New System.Drawing.Point(229, 96)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(120, 22)
        Me.lbl03.TabIndex = 126
        Me.lbl03.Text = "-"
        Me.lbl03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl02
        '
        Me.lbl02.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lbl02.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl02.Location = New System.Drawing.Point(229, 74)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(120, 22)
        Me.lbl02.TabIndex = 125
        Me.lbl02.Text = "-"
        Me.lbl02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl01
        '
        Me.lbl01.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lbl01.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl01.Location = New System.Drawing.Point(229, 52)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(120, 22)
        Me.lbl01.TabIndex = 124
        Me.lbl01.Text = "-"
        Me.lbl01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(20, 145)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(196, 13)
        Me.Label8.TabIndex = 123
        Me.Label8.Text = "batHIS_PG_STAT_ALL_TABLES.bat"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(20, 123)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(166, 13)
        Me.Label7.TabIndex = 122
        Me.Label7.Text = "batfunc_HIS_INDEX_SIZE.bat: "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(141, 13)
        Me.Label6.TabIndex = 121
        Me.Label6.Text = "func_HIS_INDEX_SIZE() : "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(174, 13)
        Me.Label5.TabIndex = 120
        Me.Label5.Text = "_HIS_PG_STAT_ALL_TABLES : "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 119
        Me.Label4.Text = "_HIS_INDEX_SIZE : "
        '
        'txtCheckUserDB
        '
        Me.txtCheckUserDB.BackColor = System.Drawing.Color.Navy
        Me.txtCheckUserDB.ForeColor = System.Drawing.Color.White
        Me.txtCheckUserDB.Location = New System.Drawing.Point(19, 27)
        Me.txtCheckUserDB.Name = "txtCheckUserDB"
        Me.txtCheckUserDB.ReadOnly = True
        Me.txtCheckUserDB.Size = New System.Drawing.Size(324, 20)
        Me.txtCheckUserDB.TabIndex = 118
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(117, 13)
        Me.Label3.TabIndex = 117
        Me.Label3.Text = "Cheking Application"
        '
        'cmdCloseSetting
        '
        Me.cmdCloseSetting.BackColor = System.Drawing.Color.Silver
        Me.cmdCloseSetting.Location = New System.Drawing.Point(354, 3)
        Me.cmdCloseSetting.Name = "cmdCloseSetting"
        Me.cmdCloseSetting.Size = New System.Drawing.Size(64, 28)
        Me.cmdCloseSetting.TabIndex = 116
        Me.cmdCloseSetting.TabStop = False
        Me.cmdCloseSetting.Text = "閉じる"
        Me.cmdCloseSetting.UseVisualStyleBackColor = False
        '
        'cmdSetting
        '
        Me.cmdSetting.Location = New System.Drawing.Point(557, 6)
        Me.cmdSetting.Name = "cmdSetting"
        Me.cmdSetting.Size = New System.Drawing.Size(88, 23)
        Me.cmdSetting.TabIndex = 415
        Me.cmdSetting.Text = "設定(準備)"
        Me.cmdSetting.UseVisualStyleBackColor = True
        '
        'chkMatchMonth
        '
        Me.chkMatchMonth.AutoSize = True
        Me.chkMatchMonth.Location = New System.Drawing.Point(201, 10)
        Me.chkMatchMonth.Name = "chkMatchMonth"
        Me.chkMatchMonth.Size = New System.Drawing.Size(334, 17)
        Me.chkMatchMonth.TabIndex = 407
        Me.chkMatchMonth.TabStop = False
        Me.chkMatchMonth.Text = "システム日付の年月と同じときも、VACUUM / REINDEXする"
        Me.chkMatchMonth.UseVisualStyleBackColor = True
        '
        'cmdUnCheckAll
        '
        Me.cmdUnCheckAll.Location = New System.Drawing.Point(57, 33)
        Me.cmdUnCheckAll.Name = "cmdUnCheckAll"
        Me.cmdUnCheckAll.Size = New System.Drawing.Size(45, 23)
        Me.cmdUnCheckAll.TabIndex = 414
        Me.cmdUnCheckAll.Text = "-"
        Me.cmdUnCheckAll.UseVisualStyleBackColor = True
        '
        'cmdCheckAll
        '
        Me.cmdCheckAll.Location = New System.Drawing.Point(6, 33)
        Me.cmdCheckAll.Name = "cmdCheckAll"
        Me.cmdCheckAll.Size = New System.Drawing.Size(45, 23)
        Me.cmdCheckAll.TabIndex = 413
        Me.cmdCheckAll.Text = "✓"
        Me.cmdCheckAll.UseVisualStyleBackColor = True
        '
        'panIndex
        '
        Me.panIndex.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.panIndex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panIndex.Controls.Add(Me.txtINDEX_Num)
        Me.panIndex.Controls.Add(Me.Label9)
        Me.panIndex.Controls.Add(Me.Label10)
        Me.panIndex.Controls.Add(Me.cmdCreateBATfileINDEX)
        Me.panIndex.Controls.Add(Me.cmdAppBatINDEX)
        Me.panIndex.Location = New System.Drawing.Point(6, 109)
        Me.panIndex.Name = "panIndex"
        Me.panIndex.Size = New System.Drawing.Size(767, 40)
        Me.panIndex.TabIndex = 412
        '
        'txtINDEX_Num
        '
        Me.txtINDEX_Num.Location = New System.Drawing.Point(311, 8)
        Me.txtINDEX_Num.MaxLength = 4
        Me.txtINDEX_Num.Name = "txtINDEX_Num"
        Me.txtINDEX_Num.Size = New System.Drawing.Size(57, 20)
        Me.txtINDEX_Num.TabIndex = 409
        Me.txtINDEX_Num.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(371, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 13)
        Me.Label9.TabIndex = 408
        Me.Label9.Text = "MB (10 ～ 9999)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(248, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 407
        Me.Label10.Text = "実行基準"
        '
        'cmdCreateBATfileINDEX
        '
        Me.cmdCreateBATfileINDEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCreateBATfileINDEX.Location = New System.Drawing.Point(121, 4)
        Me.cmdCreateBATfileINDEX.Name = "cmdCreateBATfileINDEX"
        Me.cmdCreateBATfileINDEX.Size = New System.Drawing.Size(71, 28)
        Me.cmdCreateBATfileINDEX.TabIndex = 405
        Me.cmdCreateBATfileINDEX.TabStop = False
        Me.cmdCreateBATfileINDEX.Text = "INDEX"
        Me.objToolTip.SetToolTip(Me.cmdCreateBATfileINDEX, "INDEX.バッチファイルの作成")
        Me.cmdCreateBATfileINDEX.UseVisualStyleBackColor = False
        '
        'cmdAppBatINDEX
        '
        Me.cmdAppBatINDEX.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAppBatINDEX.Location = New System.Drawing.Point(5, 4)
        Me.cmdAppBatINDEX.Name = "cmdAppBatINDEX"
        Me.cmdAppBatINDEX.Size = New System.Drawing.Size(114, 28)
        Me.cmdAppBatINDEX.TabIndex = 406
        Me.cmdAppBatINDEX.TabStop = False
        Me.cmdAppBatINDEX.Text = "INDEX App Bat"
        Me.objToolTip.SetToolTip(Me.cmdAppBatINDEX, "アプリケーション起動用" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "バッチファイルの作成")
        Me.cmdAppBatINDEX.UseVisualStyleBackColor = False
        '
        'chkModeIndex
        '
        Me.chkModeIndex.AutoSize = True
        Me.chkModeIndex.Location = New System.Drawing.Point(57, 10)
        Me.chkModeIndex.Name = "chkModeIndex"
        Me.chkModeIndex.Size = New System.Drawing.Size(120, 17)
        Me.chkModeIndex.TabIndex = 411
        Me.chkModeIndex.Text = "MODE : REINDEX"
        Me.chkModeIndex.UseVisualStyleBackColor = True
        '
        'chkAddDbName
        '
        Me.chkAddDbName.AutoSize = True
        Me.chkAddDbName.Location = New System.Drawing.Point(279, 37)
        Me.chkAddDbName.Name = "chkAddDbName"
        Me.chkAddDbName.Size = New System.Drawing.Size(189, 17)
        Me.chkAddDbName.TabIndex = 409
        Me.chkAddDbName.TabStop = False
        Me.chkAddDbName.Text = "バッチファイルにDB Nameを付与"
        Me.chkAddDbName.UseVisualStyleBackColor = True
        '
        'panVACUUM
        '
        Me.panVACUUM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panVACUUM.Controls.Add(Me.cmdCreateBATfileVACUUM)
        Me.panVACUUM.Controls.Add(Me.chkPara)
        Me.panVACUUM.Controls.Add(Me.cmdAppBatVACUUM)
        Me.panVACUUM.Controls.Add(Me.txtVACUUM_Num)
        Me.panVACUUM.Controls.Add(Me.Label2)
        Me.panVACUUM.Controls.Add(Me.Label1)
        Me.panVACUUM.Location = New System.Drawing.Point(6, 58)
        Me.panVACUUM.Name = "panVACUUM"
        Me.panVACUUM.Size = New System.Drawing.Size(767, 40)
        Me.panVACUUM.TabIndex = 410
        '
        'cmdCreateBATfileVACUUM
        '
        Me.cmdCreateBATfileVACUUM.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCreateBATfileVACUUM.Location = New System.Drawing.Point(691, 4)
        Me.cmdCreateBATfileVACUUM.Name = "cmdCreateBATfileVACUUM"
        Me.cmdCreateBATfileVACUUM.Size = New System.Drawing.Size(71, 28)
        Me.cmdCreateBATfileVACUUM.TabIndex = 405
        Me.cmdCreateBATfileVACUUM.TabStop = False
        Me.cmdCreateBATfileVACUUM.Text = "VACUUM"
        Me.objToolTip.SetToolTip(Me.cmdCreateBATfileVACUUM, "VACUUM.バッチファイルの作成")
        Me.cmdCreateBATfileVACUUM.UseVisualStyleBackColor = False
        '
        'chkPara
        '
        Me.chkPara.AutoSize = True
        Me.chkPara.Location = New System.Drawing.Point(5, 12)
        Me.chkPara.Name = "chkPara"
        Me.chkPara.Size = New System.Drawing.Size(211, 17)
        Me.chkPara.TabIndex = 408
        Me.chkPara.TabStop = False
        Me.chkPara.Text = "(VERBOSE, ANALYZE) で実行する"
        Me.chkPara.UseVisualStyleBackColor = True
        '
        'cmdAppBatVACUUM
        '
        Me.cmdAppBatVACUUM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAppBatVACUUM.Location = New System.Drawing.Point(571, 4)
        Me.cmdAppBatVACUUM.Name = "cmdAppBatVACUUM"
        Me.cmdAppBatVACUUM.Size = New System.Drawing.Size(114, 28)
        Me.cmdAppBatVACUUM.TabIndex = 406
        Me.cmdAppBatVACUUM.TabStop = False
        Me.cmdAppBatVACUUM.Text = "VACUUM App Bat"
        Me.objToolTip.SetToolTip(Me.cmdAppBatVACUUM, "アプリケーション起動用" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "バッチファイルの作成")
        Me.cmdAppBatVACUUM.UseVisualStyleBackColor = False
        '
        'txtVACUUM_Num
        '
        Me.txtVACUUM_Num.Location = New System.Drawing.Point(311, 9)
        Me.txtVACUUM_Num.MaxLength = 4
        Me.txtVACUUM_Num.Name = "txtVACUUM_Num"
        Me.txtVACUUM_Num.Size = New System.Drawing.Size(57, 20)
        Me.txtVACUUM_Num.TabIndex = 402
        Me.txtVACUUM_Num.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(371, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 351
        Me.Label2.Text = "MB (100 ～ 9999)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(249, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 350
        Me.Label1.Text = "実行基準"
        '
        'txtRowsCount
        '
        Me.txtRowsCount.BackColor = System.Drawing.Color.Navy
        Me.txtRowsCount.ForeColor = System.Drawing.Color.White
        Me.txtRowsCount.Location = New System.Drawing.Point(623, 35)
        Me.txtRowsCount.Name = "txtRowsCount"
        Me.txtRowsCount.ReadOnly = True
        Me.txtRowsCount.Size = New System.Drawing.Size(72, 20)
        Me.txtRowsCount.TabIndex = 349
        Me.txtRowsCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdSearch.Location = New System.Drawing.Point(3, 3)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(48, 28)
        Me.cmdSearch.TabIndex = 312
        Me.cmdSearch.TabStop = False
        Me.cmdSearch.Text = "検索"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'objGrid
        '
        Me.objGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.objGrid.Location = New System.Drawing.Point(3, 237)
        Me.objGrid.Name = "objGrid"
        Me.objGrid.RowTemplate.Height = 21
        Me.objGrid.Size = New System.Drawing.Size(772, 123)
        Me.objGrid.TabIndex = 112
        Me.objGrid.TabStop = False
        '
        'txtCheckNum
        '
        Me.txtCheckNum.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtCheckNum.ForeColor = System.Drawing.Color.White
        Me.txtCheckNum.Location = New System.Drawing.Point(701, 35)
        Me.txtCheckNum.Name = "txtCheckNum"
        Me.txtCheckNum.ReadOnly = True
        Me.txtCheckNum.Size = New System.Drawing.Size(72, 20)
        Me.txtCheckNum.TabIndex = 404
        Me.txtCheckNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdDisConnect
        '
        Me.cmdDisConnect.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdDisConnect.Location = New System.Drawing.Point(703, 4)
        Me.cmdDisConnect.Name = "cmdDisConnect"
        Me.cmdDisConnect.Size = New System.Drawing.Size(71, 28)
        Me.cmdDisConnect.TabIndex = 111
        Me.cmdDisConnect.TabStop = False
        Me.cmdDisConnect.Text = "接続解除"
        Me.cmdDisConnect.UseVisualStyleBackColor = False
        '
        'chkAll_VACUUM
        '
        Me.chkAll_VACUUM.AutoSize = True
        Me.chkAll_VACUUM.Location = New System.Drawing.Point(117, 37)
        Me.chkAll_VACUUM.Name = "chkAll_VACUUM"
        Me.chkAll_VACUUM.Size = New System.Drawing.Size(147, 17)
        Me.chkAll_VACUUM.TabIndex = 403
        Me.chkAll_VACUUM.TabStop = False
        Me.chkAll_VACUUM.Text = "VACUUM / INDEX. All"
        Me.chkAll_VACUUM.UseVisualStyleBackColor = True
        '
        'cmdOpenFolder
        '
        Me.cmdOpenFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenFolder.Location = New System.Drawing.Point(782, 8)
        Me.cmdOpenFolder.Name = "cmdOpenFolder"
        Me.cmdOpenFolder.Size = New System.Drawing.Size(119, 27)
        Me.cmdOpenFolder.TabIndex = 407
        Me.cmdOpenFolder.TabStop = False
        Me.cmdOpenFolder.Text = "Open Folder App"
        Me.objToolTip.SetToolTip(Me.cmdOpenFolder, "Open Applicatio Folder")
        Me.cmdOpenFolder.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1012, 621)
        Me.Controls.Add(Me.cmdOpenFolder)
        Me.Controls.Add(Me.cmdMin)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.objStatus)
        Me.Controls.Add(Me.lstDbList)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.panPostgreSQL)
        Me.Controls.Add(Me.panTableInfo)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "aldafenPostgreSQL VACUUM"
        Me.objStatus.ResumeLayout(False)
        Me.objStatus.PerformLayout()
        Me.panPostgreSQL.ResumeLayout(False)
        Me.panPostgreSQL.PerformLayout()
        Me.panTableInfo.ResumeLayout(False)
        Me.panTableInfo.PerformLayout()
        Me.panSetting.ResumeLayout(False)
        Me.panSetting.PerformLayout()
        Me.panIndex.ResumeLayout(False)
        Me.panIndex.PerformLayout()
        Me.panVACUUM.ResumeLayout(False)
        Me.panVACUUM.PerformLayout()
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
