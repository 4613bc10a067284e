' Runs the event handlers and helpers of a form that connects to PostgreSQL through Npgsql, shows
' table or index statistics in a grid, marks grid rows by a growth threshold and writes output
' files through the putbatfile helpers. The Shown handler runs once, guarded by mbolShown. It lays
' out the form, builds the grid and parses the command line. In auto-run mode it fills the
' connection fields from a matching DB list entry, runs AutoRunApp and closes the form. Each long
' action sets the shared mbolEvents flag so that a second click cannot re-enter it. It also wraps
' its work between pEnabledCommandBoutton calls that disable and then re-enable the buttons, with
' matching calls that show and then hide the message label. Results pass back through the shared
' pRetVal.
Option Explicit On

Imports Npgsql
Imports System.Environment

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " メンバー変数 "
    ''' <summary>
    ''' The Resize handler raises the client area back to these minimums whenever the user shrinks
    ''' it below them.
    ''' </summary>
    Private Const mMIN_WIDTH As Integer = 1024
    Private Const mMIN_HEIGHT As Integer = 600

#End Region  'メンバー変数 

#Region " 画面を表示 "
    ''' <summary>
    ''' Runs once per form instance, then leaves. A later Shown event jumps straight to the exit
    ''' block, which re-enables the buttons and closes the form if auto-run is still set.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If mbolShown = True Then
            GoTo frmMain_Shown_exit
        End If
        ' The flag must be set before the Resize call below, because the Resize handler does
        ' nothing until mbolShown is True.
        mbolShown = True

        frmMain_Resize(sender, e)

        ' The grid is built for the current mode (index or table) before any data is loaded into
        ' it.
        Call GridIni(chkModeIndex.Checked)
        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "準備中です...", 3)

        ' strAllPara keeps every argument in its original case, each with a leading space. It is
        ' used only in the log entry when the host and database match no DB list entry.
        Dim strCmdArgs() As String = Nothing
        Dim strPara As String = ""
        Dim intPos As Integer = 0
        Dim intNum As Integer = 0
        Dim strParaKey As String = ""
        Dim strParaVal As String = ""
        Dim strHost As String = ""
        Dim strDbName As String = ""
        Dim strMode As String = ""
        Dim strAllPara As String = ""

        Try
            'パラメータは？
            strCmdArgs = GetCommandLineArgs()
            ' GetCommandLineArgs puts the executable path at index 0, so a length of 1 means no
            ' arguments were given.
            If strCmdArgs.Length = 1 Then
                'パラメータなし
                Exit Try
            End If

            For intNum = 1 To strCmdArgs.Length - 1
                If intNum = 1 Then
                    strAllPara = " " & strCmdArgs(intNum)
                Else
                    strAllPara = strAllPara & " " & strCmdArgs(intNum)
                End If
                ' Each argument is uppercased before it is split. Keys and values are therefore
                ' matched without regard to case, and the host and DB name reach ChkDbListAutoRun
                ' already in upper case.
                strPara = strCmdArgs(intNum).ToUpper
                intPos = InStr(strPara, ":")
                If intPos = 0 Then
                    'パラメータなし
                    Continue For
                End If
                ' The key keeps its colon and the value is everything after the first colon. For
                ' example, "/X:ab" becomes "/X:AB", InStr returns 3, the key is "/X:" and the
                ' value is "AB". The mKEY_PARA_* constants must include the colon to match.
                strParaKey = Mid(strPara, 1, intPos)
                strParaVal = Mid(strPara, intPos + 1)
                Select Case strParaKey
                    Case mKEY_PARA_START
                        If strParaVal = "AUTO" Then
                            mbolAutoRun = True
                        End If
                    Case mKEY_PARA_HOST
                        strHost = strParaVal.Replace(vbNewLine, "")
                    Case mKEY_PARA_DB
                        strDbName = strParaVal.Replace(vbNewLine, "")
                    Case mKEY_PARA_MODE
                        strMode = strParaVal.Replace(vbNewLine, "")
                End Select
            Next
            ' Host, DB and mode are parsed even without the start argument, but they are used only
            ' in auto-run mode.
            If mbolAutoRun = False Then
                Exit Try
            End If

            'ホストとDB名のチェック
            If strHost.Length = 0 Or strDbName.Length = 0 Then
                ' With the host or DB name missing, auto-run is switched off, so the form stays
                ' open for manual use instead of closing at the exit block.
                mbolAutoRun = False
                Exit Try
            End If

            '自動実行したらリストビュウに表示させる
            pRetVal = ChkDbListAutoRun(strHost, strDbName, strAllPara)
            ' On failure mbolAutoRun stays True, so the form still closes at the exit block after
            ' logging that the parameters were invalid.
            If pRetVal = eRetCode.failed Then
                'dbリストにないので、実行できない、何もしない
                Exit Try
            End If

            'タスクトレイ最小化
            If mbolDebugMode Then
            Else
                ' In debug mode the window stays at its normal size so the log can be watched
                ' during the auto-run.
                WindowState = FormWindowState.Minimized
            End If
            '環境他整った..処理を実行するかな...
            Call AutoRunApp(strMode)
        Catch ex As Exception
            ' The error is only logged. If auto-run was already set, the form still closes below.
            Call AddLog("frmMain_Shown.でエラーがありました. " & ex.Message, True, True)
        End Try

frmMain_Shown_exit:
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "接続中です...", 3)
        objGrid.Cursor = Me.Cursor

        ' In auto-run mode the form closes after one pass. This also happens after a logged
        ' exception.
        If mbolAutoRun Then
            Me.Close()
            Exit Sub
        End If
    End Sub
#End Region  '画面を表示 

#Region " 画面サイズ変更 "
    ''' <summary>
    ''' Lays out the form from its client size. The buttons are right-aligned and the table panel
    ''' and grid are stretched to fill the window. panPostgreSQL.Left serves as the uniform margin
    ''' between controls.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If mbolShown = False Then
            Exit Sub
        End If

        ' Minimizing yields a tiny client area. Laying out against it would shrink the panel and
        ' grid, so the layout is skipped.
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If

        Dim sizForm As Size = Me.ClientSize
        Dim panTmp_H As Integer = 0
        Dim panTmp_T As Integer = panPostgreSQL.Top
        Dim panTmp_L As Integer = panPostgreSQL.Left

        '最小値チェック
        If sizForm.Width < mMIN_WIDTH Then
            Me.Width = mMIN_WIDTH 'Gridビューの最小値
            ' The client size is read again after the form is enlarged, so every calculation below
            ' uses the enforced size.
            sizForm = Me.ClientSize
        End If
        If sizForm.Height < mMIN_HEIGHT Then
            Me.Height = mMIN_HEIGHT  'Gridビューの最小値
            sizForm = Me.ClientSize
        End If

        '-----------------------------
        'Min/Closeボタンの移動
        cmdClose.Left = sizForm.Width - panTmp_L - cmdClose.Width
        ' The buttons are placed right to left, each a margin apart. For example, with a client
        ' width of 1200, a margin of 8 and buttons 80 wide, cmdClose.Left is 1200-8-80 = 1112 and
        ' cmdMin.Left is 1112-8-80 = 1024.
        cmdMin.Left = cmdClose.Left - panTmp_L - cmdMin.Width
        cmdOpenFolder.Left = cmdMin.Left - panTmp_L - cmdOpenFolder.Width

        '-----------------------------
        'パネルの下限値
        Dim intTmp_lstH As Integer = sizForm.Height - panTableInfo.Top - objStatus.Height
        ' The space from the panel top down to the status bar is shared by the panel and the grid.
        ' For example, with a height of 700, a panel top of 120 and a status bar of 22,
        ' intTmp_lstH is 558 and the panel height becomes 558-16 = 542 with a margin of 8.
        Dim intTmp_gridH As Integer = intTmp_lstH - objGrid.Top

        'PANELのサイズ変更
        panTableInfo.Height = intTmp_lstH - (panTmp_L * 2)
        panTableInfo.Width = sizForm.Width - panTableInfo.Left - panTmp_L

        'GRIDのサイズ変更
        objGrid.Height = intTmp_gridH
        objGrid.Width = panTableInfo.Width - panTmp_L * 2

        ' cmdDisConnect is kept at the right edge of the resized table panel.
        cmdDisConnect.Left = panTableInfo.Width - panTmp_L - cmdDisConnect.Width
    End Sub
#End Region 'フォームサイズの操作

#Region " PostgreSQLに接続 "
    ''' <summary>
    ''' Also called directly by lstDbList_DoubleClick. While another action holds mbolEvents, the
    ''' call is ignored.
    ''' </summary>
    Private Sub cmdPostgreSQLConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPostgreSQLConnect.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True
        ' The table panel is disabled first. If input validation fails, the exit block then
        ' re-enables the connection panel, because it sets that panel to the opposite of the table
        ' panel's state.
        panTableInfo.Enabled = False

        'PostgreSQLに入力のチェック
        pRetVal = NPGChkInput()
        If pRetVal = eRetCode.failed Then
            GoTo cmdPostgreSQLConnect_Click_exit
        End If

        '----------------
        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "チェック中です...", 3)
        ' Once the input passes validation, the table panel stays enabled and the connection panel
        ' disabled, even if the object check below fails.
        panTableInfo.Enabled = True
        pRetVal = NPGChkObject()
        If pRetVal = eRetCode.failed Then
            Dim strMsg As String = ""
            strMsg = strMsg & "環境が整っていないようです."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' On a failed object check the settings panel is brought up, and the statistics query
            ' is skipped.
            panSetting.Visible = True
            panSetting.BringToFront()
            GoTo cmdPostgreSQLConnect_Click_exit
        End If

        Call pShowMessageLabel(Me, lblMessage, True, "データ取得中です...", 3)
        Call NPGGet_HIS_PG_STAT_ALL_TABLES()

cmdPostgreSQLConnect_Click_exit:
        ' The two panels are always kept in opposite enabled states: the connection panel is
        ' usable exactly when the table panel is not.
        panPostgreSQL.Enabled = Not panTableInfo.Enabled
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "接続中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub
#End Region  '接続

#Region " 入力項目をクリア "
    Private Sub cmdPostgreSQLClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPostgreSQLClear.Click
        Call ClearTextBoxNPGConnect()
        txtNpgSQLHostName.Focus()
    End Sub
#End Region  '入力項目をクリア

#Region " DBListボックスを開く "
    Private Sub cmdPostgreSQLOpenDBlist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPostgreSQLOpenDBlist.Click
        ' Toggles the DB list open and closed. Focus moves to the list only when it has just been
        ' shown.
        lstDbList.Visible = Not lstDbList.Visible
        If lstDbList.Visible = False Then
            Exit Sub
        End If
        lstDbList.Focus()
    End Sub
#End Region  'DBListボックスを開く

#Region "検索..."
    Private Sub cmdSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        If mbolEvents = True Then
            Exit Sub
        End If

        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "データ取得中です...", 3)

        ' The mode checkbox picks the query: table statistics when it is unchecked and index sizes
        ' when it is checked.
        If chkModeIndex.Checked = False Then
            Call NPGGet_HIS_PG_STAT_ALL_TABLES()
        Else
            Call NPGGet__HIS_INDEX_SIZE()
        End If

        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor

        mbolEvents = False
    End Sub
#End Region '検索...

#Region " チェック....クリアー....最小化....閉じる "
    ''' <summary>
    ''' Closes and disposes the shared connection, saves the user DB setting, and hands control back
    ''' to the connection panel. Any exception is swallowed. Because Close runs first, an exception
    ''' there skips the panel swap and the save.
    ''' </summary>
    Private Sub cmdDisConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDisConnect.Click

        Try
            mNpgConn.Close()
            mNpgConn.Dispose()

            panPostgreSQL.Enabled = True
            Call GetSaveUserDBSetting(eGetSave.eSave)
            txtCheckUserDB.Text = ""
            panTableInfo.Enabled = Not panPostgreSQL.Enabled
            txtNpgSQLHostName.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdSetting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetting.Click
        panSetting.Visible = Not panSetting.Visible
        If panSetting.Visible = False Then
            Exit Sub
        End If
        panSetting.BringToFront()
    End Sub

    ''' <summary>
    ''' The cmd01 to cmd05 handlers share one wrapper: block re-entry, disable the buttons, run one
    ''' creation call, then restore the buttons, the message label and the grid cursor. Only the
    ''' argument passed differs: 1 to 3 for NPGCreateObject, or an enumCreate value for
    ''' putbatfile_Task. The returned pRetVal is not examined.
    ''' </summary>
    Private Sub cmd01_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd01.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "作成中です...", 3)
        pRetVal = NPGCreateObject(1)
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmd02_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd02.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "作成中です...", 3)
        pRetVal = NPGCreateObject(2)
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmd03_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd03.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "作成中です...", 3)
        pRetVal = NPGCreateObject(3)
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmd04_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd04.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "作成中です...", 3)
        ' Same wrapper as cmd01 to cmd03, but the work goes through putbatfile_Task with the
        ' enumCreate value chosen for this button.
        pRetVal = putbatfile_Task(enumCreate.c05_bat_funcHIS_INDEX)
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmd05_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd05.Click
        If mbolEvents = True Then
            Exit Sub
        End If
        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "作成中です...", 3)
        pRetVal = putbatfile_Task(enumCreate.c06_bat_HIS_PG_STAT)
        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False

    End Sub

    ''' <summary>
    ''' The four file buttons below use the same re-entry guard and button wrapper. Each calls one
    ''' putbatfile helper and shows its own progress message.
    ''' </summary>
    Private Sub cmdCreateBATfileVACUUM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreateBATfileVACUUM.Click
        If mbolEvents = True Then
            Exit Sub
        End If

        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "ファイル作成中(VACUUM)です...", 3)

        Call putbatfile_VACUUMlist()

        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmdAppBatVACUUM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAppBatVACUUM.Click
        If mbolEvents = True Then
            Exit Sub
        End If

        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "ファイル作成中(App/VACCUM)です...", 3)

        Call putbatfile_VACCUMApp()

        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmdAppBatINDEX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAppBatINDEX.Click
        If mbolEvents = True Then
            Exit Sub
        End If

        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "ファイル作成中(INDEX)です...", 3)

        Call putbatfile_ReINDEXApp()

        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False
    End Sub

    Private Sub cmdCreateBATfileINDEX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreateBATfileINDEX.Click
        If mbolEvents = True Then
            Exit Sub
        End If

        mbolEvents = True

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "ファイル作成中(App/INDEX)です...", 3)

        Call putbatfile_ReINDEXList()

        Call pEnabledCommandBoutton(Me, True, False, True)
        Call pShowMessageLabel(Me, lblMessage, False, "データ取得中です...", 3)
        objGrid.Cursor = Me.Cursor
        mbolEvents = False

    End Sub

    Private Sub cmdUnCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUnCheckAll.Click
        ' Clearing all checks goes through the threshold routine with bolAll False, so rows at or
        ' above the threshold are still re-checked rather than all being cleared.
        Call ChkVACUUMtoGrid(False)
    End Sub

    Private Sub cmdCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click
        ' With bolAll True, every row that has a nonzero size and is not marked "-" is checked.
        Call ChkVACUUMtoGrid(True)
    End Sub
    Private Sub cmdMin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMin.Click
        ' The Resize handler then compares the new client size with mMIN_WIDTH and mMIN_HEIGHT and
        ' enlarges the form if it falls below them.
        Me.Width = 1014
        Me.Height = 590
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
#End Region  '最小化/閉じる

#Region " 設定パネルを閉じる "
    Private Sub cmdCloseSetting_Click(sender As Object, e As EventArgs) Handles cmdCloseSetting.Click
        panSetting.Visible = False
    End Sub
#End Region  '設定パネルを閉じる

#Region " アプリのパスを開く "
    Private Sub cmdOpenFolder_Click(sender As Object, e As EventArgs) Handles cmdOpenFolder.Click
        pOpenExplorer(pGetAppPath())
    End Sub
#End Region  'アプリのパスを開く

#Region " デバックボックスを閉じる "
    ''' <summary>
    ''' Fills the connection fields from the selected list entry and connects at once by calling the
    ''' connect handler directly. That handler applies its own re-entry guard.
    ''' </summary>
    Private Sub lstDbList_DoubleClick(sender As Object, e As EventArgs) Handles lstDbList.DoubleClick
        If mbolShown = False Then
            Exit Sub
        End If
        If lstDbList.Items.Count = 0 Then
            Exit Sub
        End If
        ' A double-click on empty space leaves SelectedIndex at -1. The guard stops
        ' pGetDbListBoxSelect from being called with no selection.
        If lstDbList.SelectedIndex = -1 Then
            Exit Sub
        End If

        pGetDbListBoxSelect(lstDbList, txtNpgSQLHostName, txtNpgSQLDbName, txtNpgSQLUserName, txtNpgSQLPassword, txtNpgSQLPort)

        txtNpgSQLHostName.Focus()
        lstDbList.Visible = False

        Call cmdPostgreSQLConnect_Click(sender, e)

    End Sub

    ''' <summary>
    ''' Owner-draws each log line as single-line, left-aligned text. The event can fire with Index
    ''' -1 (for example, for an empty list), and there is no item to draw then.
    ''' </summary>
    Private Sub lstLog_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstLog.DrawItem
        If e.Index < 0 Then
            Exit Sub
        End If
        e.DrawBackground()
        TextRenderer.DrawText(e.Graphics, lstLog.Items(e.Index).ToString, e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.SingleLine)
        e.DrawFocusRectangle()
    End Sub
#End Region  'デバックボックスを閉じる 

#Region " チェックボックスクリック---処理 "
    ''' <summary>
    ''' Checking this box marks the rows through the same routine as Check All, and unchecking it
    ''' runs the threshold routine. The box turns green while checked.
    ''' </summary>
    Private Sub chkAll_VACUUM_CheckedChanged(sender As Object, e As EventArgs) Handles chkAll_VACUUM.CheckedChanged
        If chkAll_VACUUM.Checked = False Then
            Me.chkAll_VACUUM.BackColor = panTableInfo.BackColor
        Else
            Me.chkAll_VACUUM.BackColor = Color.LightGreen
        End If
        Call ChkVACUUMtoGrid(chkAll_VACUUM.Checked)
    End Sub

    Private Sub chkMatchMonth_CheckedChanged(sender As Object, e As EventArgs) Handles chkMatchMonth.CheckedChanged
        If chkMatchMonth.Checked = False Then
            Me.chkMatchMonth.BackColor = panTableInfo.BackColor
        Else
            Me.chkMatchMonth.BackColor = Color.LightGreen
        End If
    End Sub
    Private Sub chkAddDbName_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddDbName.CheckedChanged
        If chkAddDbName.Checked = False Then
            Me.chkAddDbName.BackColor = panTableInfo.BackColor
        Else
            Me.chkAddDbName.BackColor = Color.LightGreen
        End If
    End Sub

    Private Sub chkModeIndex_CheckedChanged(sender As Object, e As EventArgs) Handles chkModeIndex.CheckedChanged
        If chkModeIndex.Checked = False Then
            Me.chkModeIndex.BackColor = panTableInfo.BackColor
        Else
            Me.chkModeIndex.BackColor = Color.LightGreen
        End If

        ' The index panel is shown only in index mode. The search is then re-run, so the grid
        ' switches to the query for the new mode.
        panIndex.Visible = chkModeIndex.Checked
        If panIndex.Visible = True Then
            panIndex.BringToFront()
        End If

        Call cmdSearch_Click(sender, e)

    End Sub

    Private Sub chkPara_CheckedChanged(sender As Object, e As EventArgs) Handles chkPara.CheckedChanged
        If chkPara.Checked = False Then
            Me.chkPara.BackColor = panTableInfo.BackColor
        Else
            Me.chkPara.BackColor = Color.LightGreen
        End If
    End Sub
#End Region  'チェックボックスクリック---処理

#Region " GridのCellクリック "
    ''' <summary>
    ''' Toggles the check mark in the check column and keeps txtCheckNum in step. Clicks in any
    ''' other column do nothing. Any exception, such as a null CurrentCell, is swallowed.
    ''' </summary>
    Private Sub objGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles objGrid.CellClick
        If objGrid.Rows.Count = 0 Then
            Exit Sub
        End If

        Try
            Dim intColumn As Integer = objGrid.CurrentCell.ColumnIndex
            Dim intRow As Integer = objGrid.CurrentCell.RowIndex
            Dim strChk As String = pIn2String(objGrid(COL_CHECK, intRow).Value, False, "", False)
            Dim intChk As Integer = CInt(pIn2Number(txtCheckNum.Text))

            Select Case intColumn
                Case COL_CHECK  'VACUUMフラグ
                    ' Rows marked "-" cannot be selected, and clicking them changes nothing.
                    ' ChkVACUUMtoGrid skips the same rows.
                    If strChk = "-" Then
                    ElseIf strChk.Length = 0 Then
                        ' An empty cell becomes checked and the count goes up by one. For example,
                        ' "3 " becomes "4 ". Any other value is switched off and the count goes
                        ' down by one.
                        intChk = intChk + 1
                        objGrid(COL_CHECK, intRow).Value = pMSG_MARK_CHECK
                    Else
                        intChk = intChk - 1
                        objGrid(COL_CHECK, intRow).Value = pMSG_MARK_OFF
                    End If
                    txtCheckNum.Text = intChk.ToString & " "
            End Select
        Catch ex As Exception
        End Try
    End Sub
#End Region  'Gridメッセージ

#Region "ログへ追加"
    ''' <summary>
    ''' Appends a line to the log list, prefixed with a timestamp or, when bolDateSet is False,
    ''' indented by five spaces. "[ERROR] : " is added when bolErr is set. The new last line is
    ''' selected so the list scrolls to it.
    ''' </summary>
    Private Sub AddLog(ByVal strMsg As String,
                       ByVal bolDateSet As Boolean,
                       Optional bolErr As Boolean = False)
        Dim strHeader As String = ""
        Dim strDateA As String = Now.ToString("yyyy/MM/dd HH:mm:ss")
        If bolErr Then strHeader = "[ERROR] : "
        If bolDateSet = False Then
            lstLog.Items.Add(Space(5) & strHeader & strMsg)
        Else
            lstLog.Items.Add(strDateA & " : " & strHeader & strMsg)
        End If
        lstLog.SelectedIndex = lstLog.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Re-marks every grid row from the threshold in txtVACUUM_Num and writes the number of checked
    ''' rows to txtCheckNum.
    ''' </summary>
    Private Sub ChkVACUUMtoGrid(ByVal bolAll As Boolean)
        Dim i As Integer = 0
        Dim dbl差分の容量 As Double = 0
        Dim dblテーブルの容量 As Double = 0
        Dim intVacuum_Num As Integer = CInt(pIn2Number(txtVACUUM_Num.Text))
        Dim intVACCUM As Integer = 0
        Dim strVACCUM As String = ""
        Dim strCHK As String = ""

        'パラメータは？
        If intVacuum_Num < 100 Then
            intVacuum_Num = 100
        End If
        If intVacuum_Num > 9999 Then
            intVacuum_Num = 9999
        End If

        For i = 0 To objGrid.Rows.Count - 1
            strCHK = pIn2String(objGrid.Item(COL_CHECK, i).Value, False, "", False)
            If strCHK = "-" Then
                Continue For
            End If
            ' COL_TOTAL_SIZE holds the size and COL_DIFF_SIZE the growth since the previous
            ' snapshot, both in MB. Tables of size zero are never checked.
            dblテーブルの容量 = pIn2Number(objGrid.Item(COL_TOTAL_SIZE, i).Value)
            If bolAll = True Then
                ' Using 10000 as the growth puts it above the highest possible threshold of 9999.
                ' Every row with a nonzero size is then checked, whatever its real growth.
                dbl差分の容量 = 10000
            Else
                dbl差分の容量 = pIn2Number(objGrid.Item(COL_DIFF_SIZE, i).Value)
            End If

            If dblテーブルの容量 = 0 Then
                strVACCUM = ""
            Else
                ' For example, with a threshold of 100, a row that grew 150 MB and has size 12 is
                ' checked, and a row that grew 99 MB is cleared.
                If dbl差分の容量 < intVacuum_Num Then
                    strVACCUM = ""
                Else
                    strVACCUM = pMSG_MARK_CHECK
                    intVACCUM = intVACCUM + 1
                End If
            End If
            objGrid.Item(COL_CHECK, i).Value = strVACCUM
        Next
        ' The count is formatted with thousands separators and a trailing space. For example, 1234
        ' is shown as "1,234 ".
        txtCheckNum.Text = intVACCUM.ToString("#,0") & " "
    End Sub

    ''' <summary>
    ''' Runs the auto-run work without user interaction. mbolEvents stays set throughout, so button
    ''' handlers fired meanwhile return at once. The buttons are re-enabled afterwards by the exit
    ''' block of the Shown handler, not here.
    ''' </summary>
    Private Sub AutoRunApp(ByVal strMode As String)
        mbolEvents = True
        Dim i As Integer = 0
        Dim bolVaccum As Boolean = False
        Dim bolIndex As Boolean = False
        'ポスグレに接続
        If strMode.Length = 0 Then
            bolVaccum = True
            bolIndex = True
        Else
            If strMode.ToUpper.IndexOf(mKEY_PARA_VACCUM) > -1 Then
                bolVaccum = True
            End If
            If strMode.ToUpper.IndexOf(mKEY_PARA_REINDEX) > -1 Then
                bolIndex = True
            End If
        End If

        Call pEnabledCommandBoutton(Me, False, False, True)
        Call pShowMessageLabel(Me, lblMessage, True, "PostgreSQL.接続中です...", 3)

        If bolVaccum = False And bolIndex = False Then
        Else
            If bolVaccum = True Then
                '実行管理を取得
                pRetVal = NPGGet_HIS_PG_STAT_ALL_TABLES()
                If pRetVal = eRetCode.failed Then
                Else
                    '結果をファイル出力
                    putbatfile_VACUUMlist()
                End If
            End If
            If bolIndex = True Then
                '実行管理を取得
                pRetVal = NPGGet__HIS_INDEX_SIZE()
                If pRetVal = eRetCode.failed Then
                Else
                    '結果をファイル出力
                    putbatfile_ReINDEXList()
                End If
            End If
        End If

        mbolEvents = False
    End Sub
    ''' <summary>
    ''' Finds the first DB list entry whose tab-separated host and DB name fields match the
    ''' parameters without regard to case. It fills the connection text boxes from that entry and
    ''' returns ok. If no entry matches, it returns failed and logs the parameters as an error.
    ''' </summary>
    Private Function ChkDbListAutoRun(ByVal strHost As String,
                                      ByVal strDbName As String,
                                      ByVal strPara As String) As eRetCode
        ChkDbListAutoRun = eRetCode.failed
        Dim i As Integer = 0
        Dim strArry() As String = Nothing
        Dim strMsg As String = ""

        '-----------------------------------------------
        '自動実行のチェック
        strMsg = " 自動実行処理のチェックを開始します."
        strMsg = strMsg & vbNewLine & " DATE / TIME : " & Now.ToString(pFORMAT_DATE_YMDTIME)
        strMsg = strMsg & vbNewLine
        Call AddLog(strMsg, True, False)

        '自動実行は...どの環境か、ホストがあればok
        'あったらそのまま.なければ、起動中止
        'パラメータのホスト名は大文字に統一
        strHost = strHost.ToUpper
        strDbName = strDbName.ToUpper

        'テキストボックスのクリア
        txtNpgSQLHostName.Text = ""
        txtNpgSQLPort.Text = ""
        txtNpgSQLUserName.Text = ""
        txtNpgSQLPassword.Text = ""
        txtNpgSQLDbName.Text = ""
        For i = 0 To lstDbList.Items.Count - 1
            strMsg = lstDbList.Items(i).ToString
            strArry = strMsg.Split(vbTab)
            ' The list item's fields are trimmed and uppercased only for the comparison. The text
            ' boxes receive the trimmed values in their original case.
            If strHost = strArry(pINT_NUM_HOSTNAME).Trim.ToUpper Then
                If strDbName = strArry(pINT_NUM_DBNAME).Trim.ToUpper Then

                    'テキストボックスに設定
                    txtNpgSQLHostName.Text = strArry(pINT_NUM_HOSTNAME).Trim
                    txtNpgSQLDbName.Text = strArry(pINT_NUM_DBNAME).Trim
                    txtNpgSQLUserName.Text = strArry(pINT_NUM_USERNAME).Trim
                    txtNpgSQLPassword.Text = strArry(pINT_NUM_PASSWORD).Trim
                    txtNpgSQLPort.Text = strArry(pINT_NUM_PORT).Trim

                    strMsg = "自動実行の処理を開始します."
                    strMsg = strMsg & vbNewLine & " HOST     : " & strArry(pINT_NUM_HOSTNAME).Trim
                    strMsg = strMsg & vbNewLine & " DATABASE : " & strArry(pINT_NUM_DBNAME).Trim
                    ' The password goes into its text box but is left out of this log entry.
                    strMsg = strMsg & vbNewLine & " USER     : " & strArry(pINT_NUM_USERNAME).Trim
                    strMsg = strMsg & vbNewLine & " PORT     : " & strArry(pINT_NUM_PORT).Trim
                    Call AddLog(strMsg, True, False)

                    ChkDbListAutoRun = eRetCode.ok
                    ' Only the first matching entry is used. Later duplicates with the same host
                    ' and DB name are ignored.
                    Exit For
                End If
            End If
        Next
        If ChkDbListAutoRun = eRetCode.ok Then
        Else
            strMsg = "パラメートは無効でした."
            strMsg = strMsg & vbNewLine & " HOST     : " & strHost
            strMsg = strMsg & vbNewLine & " DATABASE : " & strDbName
            strMsg = strMsg & vbNewLine & " PARA     : " & strPara
            Call AddLog(strMsg, True, True)
        End If
    End Function

    ''' <summary>
    ''' Resets the connection fields, with the port preset to 5432, the usual PostgreSQL port.
    ''' </summary>
    Private Sub ClearTextBoxNPGConnect()
        txtNpgSQLHostName.Text = ""
        txtNpgSQLPort.Text = "5432"
        txtNpgSQLUserName.Text = ""
        txtNpgSQLPassword.Text = ""
        txtNpgSQLDbName.Text = ""
    End Sub

    ''' <summary>
    ''' Loads or saves the connection fields in a Shift-JIS text file of "KEY:value" lines. The file
    ''' is named after the executable and this form and kept in the app's setting folder.
    ''' eGetSave.eGet reads the file, and any other value rewrites it.
    ''' </summary>
    Private Sub GetSaveFormPrevDBSetting(ByVal bolGet As eGetSave)
        Dim strPath As String = pGetPathAppPathSetting()
        Dim strPathFile As String = ""

        strPathFile = pAdd_PathFile(strPath, pGetApp2RouteExecuteName() & "_" & Me.Name & "_Setting.ini")

        If bolGet = eGetSave.eGet Then
            '取得
            Dim strBuf As String
            Dim intPos As Integer = 0
            Dim dblNum As Double = 0
            Dim strKey As String
            Dim strVal As String = ""
            Dim dblNumVal As Double = 0
            Dim bolBool As Boolean = False

            ' The fields are reset before the file is checked, so a missing file leaves them at
            ' their defaults.
            txtNpgSQLHostName.Text = ""
            txtNpgSQLPort.Text = "5432"
            txtNpgSQLUserName.Text = ""
            txtNpgSQLPassword.Text = ""
            txtNpgSQLDbName.Text = ""

            If System.IO.File.Exists(strPathFile) = False Then
                Exit Sub
            End If
            Dim objFile As New System.IO.StreamReader(strPathFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    strBuf = objFile.ReadLine()
                    ' At end of file ReadLine returns Nothing, which compares equal to "" in VB.
                    ' Continue Do then goes straight to the Loop Until test, which ends the loop.
                    If strBuf = "" Then
                        Continue Do
                    End If
                    intPos = InStr(strBuf, ":")
                    If intPos <= 0 Then
                        Continue Do
                    End If
                    ' As with the command-line parsing, the key keeps its colon. The dashed lines
                    ' contain no colon and are skipped. The date line's key matches no case and is
                    ' ignored.
                    strKey = Mid(strBuf, 1, intPos)
                    strVal = Mid(strBuf, intPos + 1)
                    If UCase(strVal) = "TRUE" Then
                        bolBool = True
                    Else
                        bolBool = False
                    End If
                    dblNumVal = pIn2Number(strVal)

                    Select Case strKey
                        Case "HOST_NAME:"
                            txtNpgSQLHostName.Text = strVal
                        Case "PORT:"
                            ' The port is passed through pIn2Number, so the text box receives the
                            ' converted number rather than the raw text from the file.
                            txtNpgSQLPort.Text = dblNumVal.ToString
                        Case "USER_NAME:"
                            txtNpgSQLUserName.Text = strVal
                        Case "PASSWORD:"
                            ' The password is stored Base64-encoded as UTF-8 and decoded here, the
                            ' reverse of the encoding done when saving.
                            txtNpgSQLPassword.Text = pBase64Decord(strVal, "UTF-8")
                        Case "DB_NAME:"
                            txtNpgSQLDbName.Text = strVal
                    End Select
                Loop Until strBuf Is Nothing
            Catch ex As Exception
            Finally
                objFile.Close()
            End Try
        Else
            ' The old file is deleted before writing. If the delete fails and the file is still
            ' there, nothing is saved and the old contents remain.
            If System.IO.File.Exists(strPathFile) Then
                Try
                    System.IO.File.Delete(strPathFile)
                Catch ex As Exception
                End Try
                If System.IO.File.Exists(strPathFile) Then
                    Exit Sub
                End If
            End If

            Dim objFile As New System.IO.StreamWriter(strPathFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                objFile.WriteLine("------------------------------------------------------")
                ' The header lines are written in a form the reader ignores: the dashed lines have
                ' no colon, and the date line's key matches no case.
                objFile.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                objFile.WriteLine("------------------------------------------------------")
                objFile.WriteLine("HOST_NAME:" & txtNpgSQLHostName.Text.Trim)
                objFile.WriteLine("PORT:" & txtNpgSQLPort.Text.Trim)
                objFile.WriteLine("USER_NAME:" & txtNpgSQLUserName.Text.Trim)
                objFile.WriteLine("PASSWORD:" & pBase64Encord(txtNpgSQLPassword.Text.Trim, "UTF-8"))
                objFile.WriteLine("DB_NAME:" & txtNpgSQLDbName.Text.Trim)
                objFile.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region  'Gridのメッセージ

End Class
