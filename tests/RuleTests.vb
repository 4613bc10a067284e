Imports System.IO
Imports Npgsql

''' <summary>The rules and error paths that the jobs rest on, related cases grouped.</summary>
Public Class RuleTests
    Inherits FormTestBase

    <Fact>
    Public Sub ConnectInputChecks_StopAtTheFirstMissingOrWrongValue()
        Dim objForm = OpenForm()
        ' Each case starts from a complete, valid set of boxes and breaks one box. The port must
        ' be a number from 0 to 65535, so 100000 and -1 both fail.
        Dim objCases As New List(Of (strBox As String, strValue As String, strMessage As String)) From {
            ("txtNpgSQLPort", "100000", "Port.が正しくありません."),
            ("txtNpgSQLPort", "-1", "Port.が正しくありません."),
            ("txtNpgSQLDbName", "", "DB Name.が未設定です."),
            ("txtNpgSQLUserName", "", "User Name.が未設定です."),
            ("txtNpgSQLPassword", "", "Password.が未設定です.")}
        For Each objCase In objCases
            ' The log is cleared for each case, so Single() sees only the first error that this
            ' connect logs.
            objForm.lstLog.Items.Clear()
            objForm.txtNpgSQLHostName.Text = Host
            objForm.txtNpgSQLPort.Text = Port
            objForm.txtNpgSQLUserName.Text = User
            objForm.txtNpgSQLPassword.Text = Password
            objForm.txtNpgSQLDbName.Text = DbName
            ' The box is looked up by name among panPostgreSQL's controls.
            objForm.panPostgreSQL.Controls(objCase.strBox).Text = objCase.strValue
            Click(objForm.cmdPostgreSQLConnect)
            Assert.Equal("     [ERROR] : " & objCase.strMessage, LogLines(objForm).Single())
            Assert.False(objForm.panTableInfo.Enabled)
        Next

        ' A wrong password passes the input check; the connection fails and the settings panel opens.
        Dialogs.Clear()
        objForm.txtNpgSQLPassword.Text = "wrong"
        Click(objForm.cmdPostgreSQLConnect)
        ' A wrong password shows two message boxes, and the object labels stay at "-" because the
        ' check could not run.
        Assert.Equal(2, Dialogs.Count)
        Assert.True(objForm.panSetting.Visible)
        Assert.Equal({"-", "-", "-"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
    End Sub

    <Fact>
    Public Sub SavedThresholds_AreClampedWhenTheyLoad()
        Dim objForm = OpenForm()
        ' Closing once creates the settings file. It is then overwritten with values out of range.
        objForm.Close()
        Dim strFile As String = Path.Combine(AppPath, "Setting", "lorviTia_frmMain_ControlSetting.ini")
        File.WriteAllLines(strFile, {"VACUUM_NUM:50", "INDEX_NUM:3"})
        objForm = OpenForm()
        ' Saved values are clamped into range when they load: 50 becomes 100 and 3 becomes 10, and
        ' on the other side 12000 becomes 9999.
        Assert.Equal({"100", "10"}, {objForm.txtVACUUM_Num.Text, objForm.txtINDEX_Num.Text})
        objForm.Close()
        File.WriteAllLines(strFile, {"VACUUM_NUM:12000", "INDEX_NUM:12000"})
        objForm = OpenForm()
        Assert.Equal({"9999", "9999"}, {objForm.txtVACUUM_Num.Text, objForm.txtINDEX_Num.Text})
    End Sub

    <Fact>
    Public Sub TemporaryTableCopy_TakesTheColumnsWithTheirTypes()
        Sql("CREATE TABLE t_types (id integer NOT NULL, s smallint, r real, d double precision, b bigint, n numeric(11,2), v varchar(10))")
        Using objConn = OpenConnection(DbName)
            Dim strAddNm As String = ""
            Dim objLogs As New List(Of String)
            ' strAddNm is read after the call as the suffix of the copy's name, and objLogs
            ' collects the call's log lines.
            Assert.Equal(basComm.eRetCode.ok, basPostgreSQL.pNPG_TEMPORARYTableCreate(objConn, "public", "t_types", "id", strAddNm, objLogs))
            ' A temporary table exists only in its own session, so the same connection is queried.
            ' format_type keeps modifiers such as (11,2) and (10), and attnum > 0 skips the system
            ' columns.
            Using objCmd As New NpgsqlCommand("SELECT string_agg(format_type(atttypid, atttypmod), ',' ORDER BY attnum) FROM pg_attribute" &
                                              " WHERE attrelid = @p0::regclass AND attnum > 0", objConn)
                objCmd.Parameters.AddWithValue("p0", "temp_t_types" & strAddNm)
                Assert.Equal("integer,smallint,real,double precision,bigint,numeric(11,2),character varying(10)", objCmd.ExecuteScalar())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DebugMode_WritesTheGridReadsSqlToTheLogFolder()
        ' The variable is set only while the form does its work. Finally clears it, so that later
        ' tests in this process do not see it.
        Environment.SetEnvironmentVariable("LORVITIA_DEBUG", "1")
        Try
            Dim objForm = OpenForm()
            ConnectAndCreateObjects(objForm)
            Click(objForm.cmdSearch)
            objForm.chkModeIndex.Checked = True
            Pump()
        Finally
            Environment.SetEnvironmentVariable("LORVITIA_DEBUG", Nothing)
        End Try
        ' Each query that fills the grid writes one SQL file with its own prefix: one file for the
        ' table view and one for the index view.
        Dim strFiles = Directory.GetFiles(Path.Combine(AppPath, "log")).Select(Function(f) Path.GetFileName(f))
        Assert.Contains(strFiles, Function(f) f.StartsWith("SQL_frmMain_NPGGet_HIS_PG_STAT_ALL_TABLES_"))
        Assert.Contains(strFiles, Function(f) f.StartsWith("SQL_frmMain_NPGGet__HIS_INDEX_SIZE_"))
    End Sub

End Class
