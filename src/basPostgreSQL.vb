' Provides PostgreSQL helpers for a Windows Forms program through Npgsql. The helpers read
' connection settings from a Shift-JIS text file, open connections, keep a list of saved
' connections for a list box, and query information_schema and the catalog for columns, tables,
' triggers, routines and view definitions. A common path is pGetDbConnectSetting filling a
' pinfDbSetting, then pNPGDbConnection opening the connection, then passing that open connection
' into the query helpers; none of them closes it. pNPGTableNmToFieldInfo feeds both
' pNPGCreateTEMPTableDDL, which turns a column list into CREATE TEMP TABLE text, and
' pNPGCheckTrigger, which compares a table's columns with its prefixed log table. Most functions
' start at eRetCode.failed, switch to ok only at the end of the success path, and report problems
' through ByRef log lists or message strings instead of rethrowing.
Imports System.ServiceProcess ' サービスプロセス制御
Imports System.Management  ' サービス情報制御
Imports System.IO ' ファイル操作
Imports System.Text ' 文字列操作
Imports System.Data.SqlClient

Imports Npgsql
''' <summary>
''' Module members are shared by the whole program, so the flags below hold state between calls from
''' any form.
''' </summary>
Module basPostgreSQL

    Public Const pMSG_TRIGGER As String = "@@TRIGGER@@"
    ''' <summary>
    ''' pNPGCheckTrigger treats these two column names as belonging only to log tables, so a log
    ''' table may have them without the main table reporting a mismatch.
    ''' </summary>
    Public Const pFD_LOG_YMD As String = "log_ymd"
    Public Const pFD_TG_MODE As String = "tg_mode"

    ''' <summary>
    ''' Saved-connection list file, kept in the folder from pGetFolderSettingPostgreSQL and read or
    ''' rewritten by pGetSaveFormDBListPostgreSQL.
    ''' </summary>
    Public Const pFILE_DB_LIST As String = "DbListPostgreSQL.ini"
    Public Const pSCHEMA_NM_PUBLIC As String = "public"

    ''' <summary>
    ''' Refreshed from pGetDebugMode at the start of pNPGDbConnection, pGetDbConnectSetting and
    ''' pNPGTableNmToFieldInfo; pNPGCreateTEMPTableDDL checks pbolDebugMode instead of this field.
    ''' </summary>
    Dim mbolDebugMode As Boolean = False
    ''' <summary>
    ''' Latched to True after the column query text has been dumped once, so in debug mode the dump
    ''' happens only on the first pNPGTableNmToFieldInfo call while the module is loaded.
    ''' </summary>
    Dim mbolSQLPut As Boolean = False
    ''' <summary>
    ''' Reset to False at the start of every pNPGDbConnection call and set to True only after Open
    ''' returns, so it reflects the last attempt only.
    ''' </summary>
    Public pbolNpgsqlConnectDB As Boolean = False
    '--　共通ENUM
    Public pINT_NUM_HOSTNAME As Integer = 0
    ''' <summary>
    ''' With pINT_NUM_HOSTNAME = 0 these are positions in a tab-split saved-connection line, in the
    ''' order rConnString builds it: host, database, user, password, port.
    ''' </summary>
    Public pINT_NUM_DBNAME As Integer = 1
    Public pINT_NUM_USERNAME As Integer = 2
    Public pINT_NUM_PASSWORD As Integer = 3
    Public pINT_NUM_PORT As Integer = 4
    Private mMSG_APP As String = ""


    ''' <summary>
    ''' PostgreSQL　の接続
    ''' </summary>
    ''' <param name="infDb">DB接続情報</param>
    ''' <param name="rNpgConn">接続したNpgsqlConnectionクラス</param>
    ''' <param name="rLog">接続ログ</param>
    ''' <param name="bolPutMsg">エラーメッセージを表示する</param>
    ''' <param name="rConnString">接続文字</param>
    ''' <returns>成否</returns>
    Public Function pNPGDbConnection(
            ByVal infDb As pinfDbSetting,
            ByRef rNpgConn As NpgsqlConnection, ByRef rLog As List(Of String),
            Optional ByVal bolPutMsg As Boolean = True,
            Optional ByRef rConnString As String = "") As eRetCode
        ' Stays failed on every exception path; only a successful Open reaches the ok assignment.
        pNPGDbConnection = eRetCode.failed
        Dim strMSG As String = ""
        Dim dsb As New NpgsqlConnectionStringBuilder 'NpgsqlConnectionStringBuilder クラスの作成
        ' A 100-space prefix placed before the password and the port in rConnString;
        ' pGetDbListBoxSelect trims each field, so the padding never reaches the text boxes.
        Dim spc As String = Space(100)
        pbolNpgsqlConnectDB = False

        mbolDebugMode = pGetDebugMode()

        ' The builder produces the connection string from separate properties, so Npgsql handles
        ' quoting of the values instead of plain string concatenation.
        With dsb
            .Host = infDb.strHostName
            .Database = infDb.strDBname
            .Username = infDb.strUserName
            .Password = infDb.strPassword
            .Port = infDb.lngPort
        End With

        'データベースへの接続を行う
        Try

            '接続の確立
            rNpgConn = New NpgsqlConnection(dsb.ConnectionString)
            ' Open can throw an NpgsqlException for server or login errors or another exception
            ' type; both are caught below, and rNpgConn keeps the unopened connection object in
            ' either case.
            rNpgConn.Open()
            pbolNpgsqlConnectDB = True

            pNPGDbConnection = eRetCode.ok

            ' rConnString is built only after a successful open and has exactly five tab-separated
            ' fields, the shape pGetDbListBoxSelect requires. Example: host padded to 15, tab,
            ' database, tab, user padded to 10, tab, 100 spaces and password, tab, 100 spaces and
            ' port.
            rConnString = pAddRightSpace(infDb.strHostName, 15)
            rConnString &= vbTab & infDb.strDBname
            rConnString &= vbTab & pAddRightSpace(infDb.strUserName, 10)
            rConnString &= vbTab & spc & infDb.strPassword
            rConnString &= vbTab & spc & infDb.lngPort.ToString()

            ' The log line carries host, database, user and port but leaves the password out,
            ' unlike rConnString.
            rLog.Add(pAddRightSpace(infDb.strHostName, 15) & vbTab & infDb.strDBname & vbTab & pAddRightSpace(infDb.strUserName, 10) & vbTab & infDb.lngPort.ToString())
            rLog.Add("PostgreSQL.に接続しました.")
            rLog.Add(infDb.strHostName & " : " & infDb.strDBname)
        Catch ex As NpgsqlException
            strMSG = "pNPGDbConnection.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            ' With bolPutMsg False no dialog appears; the message is still written to rLog either
            ' way.
            If bolPutMsg = False Then
            Else
                MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Line breaks are stripped so the error becomes a single log entry.
            rLog.Add(strMSG.Replace(vbCrLf, ""))
            rLog.Add(infDb.strHostName & " : " & infDb.strDBname)
        Catch ex As Exception
            strMSG = "pNPGDbConnection.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            If bolPutMsg = False Then
            Else
                MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            rLog.Add(strMSG.Replace(vbCrLf, ""))
            rLog.Add(infDb.strHostName & " : " & infDb.strDBname)
        End Try
    End Function
    ''' <summary>
    ''' PostgreSQL　の接続情報取得
    ''' </summary>
    ''' <param name="rInfDB">DB接続情報</param>
    ''' <param name="rLogs">ログ</param>
    ''' <returns>戻り値</returns>
    Public Function pGetDbConnectSetting(
        ByRef rInfDB As pinfDbSetting, ByRef rLogs As List(Of String)) As eRetCode
        pGetDbConnectSetting = eRetCode.failed
        ' Calling this also creates the settings folder when it is missing, so the template write
        ' below has somewhere to go.
        Dim strFolderSetting As String = pGetFolderSettingPostgreSQL()
        Dim sFileName As String = "DbSetting.txt"
        Dim strMSG As String = ""
        Dim fPath As String = ""
        Dim sr As StreamReader = Nothing
        Dim sw As StreamWriter = Nothing
        Dim sIN As String = ""
        Dim intPos As Integer = 0
        Dim strKey As String = ""
        Dim strVal As String = ""
        Dim bolVal As Boolean = False
        Dim dblNum As Double = 0
        Dim intCntEnable As Integer = 0

        '----------------------
        '-- DEBUG MODE
        '----------------------
        mbolDebugMode = pGetDebugMode()


        ' The five fields are cleared first, so keys missing from the file come back as empty
        ' strings or port 0.
        fPath = pAdd_PathFileNet(strFolderSetting, sFileName)
        pCreateFolder(strFolderSetting)
        rInfDB.strHostName = ""
        rInfDB.lngPort = 0
        rInfDB.strUserName = ""
        rInfDB.strPassword = ""
        rInfDB.strDBname = ""

        Try
            ' When pChk_File returns failed a template with placeholder values is written and the
            ' function still returns failed, so the caller must stop and let the user edit the
            ' file.
            pRetVal = pChk_File(fPath)
            If pRetVal = eRetCode.failed Then
                sw = New StreamWriter(fPath, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine("#----+----+----+----+----+----+----+----+")
                sw.WriteLine("# PostgreSQL  DataBase Connect Setting ")
                sw.WriteLine("# Create Date : " & Now.ToString("yyyy/MM/dd"))
                sw.WriteLine("# パスワードは暗号化していません.")
                sw.WriteLine("#----+----+----+----+----+----+----+----+")
                sw.WriteLine("")
                sw.WriteLine("HOST_NAME:<IPアドレス等登録してください>")
                ' 5432 is PostgreSQL's standard port and the only real value in the template.
                sw.WriteLine("PORT:5432")
                sw.WriteLine("USER_NAME:<ユーザー名を等登録してください>")
                sw.WriteLine("PASSWORD:<パスワードを登録してください>")
                sw.WriteLine("DB_NAME:<DB名を等登録してください>")
                sw.WriteLine("")
                sw.Close()

                strMSG = "pGetDbConnectSetting.でエラーがありました."

                rLogs.Add(strMSG)
                strMSG = "指定ファイルが存在しないので作成しました."
                rLogs.Add(strMSG)
                strMSG = "DBの接続設定を確認してください."
                rLogs.Add(strMSG)
                strMSG = "作成先は.下記になります."
                rLogs.Add(strMSG)
                strMSG = " " & strFolderSetting
                rLogs.Add(strMSG)

                ' The created file is shown to the user via pOpenExplorer so the placeholders can
                ' be filled in.
                pOpenExplorer(fPath)

            Else
                ' Each line is split at its first colon and the key keeps the colon. Example:
                ' "PORT:5432" gives intPos 5, strKey "PORT:" and strVal "5432". Comment lines such
                ' as "# Create Date : ..." yield an unknown key and go to Case Else.
                sr = New StreamReader(fPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Do
                    sIN = sr.ReadLine()
                    '----マスター更新処理
                    If sIN = "" Then
                        Continue Do
                    End If
                    intPos = InStr(sIN, ":")
                    If intPos > 0 Then
                        strKey = Mid(sIN, 1, intPos)
                        strVal = Mid(sIN, intPos + 1)
                        If UCase(strVal) = "TRUE" Then
                            bolVal = True
                        Else
                            bolVal = False
                        End If
                        ' Every value goes through pIn2Number, but the number is used only for the
                        ' PORT key.
                        dblNum = pIn2Number(strVal)
                        ' Keys match case-sensitively, and values are taken untrimmed, so
                        ' "HOST_NAME: x" keeps the leading space in the host name.
                        Select Case strKey
                            Case "HOST_NAME:"
                                rInfDB.strHostName = strVal
                                intCntEnable += 1
                            Case "PORT:"
                                rInfDB.lngPort = dblNum
                                intCntEnable += 1
                            Case "USER_NAME:"
                                rInfDB.strUserName = strVal
                                intCntEnable += 1
                            Case "PASSWORD:"
                                rInfDB.strPassword = strVal
                                intCntEnable += 1
                            Case "DB_NAME:"
                                rInfDB.strDBname = strVal
                                intCntEnable += 1
                            Case Else
                                Continue Do
                        End Select
                    End If
                Loop Until sIN Is Nothing
                sr.Close()
                ' intCntEnable counts every recognized key line, not distinct keys, so the test
                ' checks that exactly five such lines were read.
                If intCntEnable <> 5 Then
                    strMSG = "pGetDbConnectSetting.でエラーがありました."
                    strMSG &= vbCrLf & " PostgreSQL接続の設定が正しくありません."
                    strMSG &= vbCrLf & " 設定ファイルの内容を確認してください."
                    strMSG &= vbCrLf & " File Name : " & fPath
                    rLogs.Add(strMSG)
                Else
                    pGetDbConnectSetting = eRetCode.ok
                    strMSG = "DB設定の取得に成功しました."
                    rLogs.Add(strMSG)
                End If
            End If
        Catch ex As Exception
            strMSG = "pGetDbConnectSetting.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            rLogs.Add(strMSG)
        End Try
    End Function
    ''' <summary>
    ''' 一番最後の文字 - を取得した場合は削除するそれ以外は_にする
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns>成否</returns>
    Public Function pChkLast1(ByVal inStr As String) As String
        ' A trailing "-" or "_" is kept as is and anything else gets "_" appended. Example: "log"
        ' becomes "log_", while "log_" and "log-" come back unchanged; an empty string gives "_".
        Dim strR As String = inStr
        Dim strOne As String = Microsoft.VisualBasic.Right(inStr, 1)

        Select Case strOne
            Case "-"

            Case "_"

            Case Else
                strR &= "_"
        End Select

        Return strR
    End Function

    ''' <summary>
    ''' PostgreSQLのログ格納先
    ''' </summary>
    ''' <returns>格納先フォルダ</returns>
    Public Function pGetFolderLogPostgreSQL() As String
        ' The log folder sits under the program folder and is created on every call if absent.
        Dim sPath As String = pAdd_PathFileNet(pGetAppPath(), "logPostgreSQL")
        Call pCreateFolder(sPath)
        Return sPath
    End Function
    ''' <summary>
    ''' PostgreSQLの設定ファイル
    ''' </summary>
    ''' <returns>格納先フォルダ</returns>
    Public Function pGetFolderSettingPostgreSQL() As String
        ' Settings live in a fixed subfolder of the per-user application data path, created on
        ' every call, so they do not depend on where the program is installed.
        Dim strFdName As String = pGetPath2AppData() & "\Galratec"
        Dim sPath As String = pAdd_PathFileNet(strFdName, "_Postgresql")
        Call pCreateFolder(sPath)
        Return sPath
    End Function
    ''' <summary>
    ''' リストボックスのデータの選択アイテムから
    ''' </summary>
    ''' <param name="lstDbList"></param>
    ''' <param name="txtHostName">接続ホスト名(IP)</param>
    ''' <param name="txtDbName">DB名</param>
    ''' <param name="txtUserName">ユーザー名</param>
    ''' <param name="txtPassword">パスワード</param>
    ''' <param name="txtPort">PORT</param>
    Public Sub pGetDbListBoxSelect(
            lstDbList,
            ByRef txtHostName,
            ByRef txtDbName, ByRef txtUserName, ByRef txtPassword, ByRef txtPort)
        ' The parameters are untyped Objects, so Items, SelectedIndex and Text resolve at run
        ' time; an empty list or no selection leaves the text boxes untouched.
        If lstDbList.Items.Count = 0 Then
            Exit Sub
        End If
        If lstDbList.SelectedIndex = -1 Then
            Exit Sub
        End If

        ' The selected line is split on tabs and must give exactly five fields, the layout
        ' produced by pNPGDbConnection's rConnString; any other count leaves the text boxes
        ' unchanged.
        Dim vRecSPL As String() = lstDbList.Text.Split(vbTab)

        If vRecSPL.Length <> 5 Then
            Exit Sub
        End If
        ' Trim removes the right-padding of host and user and the 100-space prefix before password
        ' and port.
        txtHostName.Text = vRecSPL(pINT_NUM_HOSTNAME).Trim
        txtDbName.Text = vRecSPL(pINT_NUM_DBNAME).Trim
        txtUserName.Text = vRecSPL(pINT_NUM_USERNAME).Trim
        txtPassword.Text = vRecSPL(pINT_NUM_PASSWORD).Trim
        txtPort.Text = vRecSPL(pINT_NUM_PORT).Trim
    End Sub


    ''' <summary>
    ''' DB毎の退避
    ''' </summary>
    ''' <param name="bolGet">=True :格納⇒to画面  False:画面⇒格納</param>
    ''' <param name="lstDbList"></param>
    Public Sub pGetSaveFormDBListPostgreSQL(ByVal bolGet As eGetSave, ByRef lstDbList As Object)
        ' eGet loads the file into the list box; any other value rewrites the file from the list
        ' box contents.
        Dim strFileNm As String = ""
        Dim strFolderPath As String = pGetFolderSettingPostgreSQL()
        Dim strWkR As String = ""
        Dim ixi As Integer = 0
        strFileNm = pAdd_PathFileNet(strFolderPath, pFILE_DB_LIST)

        If bolGet = eGetSave.eGet Then
            lstDbList.Items.Clear()
            ' Sorting is off while lines are added and switched on only after the file has been
            ' read, which sorts the loaded items; with no file the list stays empty and unsorted.
            lstDbList.Sorted = False

            If File.Exists(strFileNm) = True Then

                Dim stRd As New StreamReader(strFileNm, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Try

                    Do
                        strWkR = stRd.ReadLine
                        If strWkR Is Nothing Then
                            Exit Do
                        Else
                            ' Lines whose normalized text starts with "#" are skipped, which drops
                            ' the header block written by the save branch; empty lines are skipped
                            ' too.
                            strWkR = pIn2String(strWkR, False, "", False)
                            If strWkR.IndexOf("#") = 0 Then
                                '' コメント
                            Else
                                If strWkR.Length = 0 Then
                                    Continue Do
                                End If
                                '' 読んだデータをリストボックスに登録
                                lstDbList.Items.Add(strWkR)
                            End If

                        End If

                    Loop Until strWkR Is Nothing
                Catch ex As Exception
                    '' 何もしない
                Finally
                    stRd.Close()
                End Try

                lstDbList.Sorted = True
            End If
        Else
            ' Saving always replaces the whole file: the old one is deleted and a new one is
            ' written with a comment header, a blank line and one line per list item.
            If File.Exists(strFileNm) = True Then
                File.Delete(strFileNm)
            End If
            Dim sw As StreamWriter = New StreamWriter(strFileNm, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                sw.WriteLine("#-----------------------------------")
                sw.WriteLine("# App Name    : " & pGetAppExeName())
                sw.WriteLine("# App Version : " & pGetAppVersion(True))
                sw.WriteLine("#-----------------------------------")
                sw.WriteLine("")
                For ixi = 0 To lstDbList.Items.Count - 1
                    sw.WriteLine(lstDbList.Items(ixi))
                Next
            Catch ex As Exception
                '何もしない
            Finally
                sw.Close()

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Relkind情報をFULL変換
    ''' </summary>
    ''' <param name="strRelkind">    対象文字</param>
    ''' <returns>変換文字</returns>
    Public Function pGetRelkindToFullName(ByVal strRelkind As String) As String
        ' Maps single-letter pg_class relkind codes case-insensitively; unknown codes come back
        ' unchanged. Example: "R" gives "table" and "p" gives "p".
        pGetRelkindToFullName = strRelkind
        Select Case strRelkind.ToLower
            Case "v"
                pGetRelkindToFullName = "view"
            Case "r"
                pGetRelkindToFullName = "table"
            Case "m"
                pGetRelkindToFullName = "mview"
            Case "f"
                pGetRelkindToFullName = "foreign"
        End Select

    End Function
    ''' <summary>
    ''' 項目の確認後スペースの場合は -を返却する
    ''' </summary>
    ''' <param name="strIn"></param>
    ''' <returns></returns>
    Public Function pCnvSpace0(ByVal strIn As String) As String
        ' Returns the normalized text, or "-" when that text is empty, so empty columns still show
        ' a visible placeholder.
        pCnvSpace0 = pIn2String(strIn, False, "", False)
        If pIn2String(strIn, False, "", False).Length = 0 Then
            pCnvSpace0 = "-"
        Else

        End If
    End Function


    ''' <summary>
    ''' ユーザーモジュールのログ取り込みテーブル _LOG_IMPORT_TABLE 1レコード構造
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure pinfLogImportTable
        ''' <summary>取り込んだテーブル名</summary>
        Dim strTable_Name As String
        ''' <summary>登録年月日</summary>
        Dim datYmdTime As Date
        ''' <summary>取り込みプログラムID</summary>
        Dim strPrg_id As String
        ''' <summary>取り込みプログラム名</summary>
        Dim strPrg_name As String
        ''' <summary>取込件数</summary>
        Dim lngCountInput As Long
        ''' <summary>登録件数</summary>
        Dim lngCountDbInsert As Long
        ''' <summary>更新件数</summary>
        Dim lngCountDbUpdate As Long
        ''' <summary>開始年月日</summary>
        Dim datYmd_start As Date
        ''' <summary>終了年月日</summary>
        Dim datYmd_end As Date
        ''' <summary>ステータスフラグ</summary>
        Dim eStatus_flg As enumStatusflg
        ''' <summary>ステータスメッセージ</summary>
        Dim strStatus_msg As String

        ' 件数の確認　DBのデータとその前に存在するデータの件数

        ''' <summary>集計名称</summary>
        Dim strSum_name As String
        ''' <summary>テーブルの集計数</summary>
        Dim lngSum_num_DB As Long
        ''' <summary>ファイルの集計数</summary>
        Dim lngSum_num_Input As Long
        ''' <summary>更新者</summary>
        Dim strUpgid As String

    End Structure
    ''' <summary></summary>
    ''' <remarks></remarks>
    Public Enum enumStatusflg
        ''' <summary>実行中</summary>
        eRun = 0
        ''' <summary>OK</summary>
        eOK = 1
        ''' <summary>ERR</summary>
        eERR = 9
    End Enum


    ''' <summary>
    ''' テーブル変換
    ''' </summary>
    ''' <param name="strTableName">テープル名</param>
    ''' <param name="strPrgID">取り込みプログラムID</param>
    ''' <param name="strPrgName">取り込みプログラム名</param>
    ''' <param name="strSumName">集計名称　自分が管理する集計名</param>
    ''' <param name="strUpgid">更新者ID</param>
    ''' <returns></returns>
    Public Function pSetpiLogImportTable(
            ByVal strTableName As String,
            ByVal strPrgID As String, ByVal strPrgName As String, ByVal strSumName As String,
            ByVal strUpgid As String) As pinfLogImportTable
        ' The updater id is cut to at most 8 characters, and an empty id becomes "-". Example: a
        ' 10-character id keeps its first 8 characters.
        Dim lngW As Integer = strUpgid.Length
        If lngW > 8 Then
            lngW = 8
        End If

        pSetpiLogImportTable.strTable_Name = strTableName
        ' Start, end and record time all begin as Now with status eRun, so the caller must set
        ' datYmd_end, the counts and eStatus_flg before pNPGINSERTlogImportTable or the elapsed
        ' time comes out as 0.
        pSetpiLogImportTable.datYmdTime = Now
        pSetpiLogImportTable.strPrg_id = strPrgID
        pSetpiLogImportTable.strPrg_name = strPrgName
        pSetpiLogImportTable.lngCountInput = 0
        pSetpiLogImportTable.lngCountDbInsert = 0
        pSetpiLogImportTable.lngCountDbUpdate = 0
        pSetpiLogImportTable.datYmd_start = Now
        pSetpiLogImportTable.datYmd_end = Now
        pSetpiLogImportTable.eStatus_flg = enumStatusflg.eRun
        pSetpiLogImportTable.strStatus_msg = "-"
        pSetpiLogImportTable.strSum_name = strSumName
        pSetpiLogImportTable.lngSum_num_DB = 0
        pSetpiLogImportTable.lngSum_num_Input = 0
        If lngW = 0 Then
            pSetpiLogImportTable.strUpgid = "-"
        Else
            pSetpiLogImportTable.strUpgid = strUpgid.Substring(0, lngW)
        End If

    End Function

    ''' <summary>
    ''' PHPGのテンポラリテーブル作成
    ''' </summary>
    ''' <param name="objNpgSQLConn">コネクションオブジェクト</param>
    ''' <param name="strSchemaName">スキーマ名</param>
    ''' <param name="strTableName">テープル名</param>
    ''' <param name="strKey">キー情報</param>
    ''' <param name="rAddNm">追加分</param>
    ''' <param name="rLogs">ログ</param>
    ''' <returns>成否</returns>
    Public Function pNPG_TEMPORARYTableCreate(ByVal objNpgSQLConn As Npgsql.NpgsqlConnection,
                ByVal strSchemaName As String,
                ByVal strTableName As String, ByVal strKey As String,
                ByRef rAddNm As String, ByRef rLogs As List(Of String)) As eRetCode

        pNPG_TEMPORARYTableCreate = eRetCode.failed
        Dim strMsg As String = ""
        ' The suffix comes from the time of day to the millisecond with the dot replaced. Example:
        ' 14:05:09.123 gives "_temp_140509_123", so calls less than a millisecond apart get the
        ' same name.
        Dim strAddNm As String = "_temp_" & Now.ToString("HHmmss.fff").Replace(".", "_")
        Dim strnewTableNm As String = ""
        Dim sFailed As Boolean = False

        Dim strcmd As String = ""
        Dim Query As String = ""
        Try

            strnewTableNm = strTableName


            ' pNPGCreateTEMPTableDDL also wraps a plain column list into a PRIMARY KEY clause when
            ' the text lacks "PRIMARY", so a bare list such as "id" is accepted here.
            If strKey.Length = 0 Then
            Else
                If strKey.ToUpper.IndexOf(",PRIMARY KEY") < -1 Then
                    strKey = ",PRIMARY KEY ( " & strKey & " ) "
                End If
            End If

            ' The suffix goes in as strTempNm and strAddTempNmLast is empty, so the table becomes
            ' TEMP_ plus the source name plus the suffix, or the source name plus the suffix when
            ' it already contains TEMP_.
            pRetVal = pNPGCreateTEMPTableDDL(objNpgSQLConn, strSchemaName, strnewTableNm, strKey, strAddNm, rLogs, "")
            If pRetVal = eRetCode.failed Then
                sFailed = True
            Else

            End If

            If sFailed Then
            Else
                ' rAddNm is set only on success, letting the caller rebuild the temporary table
                ' name from the source name.
                rAddNm = strAddNm
                strMsg = "     MODE TEMPORARY TABLE TEMP_" & strnewTableNm & strAddNm
                pLogSetMemory(strMsg, rLogs, True)

                pNPG_TEMPORARYTableCreate = eRetCode.ok
            End If

        Catch ex As Exception
            strMsg = "[ERROR] : pNPG_TEMPORARYTableCreate.でエラーがありました."
            strMsg &= vbCrLf & " " & ex.Message
            pLogSetMemory(strMsg, rLogs, True)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Postgresqlの取り込みテープルDDL
    ''' </summary>
    ''' <param name="NpgSQLConn">コネクションオブジェクト</param>
    ''' <param name="strTableNm">テーブル名</param>
    ''' <param name="strKey">キーとなるもの</param>
    ''' <param name="strTempNm">テンポラリテーブル名</param>
    ''' <param name="strAddTempNmLast">TEMP_＋テーブル名＋の間のその部分</param>
    ''' <param name="rLogs">ログ</param>
    ''' <returns>成否</returns>
    Public Function pNPGCreateTEMPTableDDL(ByVal NpgSQLConn As NpgsqlConnection,
                ByVal strSchemaName As String,
                ByVal strTableNm As String, ByVal strKey As String,
                ByVal strTempNm As String,
                ByRef rLogs As List(Of String), Optional ByVal strAddTempNmLast As String = "") As eRetCode
        pNPGCreateTEMPTableDDL = eRetCode.failed

        Dim strMSG As String = ""
        Dim ixColumns As Integer = 0
        Dim ixi As Integer = 0

        ' This first value is always replaced by the If/Else just below.
        Dim strWkNew As String = "TEMP_" & strTableNm & strAddTempNmLast & strTempNm
        Dim sFailed As Boolean = False
        Dim rfd As New pinfNPGFields
        Dim rfds As New List(Of pinfNPGFields)
        Dim cmd As New NpgsqlCommand
        Dim strSQL As String = ""
        Dim strComma As String = ""
        '----------------------
        '-- テープル名変換
        '----------------------
        If strTableNm.ToUpper.IndexOf("TEMP_") > -1 Then
            strWkNew = strTableNm & strAddTempNmLast & strTempNm
        Else
            strWkNew = "TEMP_" & strTableNm & strAddTempNmLast & strTempNm
        End If

        If strKey.Length = 0 Then
        Else
            ' This test is case-sensitive. Example: strKey "id,code" becomes ",PRIMARY KEY (
            ' id,code ) ", appended after the last column definition.
            If strKey.IndexOf("PRIMARY") > -1 Then
            Else
                strKey = ",PRIMARY KEY ( " & strKey & " ) "
            End If
        End If

        Try
            '-------------------------------
            '--フィールド情報の取得
            '-------------------------------
            cmd.Connection = NpgSQLConn

            ' The column list comes from the source table; a table with no columns found gives
            ' failed and no DDL is run.
            pRetVal = pNPGTableNmToFieldInfo(NpgSQLConn, strSchemaName, strTableNm, rfds, strMSG)
            If pRetVal = eRetCode.failed Then
                sFailed = True
            Else
                For ixColumns = 0 To rfds.Count - 1
                    rfd = rfds.Item(ixColumns)

                    ' The first column opens the statement and the rest are prefixed with a comma,
                    ' so the definitions form one comma-separated list inside the parentheses.
                    If ixColumns = 0 Then
                        strSQL = "CREATE TEMP TABLE " & strWkNew & Chr(13) & Chr(10)
                        strSQL &= "( " & Chr(13) & Chr(10)
                        strComma = " "
                    Else
                        strComma = ","
                    End If
                    strSQL &= strComma & " " & rfd.strFieldNm & " " & rfd.strTypeNm
                    ' A size suffix is added only when a length or precision was reported.
                    ' Example: length 20 gives "character varying(20) ", and precision 11 with
                    ' scale 2 gives "numeric(11,2) ".
                    If rfd.intCharacterLength = 0 And rfd.intNumericPrecision = 0 Then
                    Else
                        Select Case rfd.strTypeNm.ToLower
                            ' The integer and floating-point types are written without a size,
                            ' although information_schema reports a numeric precision for them.
                            Case "bigint", "integer", "smallint", "real", "double precision"
                            Case Else
                                If rfd.intCharacterLength > 0 Then
                                    strSQL &= "(" & rfd.intCharacterLength.ToString & ") "
                                Else
                                    If rfd.intNumericScale = 0 Then
                                        strSQL &= "(" & rfd.intNumericPrecision.ToString & ") "
                                    Else
                                        strSQL &= "(" & rfd.intNumericPrecision.ToString & "," & rfd.intNumericScale.ToString & ") "
                                    End If
                                End If
                        End Select
                    End If

                    ' The NULL or NOT NULL clause follows is_nullable of the source column, read
                    ' by pNPGTableNmToFieldInfo.
                    If rfd.bolNoNull = False Then
                        strSQL &= " NULL " & Chr(13) & Chr(10)
                    Else
                        strSQL &= " NOT NULL " & Chr(13) & Chr(10)
                    End If
                Next
                ' The optional key clause goes after the last column and before the closing
                ' parenthesis, making it a table constraint.
                If strKey.Length = 0 Then
                Else
                    strSQL &= strKey
                End If
                strSQL &= ") "

                If pbolDebugMode Then
                    pLogPutToFileStr(strSQL, "pNPGCreateTEMPTableDDL", False)
                End If

                cmd.CommandText = strSQL
                ' A PostgreSQL temporary table is visible only to this connection and is dropped
                ' when the session ends, so the caller must keep using the same connection object.
                cmd.ExecuteNonQuery()

                '--------------------------------------
                '-- 再度テンポラリテーブルの存在確認
                '--------------------------------------
                pRetVal = pNPGCheckTable(NpgSQLConn, "", strWkNew)
                If pRetVal = eRetCode.failed Then
                    sFailed = True
                Else

                End If

            End If

            If sFailed Then

            Else
                pNPGCreateTEMPTableDDL = eRetCode.ok
            End If

        Catch ex As Exception
            ' The error is logged, and in debug mode the statement text built so far is written to
            ' a file with it.
            strMSG = "[ERROR] : pNPGCreateTEMPTableDDL.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            pLogSetMemory(strMSG, rLogs, True)
            If pbolDebugMode Then
                Dim strW As String = strMSG & vbCrLf & strSQL
                pLogPutToFileStr(strW, "pNPGCreateTEMPTableDDL", False)
            End If
        Finally

            ' Only the command is disposed; the connection belongs to the caller and stays open.
            cmd.Dispose()
        End Try


    End Function
    ''' <summary>
    ''' PostgreSQLの情報からテーブル情報を取得
    ''' </summary>
    ''' <param name="NpgSQLConn">コネクション</param>
    ''' <param name="strTableNm">取得したいテーブル名</param>
    ''' <param name="rfd">取得したテーブル情報</param>
    ''' <returns>戻り値</returns>
    Public Function pNPGTableNmToFieldInfo(
            ByVal NpgSQLConn As NpgsqlConnection, ByVal strSchemaName As String,
            ByVal strTableNm As String, ByRef rfd As List(Of pinfNPGFields), ByRef rMsg As String) As eRetCode
        pNPGTableNmToFieldInfo = eRetCode.failed
        Dim strMsg As String = ""
        Dim cmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""
        Dim afield As New pinfNPGFields

        ' The caller's list is replaced with a new one, so earlier contents are never merged in.
        rfd = New List(Of pinfNPGFields)
        rMsg = ""

        mbolDebugMode = pGetDebugMode()

        Try
            cmd.Connection = NpgSQLConn

            strSQL = " Select"
            ' DISTINCT drops only identical rows; with no schema given, same-named tables in
            ' several schemas all contribute columns, interleaved by ordinal_position.
            strSQL &= " DISTINCT "
            strSQL &= "  ordinal_position"
            strSQL &= " ,column_name"
            strSQL &= " ,data_type"
            strSQL &= " ,character_maximum_length"
            strSQL &= " ,numeric_precision"
            strSQL &= " ,numeric_scale"
            strSQL &= " ,udt_name"
            strSQL &= " ,is_nullable"
            strSQL &= " FROM information_schema.columns"
            strSQL &= " WHERE table_name = @table_name"
            ' The name is lowercased to match how PostgreSQL stores unquoted identifiers; the
            ' schema name is passed as given.
            cmd.Parameters.AddWithValue("@table_name", strTableNm.ToLower)
            If strSchemaName.Length = 0 Then
            Else
                strSQL &= " AND   table_schema = @table_schema" & Chr(13) & Chr(10)
                cmd.Parameters.AddWithValue("@table_schema", strSchemaName)
            End If
            strSQL &= " ORDER BY ordinal_position" & Chr(13) & Chr(10)
            If mbolDebugMode Then
                If mbolSQLPut Then
                Else
                    pPutStringToFile(strSQL, "sql_" & "pNPGTableNmToFieldInfo" & "_", False)
                    mbolSQLPut = True
                End If
            End If

            ' Line breaks are turned into spaces so the executed text is one line; the debug dump
            ' above keeps the original breaks.
            cmd.CommandText = strSQL.Replace(Chr(13) & Chr(10), " ")
            reader = cmd.ExecuteReader(CommandBehavior.Default)

            'レコード検索
            If reader.HasRows Then
                ' afield is a Structure, so rfd.Add stores a copy and reusing the same variable on
                ' the next row does not change earlier entries.
                While (reader.Read())
                    afield.strTableName = strTableNm
                    afield.intNo = pIn2Number(reader.Item("ordinal_position"))
                    afield.strFieldNm = pIn2String(reader.Item("column_name"), False, "", False)
                    afield.strTypeNm = pIn2String(reader.Item("data_type"), False, "", False)
                    afield.intCharacterLength = pIn2Number(reader.Item("character_maximum_length"))
                    afield.intNumericPrecision = pIn2Number(reader.Item("numeric_precision"))
                    afield.intNumericScale = pIn2Number(reader.Item("numeric_scale"))
                    afield.strNullTypeNm = pIn2String(reader.Item("is_nullable"), False, "", False)
                    ' information_schema reports is_nullable as "YES" or "NO"; only "no" in any
                    ' case sets bolNoNull.
                    If afield.strNullTypeNm.ToLower = "no" Then
                        afield.bolNoNull = True
                    Else
                        afield.bolNoNull = False
                    End If
                    afield.strUdtName = pIn2String(reader.Item("udt_name"), False, "", False)
                    rfd.Add(afield)
                End While
                ' ok requires at least one row, so a missing table gives failed with rMsg left
                ' empty.
                pNPGTableNmToFieldInfo = eRetCode.ok
            Else

            End If
            reader.Close()
        Catch ex As Exception
            rMsg = "pNPGTableNmToFieldInfo.でエラーがありました. " & ex.Message
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Postgresqlのテープルの存在確認
    ''' </summary>
    ''' <param name="NpgSQLConn">コネクションオブジェクト</param>
    ''' <param name="strTableName">対象テープル名</param>
    ''' <param name="strSchemaName">スキーマ名</param>
    ''' <returns>成否</returns>
    Public Function pNPGCheckTable(
            ByVal NpgSQLConn As NpgsqlConnection, ByVal strSchemaName As String, ByVal strTableName As String) As Boolean
        ' COUNT(*) always returns one row; the result is ok only when the count is above zero. An
        ' empty schema matches the table in any schema, and query errors are swallowed, leaving
        ' failed.
        pNPGCheckTable = eRetCode.failed
        Dim cmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""
        Try
            cmd.Connection = NpgSQLConn
            strSQL = " SELECT"
            strSQL &= " COUNT(*) as CNT"
            strSQL &= " FROM information_schema.tables "
            strSQL &= " WHERE table_name = @table_name "
            cmd.Parameters.AddWithValue("@table_name", strTableName.ToLower)
            If strSchemaName.Length = 0 Then
            Else
                strSQL &= " AND   table_schema   = @table_schema "
                cmd.Parameters.AddWithValue("@table_schema", strSchemaName.ToLower)
            End If

            cmd.CommandText = strSQL
            reader = cmd.ExecuteReader(CommandBehavior.Default)
            If reader.HasRows = False Then

            Else
                reader.Read()
                If pIn2Number(reader("CNT")) = 0 Then
                Else
                    pNPGCheckTable = eRetCode.ok
                End If
                reader.Close()
            End If
        Catch ex As Exception

        Finally
            cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' トリガーが設定されているテーブルにログテーブルがあるか?
    ''' </summary>
    ''' <param name="NpgSQLConn">コネクションオブジェクト</param>
    ''' <param name="strHeaderLogTB">ログテーブルにプレフィックス</param>
    ''' <param name="rLog">ログ</param>
    ''' <returns>成否</returns>
    Public Function pNPGCheckTrigger(ByVal NpgSQLConn As NpgsqlConnection, ByVal strHeaderLogTB As String,
            ByRef rLog As List(Of String),
            ByRef rUnMacth As List(Of String)) As eRetCode
        pNPGCheckTrigger = eRetCode.failed
        Dim strMsg As String = ""
        Dim objNpgCmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""
        Dim rTriggerTables As New List(Of String)
        Dim rMainFd As New List(Of pinfNPGFields)
        Dim rLogFd As New List(Of pinfNPGFields)
        Dim rfd As New pinfNPGFields
        Dim ixi As Integer = 0
        Dim iyi As Integer = 0
        Dim ixf As Integer = 0
        Dim strPA As String = ""
        Dim intCntUnmatch As Integer = 0
        Dim strSpace As String = Space(5)
        ' The prefix is normalized before use. Example: "log" becomes "log_", so the log table for
        ' "orders" is looked up as "log_orders".
        strHeaderLogTB = pChkLast1(strHeaderLogTB)
        ' Both output lists are replaced, so the caller receives only this run's results.
        rLog = New List(Of String)
        rUnMacth = New List(Of String)
        Try

            objNpgCmd.Connection = NpgSQLConn
            ' The inner query collapses information_schema.triggers to one row per table, so each
            ' table with any trigger appears once, joined to user tables by name and ordered by
            ' name; schemas are not compared.
            strSQL = " SELECT"
            strSQL &= "  t.relname  as TABLE_NAME"
            strSQL &= " FROM pg_stat_user_tables as t"
            strSQL &= "    INNER JOIN("
            strSQL &= "        SELECT "
            strSQL &= "        event_object_table as TABLE_NAME"
            strSQL &= "        From information_schema.triggers"
            strSQL &= "        group by event_object_table"
            strSQL &= "    ) as tr"
            strSQL &= "    ON t.relname = tr.TABLE_NAME"

            strSQL &= " ORDER BY t.relname "


            objNpgCmd.CommandText = strSQL
            reader = objNpgCmd.ExecuteReader(CommandBehavior.Default)
            If reader.HasRows = False Then
                strMsg = "トリガーの設定はありませんでした."
                rLog.Add(strMsg)
                reader.Close()
            Else
                While reader.Read
                    rTriggerTables.Add(pIn2String(reader("TABLE_NAME"), False, "", False).ToLower)
                End While
                reader.Close()

                For ixi = 0 To rTriggerTables.Count - 1
                    intCntUnmatch = 0

                    rMainFd = New List(Of pinfNPGFields)
                    rLogFd = New List(Of pinfNPGFields)

                    strMsg = rTriggerTables.Item(ixi) & " のチェック中です..."
                    rLog.Add(strMsg)
                    '--マスタテーブルの項目
                    pRetVal = pNPGTableNmToFieldInfo(NpgSQLConn, "", rTriggerTables.Item(ixi), rMainFd, strMsg)
                    If pRetVal = eRetCode.failed Then
                        Continue For
                    End If
                    '--ログテーブルのデータ
                    pRetVal = pNPGTableNmToFieldInfo(NpgSQLConn, "", strHeaderLogTB & rTriggerTables.Item(ixi), rLogFd, strMsg)
                    If pRetVal = eRetCode.failed Then
                        Continue For
                    End If
                    '--
                    '-- 項目の一致確認
                    '--
                    For iyi = 0 To rMainFd.Count - 1
                        For ixf = 0 To rLogFd.Count - 1
                            If rMainFd.Item(iyi).strFieldNm = rLogFd.Item(ixf).strFieldNm Then
                                rfd = rMainFd.Item(iyi)
                                rfd.bolFind = True
                                rMainFd.Item(iyi) = rfd
                                rLogFd.Item(ixf) = rfd
                                Exit For
                            End If
                        Next
                    Next

                    ' The log-only columns log_ymd and tg_mode are marked found first; other log
                    ' columns not yet marked are searched once more in the main list.
                    For iyi = 0 To rLogFd.Count - 1
                        If rLogFd.Item(iyi).strFieldNm = pFD_LOG_YMD Or rLogFd.Item(iyi).strFieldNm = pFD_TG_MODE Then
                            rfd = rLogFd.Item(iyi)
                            rfd.bolFind = True
                            rLogFd.Item(iyi) = rfd

                            Continue For
                        Else
                            If rLogFd.Item(iyi).bolFind Then
                                Continue For
                            End If
                        End If


                        For ixf = 0 To rMainFd.Count - 1
                            If rLogFd.Item(iyi).strFieldNm = rMainFd.Item(ixf).strFieldNm Then
                                rfd = rLogFd.Item(iyi)
                                rfd.bolFind = True
                                rLogFd.Item(iyi) = rfd
                                rMainFd.Item(ixf) = rfd
                                Exit For
                            End If
                        Next
                    Next

                    'マスターの項目に存在しない
                    For iyi = 0 To rMainFd.Count - 1
                        If rMainFd.Item(iyi).bolFind = False Then
                            intCntUnmatch += 1
                            strMsg = strSpace & "[ERROR] : " & "メイン⇒ログに." & rMainFd.Item(iyi).strFieldNm & "がない."
                            rLog.Add(strMsg)
                        End If
                    Next
                    'ログの項目存在しない
                    For iyi = 0 To rLogFd.Count - 1
                        If rLogFd.Item(iyi).bolFind = False Then
                            intCntUnmatch += 1
                            strMsg = strSpace & "[ERROR] : " & "ログ⇒メインに." & rLogFd.Item(iyi).strFieldNm & "がない."
                            rLog.Add(strMsg)
                        End If
                    Next

                    strMsg = strSpace & rTriggerTables.Item(ixi) & " のチェック結果"
                    rLog.Add(strMsg)


                    If intCntUnmatch = 0 Then
                        strMsg = strSpace & "一致していました."
                    Else
                        strMsg = strSpace & "[ERROR] : " & intCntUnmatch.ToString & " 件のエラーがありました."
                        rUnMacth.Add(rTriggerTables.Item(ixi))
                    End If
                    rLog.Add(strMsg)

                Next

            End If

        Catch ex As Exception
            ' Errors are logged under the name pPostgreSQLCheckTrigger, not this function's name,
            ' and the check stops at that point.
            strMsg = "pPostgreSQLCheckTrigger.でエラーがありました." & vbCrLf & " " & ex.Message
            rLog.Add(strMsg)

        Finally
            objNpgCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Functionが存在しているか?
    ''' </summary>
    ''' <param name="strFuncNm">ファンクション名</param>
    ''' <param name="rMsg">エラーの場合は理由</param>
    ''' <returns>戻り値</returns>
    Public Function pNPGCheckFunction(ByVal NpgConn As NpgsqlConnection, ByVal strFuncNm As String, ByRef rMsg As String) As eRetCode

        pNPGCheckFunction = eRetCode.failed
        Dim objNpgCmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""

        ' The name is lowercased to match how unquoted routine names are stored.
        strFuncNm = strFuncNm.ToLower
        Try


            objNpgCmd.Connection = NpgConn
            strSQL = " SELECT"
            strSQL &= " routine_name "
            strSQL &= " FROM information_schema.routines"
            strSQL &= " WHERE routine_name = @routine_name"
            objNpgCmd.Parameters.AddWithValue("@routine_name", strFuncNm)
            ' Only routines in the public schema count; any matching row, including one of several
            ' overloads, gives ok.
            strSQL &= " AND specific_schema = 'public'"


            objNpgCmd.CommandText = strSQL
            reader = objNpgCmd.ExecuteReader(CommandBehavior.Default)
            If reader.HasRows = False Then

            Else
                reader.Read()


                pNPGCheckFunction = eRetCode.ok
            End If

            reader.Close()

        Catch ex As Exception
            rMsg = ".でエラーがありました."
            rMsg &= vbCrLf & " " & ex.Message
        Finally
            objNpgCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' _LOG_IMPORT_TABLE にログ出力する
    ''' </summary>
    ''' <param name="NpgConn">コネクションオブジェクト</param>
    ''' <param name="iLog">ログ情報クラス</param>
    ''' <param name="rMsg">エラーの場合は理由</param>
    ''' <returns>戻り値</returns>
    Public Function pNPGINSERTlogImportTable(ByVal NpgConn As NpgsqlConnection,
                ByVal iLog As pinfLogImportTable,
                ByRef rMsg As String) As eRetCode
        pNPGINSERTlogImportTable = eRetCode.failed
        ' Elapsed whole seconds between start and end. Example: 10:00:00 to 10:02:30 gives 150,
        ' which goes into trn_second.
        Dim lngTN As Long = DateDiff(DateInterval.Second, iLog.datYmd_start, iLog.datYmd_end)

        Dim objNpgCmd As New NpgsqlCommand
        Dim strSQL As String = ""

        Try

            objNpgCmd.Connection = NpgConn

            ' The unquoted table name is folded to lowercase by PostgreSQL, so the insert targets
            ' _log_import_table.
            strSQL = " InSert Into _LOG_IMPORT_TABLE ( "
            strSQL &= "  table_name"
            strSQL &= " ,ymdtime"
            strSQL &= " ,prg_id"
            strSQL &= " ,prg_name"
            strSQL &= " ,count_import"
            strSQL &= " ,count_db_insert"
            strSQL &= " ,count_db_update"
            strSQL &= " ,ymd_start"
            strSQL &= " ,ymd_end"
            strSQL &= " ,trn_second"
            strSQL &= " ,status_flg"
            strSQL &= " ,status_msg"
            strSQL &= " ,sum_name"
            strSQL &= " ,sum_num_db"
            strSQL &= " ,sum_num_input"
            strSQL &= " ,delflg"
            strSQL &= " ,iymd"
            strSQL &= " ,itanto"
            strSQL &= " ,uymd"
            strSQL &= " ,utanto"
            strSQL &= " ,upgid"
            strSQL &= " ) Values ("
            strSQL &= "  @table_name"
            strSQL &= " ,  CURRENT_TIMESTAMP "
            strSQL &= " ,@prg_id"
            strSQL &= " ,@prg_name"
            ' Counts, the elapsed seconds and the status value are written as literals, while the
            ' text columns below are parameters.
            strSQL &= " , " & iLog.lngCountInput
            strSQL &= " , " & iLog.lngCountDbInsert
            strSQL &= " , " & iLog.lngCountDbUpdate
            ' Start and end are formatted as dates only, so the time of day is dropped from
            ' ymd_start and ymd_end; the duration survives only in trn_second.
            strSQL &= " ,'" & iLog.datYmd_start.ToString("yyyy/MM/dd") & "'"
            strSQL &= " ,'" & iLog.datYmd_end.ToString("yyyy/MM/dd") & "'"
            strSQL &= " , " & lngTN.ToString
            ' The enum goes through pIn2Number, giving the numeric values 0, 1 or 9 from
            ' enumStatusflg.
            strSQL &= " , " & pIn2Number(iLog.eStatus_flg).ToString
            strSQL &= " ,@status_msg"
            strSQL &= " ,@sum_name"
            strSQL &= " , " & iLog.lngSum_num_DB.ToString
            strSQL &= " , " & iLog.lngSum_num_Input.ToString
            strSQL &= " , 0"
            ' iymd and uymd are the current date as an eight-digit yyyyMMdd number, not
            ' timestamps.
            strSQL &= " , " & Now.ToString("yyyyMMdd")
            strSQL &= " ,@upgid"
            strSQL &= " , " & Now.ToString("yyyyMMdd")
            strSQL &= " ,@upgid"
            strSQL &= " ,@upgid"


            strSQL &= " ) "

            ' Null strings are sent as empty strings; @upgid is bound once but fills itanto,
            ' utanto and upgid.
            objNpgCmd.Parameters.AddWithValue("@table_name", If(iLog.strTable_Name, ""))
            objNpgCmd.Parameters.AddWithValue("@prg_id", If(iLog.strPrg_id, ""))
            objNpgCmd.Parameters.AddWithValue("@prg_name", If(iLog.strPrg_name, ""))
            objNpgCmd.Parameters.AddWithValue("@status_msg", If(iLog.strStatus_msg, ""))
            objNpgCmd.Parameters.AddWithValue("@sum_name", If(iLog.strSum_name, ""))
            objNpgCmd.Parameters.AddWithValue("@upgid", If(iLog.strUpgid, ""))

            objNpgCmd.CommandText = strSQL
            objNpgCmd.ExecuteNonQuery()

            pNPGINSERTlogImportTable = eRetCode.ok
        Catch ex As Exception
            rMsg = "pNPGINSERTlogImportTable.でエラーがありました."
            rMsg &= vbCrLf & " " & ex.Message
        Finally
            objNpgCmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' PostgreSQLでViewがテープル一つの場合はupdate,insert可能
    ''' </summary>
    ''' <param name="NpgConn">コネクションオブジェクト</param>
    ''' <param name="strViewNm">対象ViewＤＤＬ</param>
    ''' <param name="rDDLview">String．Empty でない場合はview定義 </param>
    ''' <param name="rMsg">エラーの場合は理由</param>
    ''' <returns>False :数個のテープルで構成 True:１テープル</returns>
    Public Function pNPGViewTableOne(ByVal NpgConn As NpgsqlConnection, ByVal strViewNm As String, ByRef rDDLview As String, ByRef rMsg As String) As Boolean
        pNPGViewTableOne = False
        Dim strwk As String = ""
        Dim ixi As Integer = 0
        Dim iwk_delimiter As Integer = 0
        Dim iwk_join As Integer = 0
        Dim iwk_union As Integer = 0
        Dim iwk_intersect As Integer = 0
        Dim iwk_except As Integer = 0
        Dim objNpgCmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""
        rDDLview = ""
        Try
            objNpgCmd.Connection = NpgConn
            ' pg_get_viewdef with true returns the view's SELECT text; the regclass cast resolves
            ' the name through search_path and raises an error for an unknown name, which ends in
            ' the Catch with False.
            strSQL = "SELECT pg_get_viewdef(CAST(@view_name AS regclass), true)"
            objNpgCmd.Parameters.AddWithValue("@view_name", If(strViewNm, ""))

            objNpgCmd.CommandText = strSQL.Replace(Chr(13) & Chr(10), " ").Replace(Chr(9), " ")
            reader = objNpgCmd.ExecuteReader(CommandBehavior.Default)
            If reader.HasRows = False Then

            Else
                reader.Read()
                ' The lowercased definition is returned in rDDLview whatever the result; the
                ' whitespace-collapsed copy below is used only for the keyword search.
                rDDLview = pIn2String(reader(0), False, "", False).ToLower
                ' Runs of spaces are shrunk from 9 down to 2. Example: 12 spaces become 1 plus 3,
                ' that is 4, after the 9-space step, then 1 at the 4-space step.
                strwk = rDDLview.Replace(Chr(10), " ")
                strwk = strwk.Replace(Chr(13), " ")
                strwk = strwk.Replace("         ", " ")
                strwk = strwk.Replace("        ", " ")
                strwk = strwk.Replace("       ", " ")
                strwk = strwk.Replace("      ", " ")
                strwk = strwk.Replace("     ", " ")
                strwk = strwk.Replace("    ", " ")
                strwk = strwk.Replace("   ", " ")
                strwk = strwk.Replace("  ", " ")

                ' JOIN, UNION, INTERSECT and EXCEPT are searched only from the first " from " on.
                ' Example: "select id from orders where ..." gives True, while "... from a join b
                ' on ..." gives False.
                iwk_delimiter = strwk.IndexOf(" from ")
                iwk_join = strwk.IndexOf(" join ", iwk_delimiter)
                iwk_union = strwk.IndexOf(" union ", iwk_delimiter)
                iwk_intersect = strwk.IndexOf(" intersect ", iwk_delimiter)
                iwk_except = strwk.IndexOf(" except ", iwk_delimiter)

                If iwk_join > 0 Or iwk_union > 0 Or iwk_intersect > 0 Or iwk_except > 0 Then
                    pNPGViewTableOne = False
                Else
                    pNPGViewTableOne = True
                End If

            End If
            reader.Close()

        Catch ex As Exception
            rMsg = "pNPGViewTableOne.でエラーがありました."
            rMsg &= vbCrLf & " " & ex.Message
        Finally
            ' The Finally also covers the error path, so the reader is closed whether or not the
            ' query succeeded.
            If reader IsNot Nothing Then
                reader.Close()
            End If
            objNpgCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Unlike New pinfNPGFields, where every Boolean is False, this sets bolNoNull and bolFind to
    ''' True and fills most strings with ""; strSchemaOwner, strDDLAlter, strTableNameView,
    ''' strDbOwner and strFDWSchemaName stay Nothing.
    ''' </summary>
    Public Function pNPG_iniFields() As pinfNPGFields
        Return New pinfNPGFields With {
                        .strRelkind = "",
                        .strSchemaName = "",
                        .strTableName = "",
                        .intNo = 0,
                        .strFieldNm = "",
                        .strTypeNm = "",
                        .intCharacterLength = 0,
                        .intNumericPrecision = 0,
                        .intNumericScale = 0,
                        .strUdtName = "",
                        .bolNoNull = True,
                        .strNullTypeNm = "",
                        .strDDL = "",
                        .strDDLorg = "",
                        .bolViewTableOne = False,
                        .bolFind = True,
                        .strHostName = "",
                        .intPort = 0,
                        .strUserName = "",
                        .strPassword = "",
                        .strDbName = "",
                        .strFDW_MAP_ServerName = "",
                        .strFDW_MAP_UserName = "",
                        .strFDW_OPT_umUserName = "",
                        .strFDW_OPT_umPassword = "",
                        .strFDWDbName = "",
                        .strRecordType = "",
                        .strMatchData = "",
                        .bolMatch = False}
    End Function

    ''' <summary>
    ''' Zone情報のタイムスタンプから日付のみの情報に変換
    ''' </summary>
    ''' <param name="strTimeStamp">対象の TimeStamp 情報</param>
    ''' <returns>変換後日付</returns>
    Public Function pConvTimeStampWithZoneToDate(ByVal strTimeStamp As String) As String
        ' Keeps the first 10 characters, the yyyy-mm-dd part of a timestamp with time zone;
        ' shorter input is returned unchanged and Nothing comes back as Nothing through the
        ' swallowed exception.
        pConvTimeStampWithZoneToDate = strTimeStamp
        Try
            If strTimeStamp.Length < 10 Then
            Else
                pConvTimeStampWithZoneToDate = strTimeStamp.Substring(0, 10)
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' PARTITIONの設定から開始と終了を取得する
    ''' </summary>
    ''' <param name="strValue">対象文字列</param>
    ''' <param name="rStart">取得後 開始</param>
    ''' <param name="rEnd">取得後 終了 rStart = rEndの場合は 開始日</param>
    ''' <returns>戻り値</returns>
    Public Function pGetPartitionExpressionDate(ByVal strValue As String,
            ByRef rStart As String, ByRef rEnd As String) As eRetCode
        ' Parses a partition bound such as "FOR VALUES FROM ('a') TO ('b')": lowercased and
        ' stripped of spaces it becomes "('a')to('b')", and splitting on "t" gives "('a')" and
        ' "o('b')". Empty input returns failed and leaves rStart and rEnd unchanged.
        pGetPartitionExpressionDate = eRetCode.failed
        Dim strW As String = ""
        Dim vRec As String() = Nothing
        If strValue.Trim.Length = 0 Then
        Else
            strValue = strValue.ToLower
            Try

                strW = strValue.Replace(" ", "")
                strW = strW.Replace("forvaluesfrom", "")

                ' Any other "t" in the text also splits, so only vRec(0) and vRec(1) are used and
                ' later pieces are ignored.
                vRec = strW.Split("t")

                strW = vRec(0).Replace("(", "")
                strW = strW.Replace(")", "")
                strW = strW.Replace("'", "")
                ' Dashes become slashes before pIsDate; text that fails the date check keeps its
                ' first 10 characters.
                strW = strW.Replace("-", "/")

                If pIsDate(strW, True) Then
                    rStart = strW
                Else
                    rStart = pConvTimeStampWithZoneToDate(strW)
                End If
                ' With no second part, rStart is set but the function returns failed and rEnd is
                ' left as it was.
                If vRec.Length > 1 Then
                Else
                    Exit Function
                End If

                ' Removing every "o" strips the leftover of "to" before the parentheses and quotes
                ' are removed the same way as for the start value.
                strW = vRec(1).Replace("o", "")
                strW = strW.Replace("(", "")
                strW = strW.Replace(")", "")
                strW = strW.Replace("'", "")

                strW = strW.Replace("-", "/")
                If pIsDate(strW, True) Then
                    rEnd = strW
                Else
                    rEnd = pConvTimeStampWithZoneToDate(strW)
                End If
                pGetPartitionExpressionDate = eRetCode.ok
            Catch ex As Exception

            End Try
        End If

    End Function

    ''' <summary>
    ''' One column's metadata as filled by pNPGTableNmToFieldInfo, with bolFind used by
    ''' pNPGCheckTrigger for matching; the other fields are set here only by pNPG_iniFields.
    ''' </summary>
    Public Structure pinfNPGFields
        ''' <summary>テープルor View区分</summary>
        Dim strRelkind As String
        Dim strSchemaName As String
        Dim strSchemaOwner As String
        ''' <summary>テープル名</summary>
        Dim strTableName As String
        ''' <summary>項目番号</summary>
        Dim intNo As Integer
        ''' <summary>項目名</summary>
        Dim strFieldNm As String
        ''' <summary>項目タイプ名 varchar text other</summary>
        Dim strTypeNm As String
        ''' <summary>項目の桁数</summary>
        Dim intCharacterLength As Integer
        '--.OTHER            ' numeric(11,2)   numeric_precision 11,numeric_scale 2
        '--.OTHER            ' id BIGSERIAL      PRIMARY KEY ,
        ''' <summary>項目データが数値の場合の整数部の桁数</summary>
        Dim intNumericPrecision As Integer
        ''' <summary>項目データが数値の場合の少数部の桁数</summary>
        Dim intNumericScale As Integer

        ''' <summary>
        ''' Holds information_schema's udt_name, the internal type name such as int4 or varchar,
        ''' next to the SQL-standard data_type in strTypeNm.
        ''' </summary>
        Dim strUdtName As String
        ''' <summary>not null の場合 true</summary>
        Dim bolNoNull As Boolean
        ''' <summary>Nullタイプ名</summary>
        Dim strNullTypeNm As String

        ''' <summary>作成されているDDL</summary>
        Dim strDDL As String
        ''' <summary>オリジナルのDDL ２回PARTITIONの設定などある場合</summary>
        Dim strDDLorg As String

        Dim strDDLAlter As String
        ''' <summary>Viewだが、テープル1つの場合は更新しても問題なし</summary>
        Dim bolViewTableOne As Boolean

        Dim strTableNameView As String

        ''' <summary>対象を見つけるためのフラグ True : 初期値 OR Find</summary>
        Dim bolFind As Boolean
        ''' <summary>ホストネーム</summary>
        Dim strHostName As String
        ''' <summary>ポート番号</summary>
        Dim intPort As Integer
        ''' <summary>ユーザー名</summary>
        Dim strUserName As String
        ''' <summary>パスワード</summary>
        Dim strPassword As String
        Dim strDbName As String
        Dim strDbOwner As String

        ''' <summary>
        ''' FDW Mapに設定されているフォーリンサーバー
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDW_MAP_ServerName As String
        ''' <summary>
        ''' FDW Mapに設定されているユーザーネーム
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDW_MAP_UserName As String
        ''' <summary>
        ''' FDW Optionに設定されているユーザーネーム
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDW_OPT_umUserName As String
        ''' <summary>
        ''' つくったユーザー名とMapのユーザーネームが一致していない場合に使う
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDW_OPT_umPassword As String
        ''' <summary>
        ''' Optionに設定されているDB名
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDWDbName As String
        ''' <summary>
        ''' Optionに設定されているSchema名
        ''' </summary>
        ''' <remarks></remarks>
        Dim strFDWSchemaName As String

        ''' <summary>
        ''' UPDATE,DELETE,INSERTのリスト用
        ''' </summary>
        ''' <remarks></remarks>
        Dim strRecordType As String
        Dim bolMatch As Boolean
        Dim strMatchData As String

    End Structure

End Module
