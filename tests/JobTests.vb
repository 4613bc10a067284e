Imports System.IO

''' <summary>One test for each job of the program, through frmMain as the program makes it.</summary>
Public Class JobTests
    Inherits FormTestBase

    <Fact>
    Public Sub Start_OpensAndRestoresTheLastConnectionAndControls()
        ' The form is opened, filled, closed, then opened again; the second OpenForm has to show
        ' what the first one stored on Close. The port box is never typed into, so the assert on
        ' it expects 5432 without any input.
        Dim objForm = OpenForm()
        Assert.Contains(" ver : " & basComm.pGetAppVersion(True), objForm.Text)
        objForm.txtNpgSQLHostName.Text = Host
        objForm.txtNpgSQLUserName.Text = User
        ' The password has a non-ASCII letter and a colon, and both must come back unchanged after
        ' the settings are saved and loaded.
        objForm.txtNpgSQLPassword.Text = "pässword:1"
        objForm.txtNpgSQLDbName.Text = DbName
        objForm.txtVACUUM_Num.Text = "250"
        objForm.txtINDEX_Num.Text = "30"
        objForm.chkPara.Checked = True
        objForm.chkAddDbName.Checked = True
        ' Closing is the step that stores the values. The closed form stays in the base class's
        ' list and is disposed after the test.
        objForm.Close()

        objForm = OpenForm()
        Assert.Equal(Host, objForm.txtNpgSQLHostName.Text)
        Assert.Equal("5432", objForm.txtNpgSQLPort.Text)
        Assert.Equal(User, objForm.txtNpgSQLUserName.Text)
        Assert.Equal("pässword:1", objForm.txtNpgSQLPassword.Text)
        Assert.Equal(DbName, objForm.txtNpgSQLDbName.Text)
        Assert.Equal("250", objForm.txtVACUUM_Num.Text)
        Assert.Equal("30", objForm.txtINDEX_Num.Text)
        Assert.True(objForm.chkPara.Checked)
        Assert.True(objForm.chkAddDbName.Checked)
        Assert.False(objForm.chkMatchMonth.Checked)
    End Sub

    <Fact>
    Public Sub Connect_ChecksTheObjectsAndFillsTheGrid()
        Dim objForm = OpenForm()
        ' The database starts empty, so the check after connecting finds none of the three
        ' objects, and the settings panel opens.
        Connect(objForm)
        Assert.Equal({"None", "None", "None"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
        Assert.True(objForm.panSetting.Visible)
        ' Exactly one message box appeared during the connect, and the timer closed it.
        Assert.Single(Dialogs)

        ' The three objects are created, and today's 300 MB snapshot of t_big is added. Then the
        ' test disconnects and connects again, so the labels and the grid are read afresh from the
        ' database.
        Click(objForm.cmd01)
        Click(objForm.cmd02)
        Click(objForm.cmd03)
        Sql("CREATE TABLE t_big (id int)")
        AddSnapshot(0, "t_big", 300)
        Click(objForm.cmdDisConnect)
        Click(objForm.cmdPostgreSQLConnect)
        Assert.Equal({"OK", "OK", "OK"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
        Assert.False(objForm.panPostgreSQL.Enabled)
        ' In table mode, column 2 holds the table name, the same column that GridRow reads when
        ' chkModeIndex is off.
        Assert.Equal("t_big", objForm.objGrid(2, 0).Value)
        ' The count box keeps a trailing space after the number, here and in every count assert
        ' below.
        Assert.Equal("1 ", objForm.txtRowsCount.Text)
    End Sub

    <Fact>
    Public Sub ConnectMistakes_AreLoggedAndConnectNothing()
        Dim objForm = OpenForm()
        ' An empty host and then "localhost" each stop before any connection is made. The second
        ' one fails because the host must be written as an IP address. Each mistake logs one ERROR
        ' line and shows one message box.
        Connect(objForm, "")
        Connect(objForm, "localhost")
        Assert.Equal({"     [ERROR] : Host Name.が未設定です.", "     [ERROR] : Host Name.がIPAddressとして正しくありません."}, LogLines(objForm))
        Assert.Equal(2, Dialogs.Count)
        Assert.False(objForm.panTableInfo.Enabled)
        Assert.True(objForm.panPostgreSQL.Enabled)

        ' lstLog is drawn by its owner: each entry's text must reach the screen on its own row,
        ' and a dated entry's message too, right of the date and time.
        Connect(objForm)
        Dim objList = objForm.lstLog
        ' Finds the entry that a successful connect writes. It carries the date and time before
        ' its message.
        Dim intDated = LogLines(objForm).FindIndex(Function(s) s.EndsWith("PostgreSQL.に接続しました."))
        ' Measures the width of the entry's first 22 characters, the date and time, so that the
        ' scan of that row starts to the right of them and covers only the message.
        Dim intDateWidth = TextRenderer.MeasureText(LogLines(objForm)(intDated).Substring(0, 22), objList.Font).Width
        Using objBitmap As New Bitmap(objList.Width, objList.Height)
            objList.DrawToBitmap(objBitmap, New Rectangle(Point.Empty, objList.Size))
            ' Row 0 is the undated error entry from the empty host, so its scan starts 2 pixels
            ' in. The other row scanned is the dated connect entry.
            For Each intRow In {0, intDated}
                Dim objRow = objList.GetItemRectangle(intRow)
                Dim objColors As New HashSet(Of Integer)
                ' The row's middle line of pixels is sampled. More than two distinct colours is
                ' taken as text drawn there, since an unpainted row shows only its background.
                For intX = objRow.Left + If(intRow = 0, 2, intDateWidth) To objRow.Right - 3
                    objColors.Add(objBitmap.GetPixel(intX, objRow.Top + objRow.Height \ 2).ToArgb())
                Next
                Assert.True(objColors.Count > 2, "the log entry " & intRow & " is not drawn")
            Next
        End Using
    End Sub


    <Fact>
    Public Sub Clear_EmptiesTheBoxesAndResetsThePort()
        ' Clear empties four boxes, but it puts the port back to 5432 rather than leaving it
        ' empty.
        Dim objForm = OpenForm()
        objForm.txtNpgSQLHostName.Text = Host
        objForm.txtNpgSQLPort.Text = "6543"
        objForm.txtNpgSQLUserName.Text = User
        objForm.txtNpgSQLPassword.Text = "x"
        objForm.txtNpgSQLDbName.Text = DbName
        Click(objForm.cmdPostgreSQLClear)
        Assert.Equal({"", "5432", "", "", ""}, {objForm.txtNpgSQLHostName.Text, objForm.txtNpgSQLPort.Text,
                     objForm.txtNpgSQLUserName.Text, objForm.txtNpgSQLPassword.Text, objForm.txtNpgSQLDbName.Text})
    End Sub

    <Fact>
    Public Sub SavedConnections_AreListedAndConnectOnDoubleClick()
        Dim objForm = OpenForm()
        ' A successful connect saves the connection. The boxes are then cleared, so the later
        ' asserts show that the values come from the saved list.
        ConnectAndCreateObjects(objForm)
        Click(objForm.cmdDisConnect)
        Click(objForm.cmdPostgreSQLClear)
        Click(objForm.cmdPostgreSQLOpenDBlist)
        Assert.True(objForm.lstDbList.Visible)
        Dim strEntry As String = objForm.lstDbList.Items.Cast(Of String).Single()
        ' A saved entry is a tab-separated line: host, database, user, password, port. Each field
        ' may be padded, so every field is trimmed before comparing.
        Assert.Equal({Host, DbName, User, Password, Port}, strEntry.Split(vbTab).Select(Function(f) f.Trim()))

        objForm.lstDbList.SelectedIndex = 0
        ' No mouse is available, so the protected OnDoubleClick is raised on the selected entry.
        ' It fills the boxes, hides the list and connects.
        Raise(objForm.lstDbList, "OnDoubleClick", EventArgs.Empty)
        Assert.Equal(DbName, objForm.txtNpgSQLDbName.Text)
        Assert.Equal(Password, objForm.txtNpgSQLPassword.Text)
        Assert.False(objForm.lstDbList.Visible)
        Assert.False(objForm.panPostgreSQL.Enabled)
        Assert.Equal("OK", objForm.lbl01.Text)
    End Sub

    <Fact>
    Public Sub SettingsPanel_CreatesTheHistoryTablesAndTheFunction()
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        Assert.Equal({"OK", "OK", "OK"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
        ' pg_tables stores the unquoted names in lower case. count(*) returns a bigint, hence 2L
        ' and 1L.
        Assert.Equal(2L, Sql("SELECT count(*) FROM pg_tables WHERE tablename IN ('_his_index_size', '_his_pg_stat_all_tables')"))
        Assert.Equal(1L, Sql("SELECT count(*) FROM pg_proc WHERE proname = 'func_his_index_size'"))
        ' Cleared so that the count below covers only the second click.
        Dialogs.Clear()

        ' A second click on cmd01, while its object exists, sets its label back to None and shows
        ' one message box.
        Click(objForm.cmd01)
        Assert.Equal("None", objForm.lbl01.Text)
        Assert.Single(Dialogs)
    End Sub

    <Fact>
    Public Sub SettingsPanel_WritesTheTaskBatchFiles()
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        ' The task files are named after the user and the database. With user postgres and
        ' database lorvitia_abc, the suffix is "_postgres-lorvitia_abc.bat", and the files read
        ' here add ".txt" to it.
        Dim strSuffix As String = "_" & User & "-" & DbName & ".bat"
        Click(objForm.cmd04)
        Click(objForm.cmd05)
        Assert.Equal({"OK", "OK"}, {objForm.lbl04.Text, objForm.lbl05.Text})
        Assert.Contains("-c ""Select func_HIS_INDEX_SIZE();""", ReadAppFile("_batTask_HisIndexSize" & strSuffix & ".txt"))
        Assert.Contains("-f .\_SQLInSert_HIS_PG_STAT_ALL_TABLES.sql", ReadAppFile("_batTask_HisPGStat" & strSuffix & ".txt"))

        ' The table is created after the files were written. Running the SQL file as the batch
        ' file runs it must record t_data under today's date.
        Sql("CREATE TABLE t_data (id int)")
        Dim strBat = ReadAppFile("_batTask_HisPGStat" & strSuffix & ".txt")
        Assert.DoesNotContain(Password, strBat)
        ' RunPsql removes PGPASSWORD and passes -w, so this exit code of 0 depends on the password
        ' file that the batch file names.
        Assert.Equal(0, RunPsql(strBat, "-f", Path.Combine(AppPath, "_SQLInSert_HIS_PG_STAT_ALL_TABLES.sql")))
        Assert.Equal(1L, Sql("SELECT count(*) FROM _his_pg_stat_all_tables WHERE his_ymd = current_date AND table_name = 't_data'"))

        ' A .bat of the same name is already there: the task file is not written again.
        File.Delete(Path.Combine(AppPath, "_batTask_HisIndexSize" & strSuffix & ".txt"))
        File.WriteAllText(Path.Combine(AppPath, "_batTask_HisIndexSize" & strSuffix), "")
        Dialogs.Clear()
        Click(objForm.cmd04)
        Assert.Single(Dialogs)
        Assert.False(File.Exists(Path.Combine(AppPath, "_batTask_HisIndexSize" & strSuffix & ".txt")))
    End Sub

    <Fact>
    Public Sub TableView_ShowsTheNewestSnapshotAgainstThePrevious()
        Dim objForm = OpenTableView()
        ' The three rows are t_grow (100 to 250 MB), t_small (10 to 20 MB) and the partition (0 to
        ' 500 MB). Only t_grow starts checked: its growth of 150 passes the threshold, and
        ' t_small's 10 does not.
        Assert.Equal("3 ", objForm.txtRowsCount.Text)
        Assert.Equal("1 ", objForm.txtCheckNum.Text)
        Dim objGrow = GridRow(objForm, "t_grow")
        ' Cells 1, 5, 6 and 7 hold the date of the newest snapshot, its size, the previous size
        ' and the growth, all in MB: 250 − 100 = 150.
        Assert.Equal({"✓", Now.ToString("yyyy/MM/dd"), 250.0, 100.0, 150.0},
                     {objGrow.Cells(0).Value, objGrow.Cells(1).Value, objGrow.Cells(5).Value, objGrow.Cells(6).Value, objGrow.Cells(7).Value})
        Dim objSmall = GridRow(objForm, "t_small")
        Assert.Equal("", objSmall.Cells(0).Value)
        Dim objPartition = GridRow(objForm, CurrentPartition)
        ' The partition grew by 500 MB but is marked "-", not checked.
        Assert.Equal("-", objPartition.Cells(0).Value)
        ' Cell 4 holds the partition's yyyyMM01 suffix, taken from its name.
        Assert.Equal(Now.ToString("yyyyMM") & "01", objPartition.Cells(4).Value)

        ' A table that no longer exists is marked "-" too.
        Sql("DROP TABLE t_grow")
        ' The history still has t_grow's rows, so its row stays in the grid, but it is marked "-"
        ' and no longer counts as checked.
        Click(objForm.cmdSearch)
        Assert.Equal("-", GridRow(objForm, "t_grow").Cells(0).Value)
        Assert.Equal("0 ", objForm.txtCheckNum.Text)
    End Sub

    <Fact>
    Public Sub IndexView_ShowsTheNewestIndexSizesAgainstThePrevious()
        Dim objForm = OpenIndexView()
        ' Only the growth of t_idx_pkey to 200 MB leads to a check. gone_idx has rows in the
        ' history but no longer exists.
        Assert.Equal("4 ", objForm.txtRowsCount.Text)
        Assert.Equal("1 ", objForm.txtCheckNum.Text)
        Dim objIndex = GridRow(objForm, "t_idx_pkey")
        Assert.Equal({"✓", "t_idx", 200.0}, {objIndex.Cells(0).Value, objIndex.Cells(2).Value, objIndex.Cells(5).Value})
        ' Column 3, the index name, is shown in index mode. GridRow reads that column when
        ' chkModeIndex is on.
        Assert.True(objForm.objGrid.Columns(3).Visible)
        Assert.Equal("-", GridRow(objForm, "gone_idx").Cells(0).Value)
    End Sub

    <Fact>
    Public Sub CheckMarks_ToggleAndFollowTheButtons()
        Dim objForm = OpenTableView()
        Dim intSmall = GridRow(objForm, "t_small").Index
        ClickCheckCell(objForm, intSmall)
        ' A click on the check cell toggles the mark between "✓" and "" and moves the count up or
        ' down by one.
        Assert.Equal("✓", objForm.objGrid(0, intSmall).Value)
        Assert.Equal("2 ", objForm.txtCheckNum.Text)
        ClickCheckCell(objForm, intSmall)
        Assert.Equal("", objForm.objGrid(0, intSmall).Value)
        Assert.Equal("1 ", objForm.txtCheckNum.Text)
        ClickCheckCell(objForm, GridRow(objForm, CurrentPartition).Index)
        ' A row marked "-" ignores the click, and the count stays the same.
        Assert.Equal("1 ", objForm.txtCheckNum.Text)

        objForm.chkAll_VACUUM.Checked = True
        ' chkAll_VACUUM checks every row that can be checked and leaves the "-" row as it is.
        Assert.Equal({"✓", "✓", "-"}, {"t_grow", "t_small", CurrentPartition}.Select(Function(t) GridRow(objForm, t).Cells(0).Value))
        Assert.Equal("2 ", objForm.txtCheckNum.Text)
        Click(objForm.cmdUnCheckAll)
        Assert.Equal("", GridRow(objForm, "t_small").Cells(0).Value)
        ' cmdUnCheckAll clears t_small, but the count stays at 1. The partition cannot be checked,
        ' so t_grow's check must still be there.
        Assert.Equal("1 ", objForm.txtCheckNum.Text)

        ' The counter is read back with its thousands separator.
        objForm.txtCheckNum.Text = (1234).ToString("#,0") & " "
        ClickCheckCell(objForm, intSmall)
        Assert.Equal("1235 ", objForm.txtCheckNum.Text)
    End Sub

    <Fact>
    Public Sub VacuumBatchFile_HasALineForEachCheckedTable()
        Dim objForm = OpenTableView()
        ' t_grow starts checked and t_small is checked here, so two VACUUM lines are expected.
        ClickCheckCell(objForm, GridRow(objForm, "t_small").Index)
        Click(objForm.cmdCreateBATfileVACUUM)
        Dim strBat = ReadAppFile("_batVACUUM_Start.bat")
        Assert.Contains("-c ""VACUUM t_grow""", strBat)
        Assert.Contains("-c ""VACUUM t_small""", strBat)
        ' A closing quote right after the partition name would mean a VACUUM line for it, so none
        ' may exist.
        Assert.DoesNotContain(CurrentPartition & """", strBat)
        Assert.Contains("SET DB_NAME=" & DbName, strBat)
        Assert.DoesNotContain(Password, strBat)

        ' chkPara adds (VERBOSE, ANALYZE) to each command, and chkAddDbName adds the database name
        ' to the file name.
        objForm.chkPara.Checked = True
        objForm.chkAddDbName.Checked = True
        Click(objForm.cmdCreateBATfileVACUUM)
        Assert.Contains("-c ""VACUUM (VERBOSE, ANALYZE) t_grow""", ReadAppFile("_batVACUUM_Start_" & DbName & ".bat"))

        Click(objForm.cmdUnCheckAll)
        ' t_grow is still checked after cmdUnCheckAll, so this click clears it and no table is
        ' left. The file then holds only the ECHO line, and one message box appears.
        ClickCheckCell(objForm, GridRow(objForm, "t_grow").Index)
        Dialogs.Clear()
        Click(objForm.cmdCreateBATfileVACUUM)
        strBat = ReadAppFile("_batVACUUM_Start_" & DbName & ".bat")
        Assert.DoesNotContain("-c ""VACUUM", strBat)
        Assert.Contains("ECHO VACUUM.対象のテーブルはありませんでした.", strBat)
        Assert.Single(Dialogs)
    End Sub

    <Fact>
    Public Sub ReindexBatchFile_HasALineForEachCheckedIndex()
        Dim objForm = OpenIndexView()
        ' t_idx_pkey starts checked. gone_idx no longer exists, so it gets no REINDEX line.
        Click(objForm.cmdCreateBATfileINDEX)
        Dim strBat = ReadAppFile("_batReINDEX_Start.bat")
        Assert.Contains("-c ""REINDEX INDEX t_idx_pkey""", strBat)
        Assert.DoesNotContain("gone_idx""", strBat)
        ' The password stays out of the batch file; psql finds it in the file that it names.
        Assert.DoesNotContain(Password, strBat)
        ' The arguments are joined into one command line, so the -c statement is wrapped in quotes
        ' to stay a single argument.
        Assert.Equal(0, RunPsql(strBat, "-c", """REINDEX INDEX t_idx_pkey"""))
    End Sub

    <Fact>
    Public Sub AppBatchFiles_CallTheProgramThenItsBatchFile()
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        Click(objForm.cmdAppBatVACUUM)
        Dim strBat = ReadAppFile("_batVACUUM_CreateBatFile.bat")
        ' The paths are quoted, for a program folder with spaces in its name.
        Assert.Contains("CALL ""%PATH_APP%\lorviTia.exe"" /S:AUTO /H:%HOST_NAME% /D:%DB_NAME% /MODE:VACCUM", strBat)
        Assert.Contains("CALL ""%PATH_APP%\_batVACUUM_Start.bat""", strBat)
        Assert.DoesNotContain(Password, strBat)
        Assert.Contains("SET PATH_APP=" & AppPath, strBat)

        ' The REINDEX batch file is written from index mode, after Pump lets the mode change take
        ' effect.
        objForm.chkModeIndex.Checked = True
        Pump()
        Click(objForm.cmdAppBatINDEX)
        strBat = ReadAppFile("_batReINDEX_CreateBatFile.bat")
        Assert.Contains("CALL ""%PATH_APP%\lorviTia.exe"" /S:AUTO /H:%HOST_NAME% /D:%DB_NAME% /MODE:REINDEX", strBat)
        Assert.Contains("CALL ""%PATH_APP%\_batReINDEX_Start.bat""", strBat)
        Assert.DoesNotContain(Password, strBat)
    End Sub

    <Fact>
    Public Sub UnattendedRun_WritesTheBatchFileForASavedConnection()
        Dim objForm = OpenTableView()
        ' Closing stores the saved connection. The program then runs as a separate process and
        ' writes the batch file from the history without the form.
        objForm.Close()
        Pump()
        RunProgram("/S:AUTO", "/H:" & Host, "/D:" & DbName, "/MODE:VACCUM")
        Assert.Contains("-c ""VACUUM t_grow""", ReadAppFile("_batVACUUM_Start.bat"))

        File.Delete(Path.Combine(AppPath, "_batVACUUM_Start.bat"))
        ' A host that no saved connection matches writes no batch file. It only logs that the
        ' parameters were invalid.
        RunProgram("/S:AUTO", "/H:unknown-host", "/D:" & DbName, "/MODE:VACCUM")
        Assert.False(File.Exists(Path.Combine(AppPath, "_batVACUUM_Start.bat")))
        ' The log files are ordered by name and the last one is read, which assumes that their
        ' names sort in time order.
        Dim strLog = Directory.GetFiles(Path.Combine(AppPath, "log")).OrderBy(Function(f) f).Last()
        Assert.Contains("パラメートは無効でした.", File.ReadAllText(strLog, ShiftJis))
    End Sub

    <Fact>
    Public Sub Disconnect_ReopensTheConnectionPanelAndKeepsTheTaskLabels()
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        Click(objForm.cmd04)
        Click(objForm.cmdDisConnect)
        Assert.True(objForm.panPostgreSQL.Enabled)
        Assert.False(objForm.panTableInfo.Enabled)
        Assert.Equal("", objForm.txtCheckUserDB.Text)
        ' Task labels are kept per user and database in their own ini file, so disconnecting does
        ' not lose them.
        Assert.Contains("LBL04:OK", File.ReadAllText(Path.Combine(AppPath, "Setting", "UserDbSetting_" & User & "-" & DbName & ".ini")))

        Click(objForm.cmdPostgreSQLConnect)
        ' After reconnecting, lbl04 comes back as OK from the file. cmd05 was never clicked, so
        ' lbl05 shows "-".
        Assert.Equal({"OK", "-"}, {objForm.lbl04.Text, objForm.lbl05.Text})
    End Sub

    <Fact>
    Public Sub Close_WritesTheSettingsAndTheLog()
        Dim objForm = OpenForm()
        ' The failed connect leaves an ERROR line, which must appear in the log file that cmdClose
        ' writes.
        Connect(objForm, "")
        Click(objForm.cmdClose)
        Assert.True(objForm.IsDisposed)
        ' cmdClose disposes the form and writes three settings files, the database list and
        ' exactly one Shift-JIS log file.
        For Each strName In {"lorviTia_frmMain_FormSetting.ini", "lorviTia_frmMain_Setting.ini", "lorviTia_frmMain_ControlSetting.ini"}
            Assert.True(File.Exists(Path.Combine(AppPath, "Setting", strName)), strName)
        Next
        Assert.True(File.Exists(DbListFile))
        Dim strLog = Directory.GetFiles(Path.Combine(AppPath, "log")).Single()
        Assert.Contains("[ERROR] : Host Name.が未設定です.", File.ReadAllText(strLog, ShiftJis))
    End Sub

    <Fact>
    Public Sub OpenFolder_HandsTheProgramsFolderToExplorer()
        ' stubs/explorer.exe, on PATH in tests/run.sh, records each path it is given in EXPLORER_LOG.
        Dim strRecord = Environment.GetEnvironmentVariable("EXPLORER_LOG")
        ' Deleted first, so the wait below sees only what this click records.
        File.Delete(strRecord)
        Dim objForm = OpenForm()
        Click(objForm.cmdOpenFolder)
        ' The stub runs as a separate process, so the test waits up to 10 seconds until the record
        ' ends with a newline, which shows that it finished writing.
        Threading.SpinWait.SpinUntil(Function() File.Exists(strRecord) AndAlso File.ReadAllText(strRecord).EndsWith(vbLf), 10000)
        Assert.Equal({AppPath}, File.ReadAllLines(strRecord))
    End Sub

End Class
