Option Strict On
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '定数

    ' バッチファイル
    Private Const mFILE_BAT_HIS_INDEX As String = "_batTask_HisIndexSize"
    ''' <summary>
    ''' The SQL file name is fixed, with no user or database suffix, so every connection shares one
    ''' _SQLInSert file in the exe folder. The batch built by putbatfile_Task reads it by this same
    ''' name through psql -f.
    ''' </summary>
    Private Const mFILE_BAT_HIS_PG_STAT As String = "_batTask_HisPGStat"
    Private Const mFILE_SQL_HIS_PG_STAT As String = "_SQLInSert_HIS_PG_STAT_ALL_TABLES.sql"


    '========================================================================================
    '機能      : VACUUMバッチファイル作成
    '========================================================================================
    Private Sub putbatfile_VACUUMlist()

        ' The batch is first written in the temp folder and only moved into the application folder
        ' at the end. A write that fails partway never replaces the copy that gets run.
        Dim strPath_Temp As String = pGetPath2Temp()

        Dim strFILENAME As String = ""
        Dim strFILENAME_BAT As String = ""
        Dim strFILENAME_BAT_NowMove As String = ""
        Dim strMassage As String = ""
        Dim strNowTask As String = ""
        Dim strTableName As String = ""
        Dim dblSize_Newest As Double = 0
        Dim dblSize_Previous As Double = 0
        Dim dblSize_Diff As Double = 0

        Dim objFile As System.IO.StreamWriter = Nothing
        Dim bolFile_Open As Boolean = False

        Dim intRow As Integer = 0
        Dim intCrCounter As Integer = 0
        Dim bolErr As Boolean = False
        Dim bolFile_Err As Boolean = False

        ' VACUUM.のアプリケーション/バッチファイル名
        strFILENAME = GetBatVACUUMname()

        ' GetBatVACUUMname gives the same name that putbatfile_VACCUMApp writes into its CALL
        ' line. The file moved into pGetAppPath() at the end is the one that CALL runs.
        strFILENAME_BAT = pAdd_PathFileNet(strPath_Temp, strFILENAME)

        ' コピー先フォルダに先にファイルがあれば、バッチファイルを初期化する。
        strFILENAME_BAT_NowMove = pAdd_PathFileNet(pGetAppPath(), strFILENAME)

        ' Both the temp copy and the application-folder copy are removed before writing. A table
        ' list from an earlier run can never survive if this run stops early.
        pFileDelete(strFILENAME_BAT, "")
        pFileDelete(strFILENAME_BAT_NowMove, "")

        ' コピー先ファイルが使用中になっていたら、中止する。
        pRetVal = pChk_File(strFILENAME_BAT_NowMove)
        ' The target was just deleted, so any result other than failed means the file is still
        ' there and could not be removed. The method then stops before opening anything.
        If pRetVal <> eRetCode.failed Then
            strMassage = "出力先ファイルが使用中のようです."
            strMassage &= " " & strFILENAME
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMassage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Exit Sub
        End If

        Try
            '書込みファイルを開く
            '第２引数 : (省略時 : False)上書きしない=False。上書きする=True
            '第３引数 : 文字・エンコーディング
            objFile = New System.IO.StreamWriter(strFILENAME_BAT, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            ' This flag is set only after the StreamWriter constructor succeeds. Finally then
            ' calls Close only on a writer that really exists.
            bolFile_Open = True

            ' コメント
            With objFile
                ' ECHO OFF 
                .WriteLine("ECHO OFF")
                ' 空白行
                .WriteLine("")

                ' ----#----#----#----#----#----#----#----#----
                ' コメント（固定）
                .WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")

                ' VACUUM対象テーブル一括作成
                .WriteLine("REM VACUUM ")
                ' 実行日時
                .WriteLine("REM DATE         : " & Now.ToString(pFORMAT_DATE_YMDTIME))
                ' アプリケーション名
                .WriteLine("REM Application  : " & pGetAppExeName())
                ' REM lines are comments to cmd. This header only records when and by which build
                ' the batch was made.
                .WriteLine("REM Vearkon      : " & pGetAppVersion(True))

                .WriteLine("REM ")
                ' The size threshold is only noted here. The tables actually written below are
                ' chosen by the check column of the grid, not by this number.
                .WriteLine("REM 前回との差分 : " & txtVACUUM_Num.Text & " MB以上")

                '----'#----#----#----#----#----#----#----#
                '-- コメント（固定）
                .WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")

                ' 空白行
                .WriteLine("")
                .WriteLine("REM パッチファイルがある、カレントディレクトリに移動。")
                ' %~dp0 expands to the drive and folder of the running batch, and /d also switches
                ' drive. The relative .\log paths therefore land beside the batch, whatever folder
                ' it was started from.
                .WriteLine("cd /d %~dp0")
                .WriteLine("")

                ' On a second run the folder already exists. MKDIR then prints an error, and the
                ' batch carries on.
                .WriteLine("MKDIR .\log")

                .WriteLine("")
                .WriteLine("REM ログ出力変数の設定")
                ' These lines build a time stamp for the log name. %date:/=% strips the slashes
                ' from the date. %time: =0% turns the leading space of a one-digit hour into 0, so
                ' " 9:05:07.12" becomes "09:05:07.12". From that, HH=09, MN=05 and SS=07, giving
                ' TIME_NUM=090507.
                .WriteLine("SET YYYYMMDD=%date:/=%")
                .WriteLine("SET TIME2=%time: =0%")
                .WriteLine("SET HH=%TIME2:~0,2%")
                .WriteLine("SET MN=%TIME2:~3,2%")
                .WriteLine("SET SS=%TIME2:~6,2%")
                .WriteLine("")
                .WriteLine("SET TIME_NUM=%HH%%MN%%SS%")
                ' TABLE_NAME only labels the log file here. It is not a database table.
                .WriteLine("SET TABLE_NAME=VACUUM")


                ' 空白行
                .WriteLine("")

                .WriteLine("REM データベースの接続情報")
                .WriteLine("SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim())
                .WriteLine("SET USER_NAME=" & txtNpgSQLUserName.Text.Trim())
                .WriteLine("SET DB_NAME=" & txtNpgSQLDbName.Text.Trim())
                ' The password is not put into the batch. PutPassFile writes it to a pgpass file
                ' and returns its path, and psql reads the PGPASSFILE variable to find it.
                .WriteLine("SET PGPASSFILE=" & PutPassFile())

                ' 空白行
                .WriteLine("")
                .WriteLine("REM ログファイル名")
                ' The log name is set after YYYYMMDD and TIME_NUM exist. cmd expands %...% as it
                ' reads each line, so both values are already filled in.
                .WriteLine("SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt")

                .WriteLine("")
                ' A single > creates or empties the log for this run. Every later line appends
                ' with >>.
                .WriteLine("ECHO START : %DATE% %TIME% > %LOG_FILE%")
                .WriteLine("ECHO. >> %LOG_FILE%")

                .WriteLine("")
                .WriteLine("REM VACUUM")
                .WriteLine("REM Table Name : Newest : Previous : Diff Size")

                ' Every grid row is visited. Only rows whose check cell reads as pMSG_MARK_CHECK
                ' get a log line and a psql call, and unchecked rows add nothing.
                For intRow = 0 To objGrid.Rows.Count - 1
                    strNowTask = pIn2String(objGrid.Item(COL_CHECK, intRow).Value, False, "", False)
                    If strNowTask = pMSG_MARK_CHECK Then

                        ' intCrCounter counts the tables written. After the loop it decides the
                        ' empty-list message and the warning.
                        intCrCounter = intCrCounter + 1

                        strTableName = pIn2String(objGrid.Item(COL_TABLE_NAME, intRow).Value, False, "", False)
                        ' The three size cells are read as numbers through pIn2Number. They are
                        ' only used for the log line, not for choosing the table.
                        dblSize_Newest = pIn2Number(objGrid.Item(COL_TOTAL_SIZE, intRow).Value)
                        dblSize_Previous = pIn2Number(objGrid.Item(COL_TOTAL_SIZE_PREV, intRow).Value)
                        dblSize_Diff = pIn2Number(objGrid.Item(COL_DIFF_SIZE, intRow).Value)

                        ' "#,0" gives thousands separators and no decimals, so 1234567.8 prints as
                        ' "1,234,568". Each figure goes through pAddLeftSpace with width 10 so the
                        ' columns line up in the log.
                        strNowTask = strTableName & " : " & pAddLeftSpace(dblSize_Newest.ToString("#,0"), 10) & _
                                                            " : " & pAddLeftSpace(dblSize_Previous.ToString("#,0"), 10) & _
                                                            " : " & pAddLeftSpace(dblSize_Diff.ToString("#,0"), 10)
                        .WriteLine("ECHO " & strNowTask & " >> %LOG_FILE% ")

                        ' When chkPara is ticked, each table gets VACUUM (VERBOSE, ANALYZE), which
                        ' also refreshes planner statistics. Otherwise it gets a plain VACUUM.
                        If chkPara.Checked = False Then
                            strNowTask = "VACUUM " & strTableName
                        Else
                            strNowTask = "VACUUM (VERBOSE, ANALYZE) " & strTableName
                        End If

                        .WriteLine("ECHO " & strNowTask)
                        .WriteLine("ECHO " & strNowTask & "  : %DATE% %TIME% >> %LOG_FILE% ")

                        ' The SQL is passed to psql -c inside double quotes. Only stderr is
                        ' appended to the log (2>>), which includes psql's error and notice output
                        ' such as the VERBOSE report.
                        .WriteLine("psql -h %HOST_NAME% -U %USER_NAME% -d %DB_NAME% -c """ & strNowTask & """  2>> %LOG_FILE%")
                        .WriteLine("ECHO.")
                        ' The caret escapes > for cmd. ECHO then writes a literal "-->" instead of
                        ' treating > as a redirection.
                        .WriteLine("ECHO --^> " & strTableName & " : %DATE% %TIME% >> %LOG_FILE% ")

                        .WriteLine("ECHO. >> %LOG_FILE% ")
                        .WriteLine("ECHO. >> %LOG_FILE% ")

                    Else
                        ' チェックなし
                    End If
                Next

                '------------------------------------------------------------------
                ' 空白行
                .WriteLine("")
                ' The count is written both as a REM and to the log. A run with no checked rows
                ' still leaves a START/END log that shows zero.
                .WriteLine("REM  VACUUM Count = " & intCrCounter.ToString())
                .WriteLine("ECHO VACUUM.Count = " & intCrCounter.ToString() & " >> %LOG_FILE% ")
                ' With no checked tables, the batch still writes its header, its log lines and
                ' this notice to the screen and the log. It just makes no psql calls.
                If intCrCounter <= 0 Then
                    .WriteLine("ECHO VACUUM.対象のテーブルはありませんでした.")
                    .WriteLine("ECHO VACUUM.対象のテーブルはありませんでした.  >> %LOG_FILE% ")
                End If

                .WriteLine("")
                .WriteLine("ECHO. >> %LOG_FILE%")
                .WriteLine("ECHO END   : %DATE% %TIME% >> %LOG_FILE%")
                .WriteLine("ECHO. >> %LOG_FILE%")
                '------------------------------------------------------------------

                '-- コメント（固定）
                .WriteLine("")
                .WriteLine("REM ----#----#----#----#----#----#----#----#----#----#")

                '---- End of Macro
                .WriteLine("")
                .WriteLine("REM End Of File")

                ' An empty list sets bolErr, but the move in Finally depends only on bolFile_Err.
                ' The batch with no VACUUM lines is therefore still moved into place.
                If intCrCounter <= 0 Then
                    strMassage = "putbatfile_VACUUMlist.で処理メッセージがありました."
                    strMassage &= vbNewLine & "VACUUM.対象はありませんでした."
                    If mbolAutoRun = False Then
                        MessageBox.Show(Me, strMassage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    AddLog(strMassage.Replace(vbNewLine, ""), True, False)
                    bolErr = True
                End If

            End With
        Catch ex As Exception
            ' Only an exception counts as a file error here. It sets bolFile_Err, which stops the
            ' partly written temp batch from being moved.
            strMassage = "putbatfile_VACUUMlist.でエラーがありました."
            strMassage = strMassage & vbNewLine & " " & ex.Message
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMassage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            AddLog(strMassage.Replace(vbNewLine, ""), True, True)
            bolErr = True
            bolFile_Err = True
        Finally
            ' Closing comes before the move so the writer's buffer is flushed and the file is
            ' released.
            If bolFile_Open = True Then
                objFile.Close()
            End If

            ' バッチファイルを作成したら、コピー先にコピーする。書込み中のエラーでは、途中までのファイルは移さない。
            If bolFile_Err = False Then
                ' pFileMove takes the finished batch from the temp folder to the application
                ' folder deleted earlier. That is the path the runner batch calls.
                pFileMove(strFILENAME_BAT, strFILENAME_BAT_NowMove)
            End If
        End Try

    End Sub

    '========================================================================================
    '機能      : VACUUMバッチファイル作成
    '========================================================================================
    Private Sub putbatfile_VACCUMApp()

        ' PATH_APP in the generated batch is this folder, the same one putbatfile_VACUUMlist moves
        ' its batch into. The final CALL therefore finds the freshly made VACUUM batch.
        Dim strPath_Temp As String = pGetPath2Temp()
        Dim strPath_App As String = pGetAppPath()
        Dim strFILENAME As String = ""
        ' strTask holds only the VACUUM batch name from GetBatVACUUMname. The runner calls that
        ' name after the application has rebuilt it.
        Dim strTask As String = GetBatVACUUMname()

        Dim strFILENAME_BAT As String = ""
        Dim strFILENAME_BAT_NowMove As String = ""
        Dim strMassage As String = ""
        Dim strKeyParam As String = ""

        Dim objFile As System.IO.StreamWriter = Nothing
        Dim bolFile_Open As Boolean = False

        Dim intLoop As Integer = 0
        Dim intCrCounter As Integer = 0
        ' This suffix tells connections apart. For user "app" and database "sales" it is
        ' "_app-sales", which gives "_batVACUUM_CreateBatFile_app-sales.bat".
        Dim strDbName_Suffix As String = "_" & txtNpgSQLUserName.Text.Trim & "-" & txtNpgSQLDbName.Text.Trim
        Dim bolErr As Boolean = False

        ' バッチファイル名
        If chkAddDbName.Checked = False Then
            strFILENAME = "_batVACUUM_CreateBatFile.bat"
        Else
            strFILENAME = "_batVACUUM_CreateBatFile" & strDbName_Suffix & ".bat"
            ' pReplaceInvalidChar runs only on the suffixed name, since user and database names
            ' may hold characters a file name cannot take. The fixed name needs no cleaning.
            strFILENAME = pReplaceInvalidChar(strFILENAME, False)
        End If

        strFILENAME_BAT = pAdd_PathFileNet(strPath_Temp, strFILENAME)

        ' コピー先フォルダに先にファイルがあれば、バッチファイルを初期化する。
        strFILENAME_BAT_NowMove = pAdd_PathFileNet(pGetAppPath(), strFILENAME)

        pFileDelete(strFILENAME_BAT, "")
        pFileDelete(strFILENAME_BAT_NowMove, "")

        ' コピー先ファイルが使用中になっていたら、中止する。
        pRetVal = pChk_File(strFILENAME_BAT_NowMove)
        ' As in putbatfile_VACUUMlist, any result other than failed after the delete means the old
        ' runner is still present. The method stops without writing.
        If pRetVal <> eRetCode.failed Then
            strMassage = "出力先ファイルが使用中のようです."
            strMassage &= " " & strFILENAME
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMassage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Exit Sub
        End If


        Try

            '書込みファイルを開く
            '第２引数 : (省略時 : False)上書きしない=False。上書きする=True
            '第３引数 : 文字・エンコーディング
            objFile = New System.IO.StreamWriter(strFILENAME_BAT, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            ' This flag guards the Close in Finally, so Close is never called on a writer whose
            ' constructor threw.
            bolFile_Open = True

            ' コメント
            With objFile

                .WriteLine("ECHO OFF")
                ' 空白行
                .WriteLine("")

                ' ----#----#----#----#----#----#----#----#----
                ' コメント（固定）
                .WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")

                ' VACUUM対象テーブル一括作成
                .WriteLine("REM DATE        : " & Now.ToString(pFORMAT_DATE_YMDTIME))
                .WriteLine("REM Application : " & pGetAppExeName)
                .WriteLine("REM Vearkon     : " & pGetAppVersion(True))
                .WriteLine("REM VACCUM      : ")

                '----'#----#----#----#----#----#----#----#
                '-- コメント（固定）
                .WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")

                ' 空白行
                .WriteLine("")
                .WriteLine("REM パッチファイルがある、カレントディレクトリに移動。")
                .WriteLine("cd /d %~dp0")
                .WriteLine("")

                .WriteLine("REM データベースの接続情報")
                .WriteLine("")
                .WriteLine("SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim())
                .WriteLine("SET USER_NAME=" & txtNpgSQLUserName.Text.Trim())
                .WriteLine("SET DB_NAME=" & txtNpgSQLDbName.Text.Trim())
                .WriteLine("SET PGPASSFILE=" & PutPassFile())

                ' 空白行
                .WriteLine("")
                .WriteLine("")

                ' アプリケーションパスの追加
                .WriteLine("REM " & pGetAppExeName & " のフォルダを入力してください.")
                ' PATH_APP is written as a full path, with a REM asking for the folder. The CALL
                ' lines use it, so the runner can be started from another folder if this line is
                ' edited.
                .WriteLine("SET PATH_APP=" & strPath_App)
                ' 空白行
                .WriteLine("")

                ' The runner starts this same application with /S:AUTO, the host and the database,
                ' plus the mode and VACUUM keys. That run rebuilds the VACUUM batch from current
                ' data before it is called.
                strKeyParam = "/S:AUTO /H:%HOST_NAME% /D:%DB_NAME% " & mKEY_PARA_MODE & mKEY_PARA_VACCUM
                ' The path and exe name are wrapped in double quotes, so a PATH_APP containing
                ' spaces still works.
                .WriteLine("CALL ""%PATH_APP%\" & pGetAppExeName & """ " & strKeyParam)

                ' 空白行
                .WriteLine("")
                .WriteLine("REM 30秒.休憩")
                ' TIMEOUT 30 pauses the runner for 30 seconds between the application run and the
                ' CALL of its output batch.
                .WriteLine("TIMEOUT 30")

                ' 空白行
                .WriteLine("")
                .WriteLine("REM 作成された、VACUUMのバッチファイルを実行する.")
                ' This CALL runs the batch that putbatfile_VACUUMlist writes under the
                ' GetBatVACUUMname name. The two methods must keep producing the same file name
                ' and folder.
                .WriteLine("CALL ""%PATH_APP%\" & strTask & """")

                '---- End of Macro
                .WriteLine("")
                .WriteLine("REM End Of File")

            End With
        Catch ex As Exception
            strMassage = "putbatfile_VACCUMApp.でエラーがありました."
            strMassage = strMassage & vbNewLine & " " & ex.Message
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMassage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            AddLog(strMassage.Replace(vbNewLine, ""), True, True)
            bolErr = True
        Finally
            If bolFile_Open = True Then
                objFile.Close()
            End If

            ' バッチファイルを作成したら、コピー先にコピーする。書込み中のエラーでは、途中までのファイルは移さない。
            If bolErr = False Then
                ' bolErr is set only in Catch. The runner is moved after any write that raised no
                ' exception.
                pFileMove(strFILENAME_BAT, strFILENAME_BAT_NowMove)
            End If
        End Try

    End Sub

    '========================================================================================
    '機能      : psql のパスワードファイル（ユーザーの AppData\postgresql\pgpass.conf）に
    '            接続先の行を書き、そのパスを返す。バッチファイルにはパスワードを書かず、
    '            SET PGPASSFILE= でこのファイルを指す。
    '========================================================================================
    Private Function PutPassFile() As String
        ' The folder is created by pCreateFolder if needed before the file is read or written.
        Dim strFolder As String = pAdd_PathFileNet(pGetPath2AppData(), "postgresql")
        Dim strPathFile As String = pAdd_PathFileNet(strFolder, "pgpass.conf")
        Dim strFields() As String = {txtNpgSQLHostName.Text, txtNpgSQLPort.Text, txtNpgSQLDbName.Text,
                                     txtNpgSQLUserName.Text, txtNpgSQLPassword.Text}
        Dim objLines As New List(Of String)

        ' 行は host:port:database:username:password。項目の中の \ と : には \ を付ける。
        For intNum As Integer = 0 To strFields.Length - 1
            ' Each field is trimmed, then backslashes are doubled before colons are escaped.
            ' Escaping in the other order would double the backslash just added to a colon. For
            ' example, host "a:b" becomes "a\:b".
            strFields(intNum) = strFields(intNum).Trim().Replace("\", "\\").Replace(":", "\:")
        Next
        ' The key is the first four fields (host, port, database, user) joined with ":" plus a
        ' closing ":". For "db1", "5432", "sales", "app" it is "db1:5432:sales:app:".
        Dim strKey As String = String.Join(":", strFields, 0, 4) & ":"

        pCreateFolder(strFolder)
        If System.IO.File.Exists(strPathFile) Then
            objLines.AddRange(System.IO.File.ReadAllLines(strPathFile))
        End If
        ' psql は最初に合う行を使うので、同じ接続先の古い行を除いて先頭に書く。
        objLines.RemoveAll(Function(s) s.StartsWith(strKey))
        ' The new line goes first so psql, which takes the first matching line, picks it ahead of
        ' any broader wildcard entries further down.
        objLines.Insert(0, strKey & strFields(4))
        ' The whole file is rewritten with the old lines in their original order after the new
        ' one. The returned path is what the batch files put into PGPASSFILE.
        System.IO.File.WriteAllLines(strPathFile, objLines)
        Return strPathFile
    End Function

    '========================================================================================
    '機能      : 履歴登録用のバッチファイル作成
    '引数      : Byval intNum As enumCreate
    '
    '返り値    : eRetCode.ok=OK、eRetCode.failed=NG
    '========================================================================================
    Private Function putbatfile_Task(ByVal intNum As enumCreate) As eRetCode

        ' The result starts as failed. The early Exit Function and the Catch path both return
        ' failed, and only the full success path sets ok.
        putbatfile_Task = eRetCode.failed

        ' データベースのデータアクセスファイル（ユーザー名-データベース名.txt）
        Dim strPath_Temp As String = pGetPath2Temp()
        ' Both the batch and the SQL file end up in pGetPath2Exe(), not in the application path
        ' used by the VACUUM batches.
        Dim strPath_Exe As String = pGetPath2Exe()
        ' The temp names carry the time to the second, so two calls within the same second share
        ' these names. The deletes that follow clear any such leftovers.
        Dim strFILENAME_TXT_TEMP As String = pAdd_PathFileNet(strPath_Temp, "temp_" & Now.ToString("yyyyMMddHHmmss") & ".txt")
        Dim strFILENAME_TXT_SQL As String = pAdd_PathFileNet(strPath_Temp, "tempSQL_" & Now.ToString("yyyyMMddHHmmss") & ".txt")
        Dim strFILENAME_BAT As String = ""
        Dim strFILENAME_BAT_NowMove As String = ""
        Dim strFILENAME_SQL_NowMove As String = ""
        Dim strDbName_Suffix As String = "_" & txtNpgSQLUserName.Text.Trim & "-" & txtNpgSQLDbName.Text.Trim

        Dim strTask As String = ""
        Dim strSQLInSart As String = ""
        Dim strMessage As String = ""
        Dim objFile As System.IO.StreamWriter = Nothing
        Dim bolFile_Open As Boolean = False
        ' lblMsg starts as lbl04 so it always refers to a label. Each branch then picks the label
        ' that shows this task's success. On failure the label is left as it was.
        Dim lblMsg As Label = lbl04

        ' 前の出荷物の処理ファイルを削除する。
        pFileDelete(strFILENAME_TXT_TEMP, "")
        pFileDelete(strFILENAME_TXT_SQL, "")

        ' バッチファイル
        If intNum = enumCreate.c05_bat_funcHIS_INDEX Then
            ' The output is named ".bat.txt", with the user and database suffix. For user "app"
            ' and database "sales" on the index task it is
            ' "_batTask_HisIndexSize_app-sales.bat.txt".
            strFILENAME_BAT = mFILE_BAT_HIS_INDEX & strDbName_Suffix & ".bat.txt"
        Else
            strFILENAME_BAT = mFILE_BAT_HIS_PG_STAT & strDbName_Suffix & ".bat.txt"
            ' SQL文
            strFILENAME_SQL_NowMove = pAdd_PathFileNet(strPath_Exe, mFILE_SQL_HIS_PG_STAT)
        End If
        ' pReplaceInvalidChar is applied to the file name only, before the exe folder is joined
        ' on.
        strFILENAME_BAT_NowMove = pAdd_PathFileNet(strPath_Exe, pReplaceInvalidChar(strFILENAME_BAT, False))

        ' ファイルの存在確認
        pRetVal = pChk_File(strFILENAME_BAT_NowMove.Replace(".txt", ""))
        If pRetVal = eRetCode.ok Then
            strMessage = "putbatfile_Task.で処理エラーがありました."
            strMessage &= vbNewLine & "ファイルが既に存在しています."
            strMessage = strMessage & vbNewLine & "フォルダ : " & strPath_Exe
            strMessage = strMessage & vbNewLine & "ファイル : " & strFILENAME_BAT.Replace(".txt", "")
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' The ".bat" is left alone, and nothing is written or deleted on this path.
            Exit Function

        End If


        ' バッチファイル
        pFileDelete(strFILENAME_BAT_NowMove, "")
        ' SQL文
        pFileDelete(strFILENAME_SQL_NowMove, "")

        Try

            '----#----#----#----#----#----#----#----#----#----
            ' バッチファイル
            If intNum = enumCreate.c05_bat_funcHIS_INDEX Then
                ' インデックスの使用数の登録のバッチ:c05_bat_funcHIS_INDEX
                lblMsg = lbl04
                ' This text starts with vbNewLine, so the written batch begins with an empty line
                ' before ECHO OFF.
                strTask = vbNewLine & "ECHO OFF"
                strTask &= vbNewLine & "CLS"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM パッチファイルがある、カレントディレクトリに移動。"
                strTask &= vbNewLine & "cd /d %~dp0"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine & "SET TABLE_NAME=_HIS_INDEX_SIZE"
                ' At this point YYYYMMDD and TIME_NUM are not yet set. LOG_FILE is assigned again
                ' after them, and cmd expands %...% when each line is read, so the later line
                ' gives the dated name.
                strTask &= vbNewLine & "SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine

                strTask &= vbNewLine & "SET YYYYMMDD=%date:/=%"
                strTask &= vbNewLine & "SET TIME2=%time: =0%"
                strTask &= vbNewLine & "SET HH=%TIME2:~0,2%"
                strTask &= vbNewLine & "SET MN=%TIME2:~3,2%"
                strTask &= vbNewLine & "SET SS=%TIME2:~6,2%"
                strTask &= vbNewLine
                strTask &= vbNewLine & "SET TIME_NUM=%HH%%MN%%SS%"
                strTask &= vbNewLine
                strTask = strTask & vbNewLine & "SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim()
                strTask = strTask & vbNewLine & "SET USER_NAME=" & txtNpgSQLUserName.Text.Trim()
                strTask = strTask & vbNewLine & "SET DB_NAME=" & txtNpgSQLDbName.Text.Trim()
                ' PutPassFile runs while the text is built, so the pgpass entry is refreshed each
                ' time the batch is generated, not when it runs.
                strTask = strTask & vbNewLine & "SET PGPASSFILE=" & PutPassFile()

                strTask &= vbNewLine
                strTask &= vbNewLine & "MKDIR .\log"
                strTask &= vbNewLine
                strTask &= vbNewLine & "SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt"

                strTask &= vbNewLine
                strTask &= vbNewLine & "ECHO START : %DATE% %TIME% > %LOG_FILE%"
                strTask &= vbNewLine & "ECHO. >> %LOG_FILE%"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM PG_STAT_ALL_TABLES."
                ' 実行タスクの追加
                strTask &= vbNewLine
                ' The index task is a single server-side call, func_HIS_INDEX_SIZE, run through
                ' psql -c. Only stderr is appended to the log.
                strTask &= vbNewLine & "psql -h %HOST_NAME% -U %USER_NAME% -d %DB_NAME% -c ""Select func_HIS_INDEX_SIZE();""  2>> %LOG_FILE%"
                strTask &= vbNewLine
                strTask &= vbNewLine
                '----'#----#----#----#----#----#----#----#----#
                strTask &= vbNewLine & "ECHO END   : %DATE% %TIME% >> %LOG_FILE%"
                strTask &= vbNewLine & "ECHO. >> %LOG_FILE%"
                '----'#----#----#----#----#----#----#----#
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine
                ' timeout 10 pauses 10 seconds at the end so the console window stays open
                ' briefly.
                strTask &= vbNewLine & "timeout 10"


            Else
                ' The PG_STAT path writes two files: this batch and the INSERT script it runs.
                lblMsg = lbl05
                strTask = vbNewLine & "ECHO OFF"
                strTask &= vbNewLine & "CLS"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM パッチファイルがある、カレントディレクトリに移動。"
                strTask &= vbNewLine & "cd /d %~dp0"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine & "SET TABLE_NAME=_HIS_PG_STAT_ALL_TABLES"
                strTask &= vbNewLine & "SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine

                strTask &= vbNewLine & "SET YYYYMMDD=%date:/=%"
                strTask &= vbNewLine & "SET TIME2=%time: =0%"
                strTask &= vbNewLine & "SET HH=%TIME2:~0,2%"
                strTask &= vbNewLine & "SET MN=%TIME2:~3,2%"
                strTask &= vbNewLine & "SET SS=%TIME2:~6,2%"
                strTask &= vbNewLine
                strTask &= vbNewLine & "SET TIME_NUM=%HH%%MN%%SS%"
                strTask &= vbNewLine
                strTask = strTask & vbNewLine & "SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim()
                strTask = strTask & vbNewLine & "SET USER_NAME=" & txtNpgSQLUserName.Text.Trim()
                strTask = strTask & vbNewLine & "SET DB_NAME=" & txtNpgSQLDbName.Text.Trim()
                strTask = strTask & vbNewLine & "SET PGPASSFILE=" & PutPassFile()

                strTask &= vbNewLine
                strTask &= vbNewLine & "MKDIR .\log"
                strTask &= vbNewLine
                strTask &= vbNewLine & "SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt"

                strTask &= vbNewLine
                strTask &= vbNewLine & "ECHO START : %DATE% %TIME% > %LOG_FILE%"
                strTask &= vbNewLine & "ECHO. >> %LOG_FILE%"
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM PG_STAT_ALL_TABLES."
                ' SQL の追加（SQL文ファイルを連結しない）
                strTask &= vbNewLine & "psql -h %HOST_NAME% -U %USER_NAME% -d %DB_NAME% -f .\" & mFILE_SQL_HIS_PG_STAT & " 2>> %LOG_FILE%"
                strTask &= vbNewLine

                '----'#----#----#----#----#----#----#----#
                strTask &= vbNewLine & "ECHO END   : %DATE% %TIME% >> %LOG_FILE%"
                strTask &= vbNewLine & "ECHO. >> %LOG_FILE%"
                '----'#----#----#----#----#----#----#----#
                strTask &= vbNewLine
                strTask &= vbNewLine & "REM ----#----#----#----#----#----#----#----#----#----#"
                strTask &= vbNewLine
                strTask &= vbNewLine & "timeout 10"

                ' The INSERT has no column list. The selected columns must stay in the same order
                ' as the columns of _HIS_PG_STAT_ALL_TABLES, starting with the date.
                strSQLInSart = vbNewLine & "INSERT INTO _HIS_PG_STAT_ALL_TABLES"
                strSQLInSart &= vbNewLine & " SELECT"
                strSQLInSart &= vbNewLine & "    current_date "
                strSQLInSart &= vbNewLine & " , a.RELID, a.SCHEMANAME, a.relname, a.SEQ_SCAN, a.SEQ_TUP_READ"
                strSQLInSart &= vbNewLine & " , a.IDX_SCAN, a.IDX_TUP_FETCH, a.N_TUP_INS, a.N_TUP_UPD, a.N_TUP_DEL"
                strSQLInSart &= vbNewLine & " , a.N_TUP_HOT_UPD, a.N_LIVE_TUP, a.N_DEAD_TUP, a.N_MOD_SINCE_ANALYZE, a.LAST_VACUUM"
                strSQLInSart &= vbNewLine & " , a.LAST_AUTOVACUUM, a.LAST_ANALYZE, a.LAST_AUTOANALYZE, a.VACUUM_COUNT, a.AUTOVACUUM_COUNT"
                strSQLInSart &= vbNewLine & " , a.ANALYZE_COUNT, a.AUTOANALYZE_COUNT"
                strSQLInSart &= vbNewLine & " , t.total_size"
                strSQLInSart &= vbNewLine & "  FROM PG_STAT_ALL_TABLES as a"
                ' The left join to the history on today's date and relid, with WHERE h.his_ymd is
                ' null, keeps only tables not yet recorded today. A second run on the same day
                ' inserts nothing new.
                strSQLInSart &= vbNewLine & "     LEFT OUTER JOIN _HIS_PG_STAT_ALL_TABLES as h"
                strSQLInSart &= vbNewLine & "         ON  current_date = h.his_ymd"
                strSQLInSart &= vbNewLine & "         AND a.RELID        = h.relid"
                ' The subquery gives each relid's total size from pg_total_relation_size, which
                ' counts indexes and TOAST. It is a left join, so a table missing from
                ' pg_statio_all_tables still gets a row with a null size.
                strSQLInSart &= vbNewLine & "     LEFT OUTER JOIN ("
                strSQLInSart &= vbNewLine & vbTab & "        SELECT relid"
                strSQLInSart &= vbNewLine & "             ,pg_total_relation_size(relid) AS total_size"
                strSQLInSart &= vbNewLine & vbTab & "        FROM pg_catalog.pg_statio_all_tables"
                strSQLInSart &= vbNewLine & "     ) as t"
                strSQLInSart &= vbNewLine & " " & vbTab & "ON a.relid = t.relid"
                strSQLInSart &= vbNewLine & " WHERE h.his_ymd is null"
            End If

            ' The batch text is written to the temp name first and closed before the move.
            ' pFileMove then places a complete file at the ".bat.txt" path.
            objFile = New System.IO.StreamWriter(strFILENAME_TXT_TEMP, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            objFile.WriteLine(strTask)
            objFile.Close()
            ' バッチファイルを作成する
            pFileMove(strFILENAME_TXT_TEMP, strFILENAME_BAT_NowMove)

            ' Only the PG_STAT path fills strSQLInSart, so the index task writes no SQL file.
            If strSQLInSart.Length <> 0 Then
                objFile = New System.IO.StreamWriter(strFILENAME_TXT_SQL, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                objFile.WriteLine(strSQLInSart)
                objFile.Close()
                ' SQL文ファイルを作成する
                pFileMove(strFILENAME_TXT_SQL, strFILENAME_SQL_NowMove)

            End If
            ' The success label is set only after every write and move finished without an
            ' exception.
            lblMsg.Text = mMSG_OK
            lblMsg.BackColor = Color.Blue
            lblMsg.ForeColor = Color.White

            putbatfile_Task = eRetCode.ok

        Catch ex As Exception
            ' The exception text is not included. The message and the log only say that the batch
            ' could not be made, and the function still returns failed.
            strMessage = "putbatfile_Task.でエラーがありました."
            strMessage &= vbNewLine & "バッチファイル作成に失敗しました."

            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            AddLog(strMessage.Replace(vbNewLine, ""), True, True)

        End Try

    End Function

End Class
