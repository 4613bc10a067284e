Imports System.IO
Imports System.Text
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the throwaway PostgreSQL that tests/run.sh starts on 127.0.0.1, a
''' database of each test's own, frmMain made and shown as the program makes it, a timer that
''' closes the program's message boxes, and the removal of the files that the program writes.
''' </summary>
Public MustInherit Class FormTestBase
    Implements IDisposable

    Protected Const Host As String = "127.0.0.1"
    Protected Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("LORVITIA_TEST_PORT"), "5432")
    Protected Shared ReadOnly User As String = If(Environment.GetEnvironmentVariable("LORVITIA_TEST_USER"), "postgres")
    Protected Shared ReadOnly Password As String = If(Environment.GetEnvironmentVariable("LORVITIA_TEST_PASSWORD"), "")
    Protected Shared ReadOnly AppPath As String = basFile.pGetAppPath()
    Protected Shared ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("Shift-JIS")
    Protected ReadOnly DbName As String = "lorvitia_" & Guid.NewGuid().ToString("N").Substring(0, 12)
    ''' <summary>The captions of the message boxes that the timer closed.</summary>
    Protected ReadOnly Dialogs As New List(Of String)
    Private ReadOnly mForms As New List(Of frmMain)
    Private WithEvents mTimer As Timer

    Protected Sub New()
        CleanFiles()
        Sql("postgres", "CREATE DATABASE " & DbName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each objForm In mForms
            objForm.Dispose()
        Next
        mTimer?.Dispose()
        NpgsqlConnection.ClearAllPools()
        Sql("postgres", "DROP DATABASE " & DbName & " WITH (FORCE)")
        CleanFiles()
    End Sub

    Private Shared Sub CleanFiles()
        For Each strFolder In {"Setting", "log"}
            If Directory.Exists(Path.Combine(AppPath, strFolder)) Then Directory.Delete(Path.Combine(AppPath, strFolder), True)
        Next
        For Each strPattern In {"_bat*", "_SQL*"}
            For Each strFile In Directory.GetFiles(AppPath, strPattern)
                File.Delete(strFile)
            Next
        Next
        File.Delete(DbListFile)
    End Sub

    Protected Shared ReadOnly Property DbListFile As String
        Get
            Return Path.Combine(basPostgreSQL.pGetFolderSettingPostgreSQL(), basPostgreSQL.pFILE_DB_LIST)
        End Get
    End Property

    ''' <summary>An open connection to the database.</summary>
    Protected Shared Function OpenConnection(strDb As String) As NpgsqlConnection
        Dim objBuilder As New NpgsqlConnectionStringBuilder With {
            .Host = Host, .Port = CInt(Port), .Username = User, .Password = Password, .Database = strDb, .Pooling = False}
        Dim objConn As New NpgsqlConnection(objBuilder.ConnectionString)
        objConn.Open()
        Return objConn
    End Function

    ''' <summary>Runs one statement on the database and gives the first value it returns.</summary>
    Protected Shared Function Sql(strDb As String, strSql As String, ParamArray objValues() As Object) As Object
        Using objConn = OpenConnection(strDb)
            Using objCmd As New NpgsqlCommand(strSql, objConn)
                For intNum = 0 To objValues.Length - 1
                    objCmd.Parameters.AddWithValue("p" & intNum, objValues(intNum))
                Next
                Return objCmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Protected Function Sql(strSql As String, ParamArray objValues() As Object) As Object
        Return Sql(DbName, strSql, objValues)
    End Function

    ''' <summary>frmMain, made and shown as the program makes it.</summary>
    Protected Function OpenForm() As frmMain
        If mTimer Is Nothing Then
            mTimer = New Timer With {.Interval = 100}
            mTimer.Start()
        End If
        Dim objForm As New frmMain()
        mForms.Add(objForm)
        objForm.Show()
        Pump()
        Return objForm
    End Function

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
        For Each objForm In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf objForm IsNot frmMain AndAlso objForm.Visible Then
                Dialogs.Add(objForm.Text)
                objForm.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Protected Shared Sub Pump()
        For intNum = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Protected Shared Sub Click(objButton As Button)
        objButton.PerformClick()
        Pump()
    End Sub

    ''' <summary>Types a connection into the boxes, and clicks 接続.</summary>
    Protected Sub Connect(objForm As frmMain, Optional strHost As String = Host)
        objForm.txtNpgSQLHostName.Text = strHost
        objForm.txtNpgSQLPort.Text = Port
        objForm.txtNpgSQLUserName.Text = User
        objForm.txtNpgSQLPassword.Text = Password
        objForm.txtNpgSQLDbName.Text = DbName
        Click(objForm.cmdPostgreSQLConnect)
    End Sub

    ''' <summary>Connects to the empty database and creates the three objects through 作成.</summary>
    Protected Sub ConnectAndCreateObjects(objForm As frmMain)
        Connect(objForm)
        Click(objForm.cmd01)
        Click(objForm.cmd02)
        Click(objForm.cmd03)
    End Sub

    ''' <summary>Records a snapshot row of a table in _HIS_PG_STAT_ALL_TABLES, intDaysAgo days back.</summary>
    Protected Sub AddSnapshot(intDaysAgo As Integer, strTable As String, dblMegaBytes As Double)
        Sql("INSERT INTO _his_pg_stat_all_tables (his_ymd, relid, schemaname, table_name, n_live_tup, total_size)" &
            " VALUES (current_date - @p0, @p1::regclass::oid, 'public', @p1, 0, @p2)",
            intDaysAgo, strTable, CLng(dblMegaBytes * 1048576))
    End Sub

    ''' <summary>Raises a control's protected event method, as a click of the mouse would.</summary>
    Protected Shared Sub Raise(objControl As Control, strMethod As String, objArgs As EventArgs)
        objControl.GetType().GetMethod(strMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                       Nothing, {objArgs.GetType()}, Nothing).Invoke(objControl, {objArgs})
        Pump()
    End Sub

    Protected Shared Sub ClickCheckCell(objForm As frmMain, intRow As Integer)
        objForm.objGrid.CurrentCell = objForm.objGrid(0, intRow)
        Raise(objForm.objGrid, "OnCellClick", New DataGridViewCellEventArgs(0, intRow))
    End Sub

    ''' <summary>The grid's row of a table, or of an index in index mode.</summary>
    Protected Shared Function GridRow(objForm As frmMain, strName As String) As DataGridViewRow
        Return objForm.objGrid.Rows.Cast(Of DataGridViewRow).Single(
            Function(r) strName.Equals(r.Cells(If(objForm.chkModeIndex.Checked, 3, 2)).Value))
    End Function

    ''' <summary>
    ''' Makes the history of the table view: t_grow grew 150 MB, t_small 10 MB, and the partition
    ''' of the current month of plog 500 MB, from yesterday to today; then connects.
    ''' </summary>
    Protected Function OpenTableView() As frmMain
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        Sql("CREATE TABLE t_grow (id int); CREATE TABLE t_small (id int);" &
            " CREATE TABLE plog (d date) PARTITION BY RANGE (d);" &
            " CREATE TABLE " & CurrentPartition & " PARTITION OF plog FOR VALUES FROM (MINVALUE) TO (MAXVALUE)")
        AddSnapshot(1, "t_grow", 100)
        AddSnapshot(0, "t_grow", 250)
        AddSnapshot(1, "t_small", 10)
        AddSnapshot(0, "t_small", 20)
        AddSnapshot(1, CurrentPartition, 0)
        AddSnapshot(0, CurrentPartition, 500)
        Click(objForm.cmdSearch)
        Return objForm
    End Function

    ''' <summary>
    ''' Makes the history of the index view: func_HIS_INDEX_SIZE() ran yesterday and today,
    ''' t_idx_pkey grew to 200 MB, and gone_idx no longer exists; then shows MODE : REINDEX.
    ''' </summary>
    Protected Function OpenIndexView() As frmMain
        Dim objForm = OpenForm()
        ConnectAndCreateObjects(objForm)
        Sql("CREATE TABLE t_idx (id int PRIMARY KEY)")
        Sql("SELECT func_HIS_INDEX_SIZE()")
        Sql("UPDATE _his_index_size SET his_ymd = current_date - 1")
        Sql("SELECT func_HIS_INDEX_SIZE()")
        Sql("UPDATE _his_index_size SET size_bytes = @p0 WHERE his_ymd = current_date AND index_name = 't_idx_pkey'", 200L * 1048576)
        Sql("INSERT INTO _his_index_size VALUES (current_date - 1, 't_idx', 'gone_idx', 0), (current_date, 't_idx', 'gone_idx', 0)")
        objForm.chkModeIndex.Checked = True
        Pump()
        Return objForm
    End Function

    ''' <summary>Runs lorviTia.exe with the arguments, as Windows or Mono starts it, until it closes.</summary>
    Protected Shared Sub RunProgram(ParamArray strArgs() As String)
        Dim strExe As String = Path.Combine(AppPath, "lorviTia.exe")
        Dim objStart = If(Type.GetType("Mono.Runtime") Is Nothing,
                          New ProcessStartInfo(strExe, String.Join(" ", strArgs)),
                          New ProcessStartInfo("mono", """" & strExe & """ " & String.Join(" ", strArgs)))
        objStart.UseShellExecute = False
        Using objProcess = Process.Start(objStart)
            Assert.True(objProcess.WaitForExit(60000), "lorviTia.exe did not close")
        End Using
    End Sub

    Protected Shared ReadOnly Property CurrentPartition As String
        Get
            Return "plog_" & Now.ToString("yyyyMM") & "01"
        End Get
    End Property

    Protected Shared Function LogLines(objForm As frmMain) As List(Of String)
        Return objForm.lstLog.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
    End Function

    ''' <summary>
    ''' Runs psql on the test database as the batch file runs it: with no password but the one in
    ''' the password file that the batch file names in SET PGPASSFILE=. Gives psql's exit code.
    ''' </summary>
    Protected Function RunPsql(strBat As String, ParamArray strArgs() As String) As Integer
        Dim strPassFile = RegularExpressions.Regex.Match(strBat, "SET PGPASSFILE=(.*)").Groups(1).Value.TrimEnd()
        ' psql on Linux reads a password file only when its owner alone may read it.
        Process.Start("chmod", "600 """ & strPassFile & """").WaitForExit()
        Dim objStart As New ProcessStartInfo("psql", String.Join(" ", {"-q", "-w", "-h", Host, "-p", Port, "-U", User, "-d", DbName}.Concat(strArgs))) With {
            .UseShellExecute = False}
        objStart.EnvironmentVariables.Remove("PGPASSWORD")
        objStart.EnvironmentVariables("PGPASSFILE") = strPassFile
        Using objProcess = Process.Start(objStart)
            objProcess.WaitForExit()
            Return objProcess.ExitCode
        End Using
    End Function

    Protected Shared Function ReadAppFile(strName As String) As String
        Return File.ReadAllText(Path.Combine(AppPath, strName), ShiftJis)
    End Function

End Class
