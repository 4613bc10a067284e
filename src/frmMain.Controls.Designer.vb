Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents objStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents objProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblMessageStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lstDbList As System.Windows.Forms.ListBox
    Friend WithEvents lstLog As System.Windows.Forms.ListBox

    '--Form PostgreSQL
    Friend WithEvents panPostgreSQL As System.Windows.Forms.Panel
    Friend WithEvents txtNpgSQLPort As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtNpgSQLDbName As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLHostName As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cmdPostgreSQLClear As System.Windows.Forms.Button
    Friend WithEvents cmdPostgreSQLOpenDBlist As System.Windows.Forms.Button
    Friend WithEvents cmdPostgreSQLConnect As System.Windows.Forms.Button
    Friend WithEvents cmdMin As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label

    '--Form TableInfo
    Friend WithEvents panTableInfo As System.Windows.Forms.Panel
    Friend WithEvents txtRowsCount As System.Windows.Forms.TextBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button

    Friend WithEvents objGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cmdDisConnect As System.Windows.Forms.Button

    Friend WithEvents txtVACUUM_Num As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkAll_VACUUM As System.Windows.Forms.CheckBox
    Friend WithEvents txtCheckNum As System.Windows.Forms.TextBox
    Friend WithEvents cmdCreateBATfileVACUUM As System.Windows.Forms.Button
    Friend WithEvents cmdAppBatVACUUM As System.Windows.Forms.Button
    Friend WithEvents cmdOpenFolder As System.Windows.Forms.Button
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkMatchMonth As System.Windows.Forms.CheckBox
    Friend WithEvents chkPara As System.Windows.Forms.CheckBox
    Friend WithEvents chkAddDbName As System.Windows.Forms.CheckBox
    Friend WithEvents panVACUUM As System.Windows.Forms.Panel
    Friend WithEvents chkModeIndex As System.Windows.Forms.CheckBox
    Friend WithEvents panIndex As System.Windows.Forms.Panel
    Friend WithEvents cmdCreateBATfileINDEX As System.Windows.Forms.Button
    Friend WithEvents cmdAppBatINDEX As System.Windows.Forms.Button
    Friend WithEvents cmdUnCheckAll As System.Windows.Forms.Button
    Friend WithEvents cmdCheckAll As System.Windows.Forms.Button
    Friend WithEvents cmdSetting As System.Windows.Forms.Button
    Friend WithEvents panSetting As System.Windows.Forms.Panel
    Friend WithEvents cmdCloseSetting As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCheckUserDB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents cmd05 As System.Windows.Forms.Button
End Class
