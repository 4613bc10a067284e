' The main window of a PostgreSQL maintenance tool. It holds an Npgsql connection, the
' command-line keys for the VACUUM and REINDEX modes, and the index of each grid column. Window,
' control, previous-database and database-list settings go through shared module helpers, with
' eGet on load and eSave on close. On load it restores these settings and arranges and hides the
' panels. On close it saves them unless running in auto-run mode, and it writes the log list to a
' file either way.
Imports Npgsql
Imports System.Windows.Forms
Imports System.Xml.Serialization


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    Private mbolShown As Boolean = False
    Private mbolEvents As Boolean = False
    Private mbolConnectDB As Boolean = False
    Private mbolGridEventsIni As Boolean = False
    Private mbolReadData As Boolean = False
    Private mbolSetData As Boolean = False
    Private mbolAutoRun As Boolean = False
    Private mbolPutExcel As Boolean = False

    ''' <summary>
    ''' These prefixes and keywords are matched against command-line arguments. A value such as
    ''' /MODE: is followed by one of the two mode keywords below.
    ''' </summary>
    Private mKEY_PARA_START As String = "/S:"
    Private mKEY_PARA_HOST As String = "/H:"
    Private mKEY_PARA_DB As String = "/D:"
    Private mKEY_PARA_MODE As String = "/MODE:"
    Private mKEY_PARA_VACCUM As String = "VACCUM"
    Private mKEY_PARA_REINDEX As String = "REINDEX"

    Private mSPACE100 As String = Space(100)
    Private mbolDebugMode As Boolean = False

    '----------------------------------------------------------------------------------------------------------------------
    ' 定数
    '----------------------------------------------------------------------------------------------------------------------

    Dim mAppName As String = basFile.pGetAppExeName()
    Dim mUserName As String = basComm.pGetUserName()
    Dim mComputerName As String = basComm.pGetComputerName()

    Public mNpgConn As New NpgsqlConnection()

    Const mMSG_削除 As String = "-"


    Const mFILE_BAT_APP As String = "_CreateBatFile"
    Const mFILE_BAT_VACUUM As String = "_batVACUUM_Start"
    Const mFILE_BAT_INDEX As String = "_batReINDEX_Start"


    ''' <summary>
    ''' These are zero-based grid column positions, so each value must match the column order the
    ''' grid is built with.
    ''' </summary>
    Const COL_CHECK As Integer = 0
    Const COL_DATE As Integer = 1
    Const COL_TABLE_NAME As Integer = 2
    Const COL_INDEX_NAME As Integer = 3
    Const COL_TABLE_PARTITION As Integer = 4
    Const COL_TOTAL_SIZE As Integer = 5
    Const COL_TOTAL_SIZE_PREV As Integer = 6
    Const COL_DIFF_SIZE As Integer = 7
    Const COL_N_LIVE_TUP As Integer = 8
    Const COL_LAST_VACUUM As Integer = 9

    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmd04 As System.Windows.Forms.Button
    Friend WithEvents cmd03 As System.Windows.Forms.Button
    Friend WithEvents cmd02 As System.Windows.Forms.Button
    Friend WithEvents cmd01 As System.Windows.Forms.Button
    Friend WithEvents txtINDEX_Num As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblBase As System.Windows.Forms.Label


    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' In auto-run mode nothing is saved, so the stored layout and database choices stay as
        ' they were. Only the log flush below runs.
        If mbolAutoRun Then
        Else
            basCommForm.pGetSaveFormSetting(basComm.eGetSave.eSave, Me, False, False, True, False, False, False, False, False)
            GetSaveFormPrevDBSetting(basComm.eGetSave.eSave)
            GetSaveControlSetting(basComm.eGetSave.eSave)
            ' User database settings are saved only while the table-info panel is enabled. Load
            ' disables it, so these settings are written only after something turns the panel back
            ' on.
            If panTableInfo.Enabled = False Then
            Else
                GetSaveUserDBSetting(basComm.eGetSave.eSave)
            End If
            basPostgreSQL.pGetSaveFormDBListPostgreSQL(basComm.eGetSave.eSave, lstDbList)
        End If
        ' This runs in both branches, so the log list is written to file on every close.
        basCommForm.pLogListBoxPutToFile(lstLog, "", False)
    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Text = Text & " ver : " & basComm.pGetAppVersion(True)
        ' Settings are read back in the same order Closing saves them, except the control
        ' settings, which are read last here.
        basCommForm.pGetSaveFormSetting(basComm.eGetSave.eGet, Me, True, False, True, False, False, False, False, False)
        GetSaveFormPrevDBSetting(basComm.eGetSave.eGet)
        basPostgreSQL.pGetSaveFormDBListPostgreSQL(basComm.eGetSave.eGet, lstDbList)
        GetSaveControlSetting(basComm.eGetSave.eGet)
        KeyPreview = True
        lstDbList.Visible = False
        ' The database list sits 5 pixels below the PostgreSQL panel, left-aligned with it. For
        ' example, with Top 10 and Height 60 it lands at 75.
        lstDbList.Top = panPostgreSQL.Top + panPostgreSQL.Height + 5
        lstDbList.Left = panPostgreSQL.Left
        ' With a fixed owner-draw mode, the list's own code paints each log line, and every line
        ' has the same height.
        lstLog.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        panTableInfo.Enabled = False
        ' The index panel takes the exact spot of the VACUUM panel, so only one of them is shown
        ' there at a time.
        panIndex.Top = panVACUUM.Top
        panIndex.Left = panVACUUM.Left
        panIndex.Visible = False
        objGrid.Top = panVACUUM.Top + panVACUUM.Height + 5
        objProgressBar.Visible = False
        lblMessage.Visible = False
        lblMessageStatus.Visible = False
        panSetting.Visible = False
        ' The settings panel opens two button-heights below the button, with its right edge lined
        ' up with the button's right edge. For example, with button Left 500, Width 80 and panel
        ' Width 300, Left is 280.
        panSetting.Top = cmdSetting.Top + cmdSetting.Height * 2
        panSetting.Left = cmdSetting.Left + cmdSetting.Width - panSetting.Width
        mbolDebugMode = basComm.pGetDebugMode()
    End Sub

End Class
