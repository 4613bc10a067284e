Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナによって生成されたコード "

  ''' <summary>
  ''' Generates Windows batch files that rebuild PostgreSQL indexes. putbatfile_ReINDEXList writes
  ''' one psql REINDEX INDEX command per checked grid row and logs the run, while
  ''' putbatfile_ReINDEXApp writes a driver batch that first runs this application in auto mode and
  ''' then calls the REINDEX list batch. Each generator deletes its old outputs and stops if
  ''' pChk_File returns anything other than eRetCode.failed. It then writes the file in Shift-JIS
  ''' into the temp folder and moves it into the application folder unless an exception occurred.
  ''' When mbolAutoRun is True, every message box is suppressed and the message only reaches AddLog
  ''' or is dropped.
  ''' </summary>
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Try/Finally makes sure the base form is still disposed even if disposing the component
    ' container throws.
    Try
      ' components is disposed only on an explicit Dispose call (disposing True), not during
      ' finalization.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub
#End Region

#Region "変数エリヤ"
  ''使用するキー

  'モード 
  'FULL . VACUUM FULL ANALYZE を 実行する。 動確用。
  'REINDEX . REINDEX INDEXのパッチファイルを作成する。ちームで共通に使ってもらう用のExe 

#End Region


#Region "REINDEX 用パッチの作成"
  ''' <summary>
  ''' REINDEX一覧のバッチファイルの作成
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub putbatfile_ReINDEXList()
    ' The REINDEX list file name comes from GetBatReINDEXname, the same name putbatfile_ReINDEXApp
    ' later CALLs, so the two outputs must stay in step.
    Dim strTemp_Path As String

    Dim OutFileName As String     ''ファイル名
    Dim OutPathFileName_Temp As String  '' パスファイル名        OutPathFileName_Temp
    Dim OutPathFileName_App As String   '' パスファイル名        OutPathFileName_App

    Dim strMSG As String

    Dim strIndexName As String = ""


    Dim strTableName As String = ""
    Dim dblSize_Newest As Double = 0
    Dim dblSize_Previous As Double = 0
    Dim dblSize_Diff As Double = 0

    Dim StreamWriter_clsOutput As StreamWriter = Nothing
    ' Set only after the StreamWriter is constructed, so Finally closes a writer only if one was
    ' actually opened.
    Dim blnStreamWriterOPEN_clsOutput As Boolean = False

    Dim intRow As Integer = 0
    ' Counts checked rows. At zero the batch still gets written, but with a no-target notice in
    ' place of psql commands.
    Dim intREINDEX_Count As Integer = 0 '' REINDEXするテーブルの数.
    Dim strChk As String = ""

    ' blnMSG marks both the no-target case and an exception. Only blnMSG_Error, set solely in
    ' Catch, decides whether the file is moved.
    Dim blnMSG As Boolean = False
    Dim blnMSG_Error As Boolean = False

    '' パス取得
    strTemp_Path = pGetPath2Temp()

    '' ファイル名の作成
    OutFileName = GetBatReINDEXname()

    ' The same file name is used in both folders: the batch is built in temp and moved to the
    ' application folder only after it has been written in full.
    OutPathFileName_Temp = pAdd_PathFileNet(strTemp_Path, OutFileName)
    OutPathFileName_App = pAdd_PathFileNet(pGetAppPath(), OutFileName)


    '''
    ''' 実行中のプロセスが作成している可能性があり、
    ''' 作成しているプロセスで上書きしてしまう為.
    ''' OutPathFileName_Temp を削除
    pFileDelete(OutPathFileName_Temp, "")
    ' Both copies are removed before the in-use check, so a leftover file from an earlier run is
    ' never appended to or moved over.
    pFileDelete(OutPathFileName_App, "")


    ''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''
    '' OutPathFileName_App が開いていたらエラー
    ''
    pRetVal = pChk_File(OutPathFileName_App)
    ' Writing goes ahead only when pChk_File returns eRetCode.failed. Any other result is treated
    ' as the destination being held open.
    If pRetVal = eRetCode.failed Then
    Else
      ''''''''''''
      ''''''''''''
      '' 出力先ファイルが使用中のようです.
      ''   %s
      strMSG = "出力先ファイルが使用中のようです."
      strMSG = strMSG & " " & OutFileName
      '''
      If mbolAutoRun = True Then
      Else
        MessageBox.Show(Me, strMSG,
                        "確認",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)
      End If
      ' Leaving before the Try means no file is created and no move is attempted.
      Exit Sub
    End If
    ''
    ''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''

    Try

      ''
      StreamWriter_clsOutput = New StreamWriter(OutPathFileName_Temp, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
      blnStreamWriterOPEN_clsOutput = True

      StreamWriter_clsOutput.WriteLine("ECHO OFF")
      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
      StreamWriter_clsOutput.WriteLine("REM VACUUM ")
      StreamWriter_clsOutput.WriteLine("REM DATE         : " & Now.ToString(pFORMAT_DATE_YMDTIME))
      StreamWriter_clsOutput.WriteLine("REM Application  : " & pGetAppExeName())
      StreamWriter_clsOutput.WriteLine("REM Vearkon      : " & pGetAppVersion(True))
      StreamWriter_clsOutput.WriteLine("REM ")
      ' The MB threshold is only recorded here. Rows are selected by their check column, not by
      ' comparing sizes.
      StreamWriter_clsOutput.WriteLine("REM 前回との差分 : " & txtVACUUM_Num.Text & " MB以上")
      StreamWriter_clsOutput.WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM パッチファイルがある、カレントディレクトリに移動。")
      ' /d switches drive as well as directory, so the relative .\log paths below resolve next to
      ' the batch file wherever it is launched from.
      StreamWriter_clsOutput.WriteLine("cd /d %~dp0")
      StreamWriter_clsOutput.WriteLine("")

      ' If the folder already exists, MKDIR prints an error but the script goes on.
      StreamWriter_clsOutput.WriteLine("MKDIR .\log")
      StreamWriter_clsOutput.WriteLine("")


      StreamWriter_clsOutput.WriteLine("REM ログ出力変数の設定")
      ' Removing the slashes turns the date into a digits-only string for the log file name.
      StreamWriter_clsOutput.WriteLine("SET YYYYMMDD=%date:/=%")
      ' Spaces become zeros so that single-digit hours pad. For example, " 9:05:07.12" becomes
      ' "09:05:07.12", which gives HH=09, MN=05, SS=07 and TIME_NUM=090507.
      StreamWriter_clsOutput.WriteLine("SET TIME2=%time: =0%")
      StreamWriter_clsOutput.WriteLine("SET HH=%TIME2:~0,2%")
      StreamWriter_clsOutput.WriteLine("SET MN=%TIME2:~3,2%")
      StreamWriter_clsOutput.WriteLine("SET SS=%TIME2:~6,2%")

      StreamWriter_clsOutput.WriteLine("")

      StreamWriter_clsOutput.WriteLine("SET TIME_NUM=%HH%%MN%%SS%")
      ' TABLE_NAME is fixed to REINDEX and only feeds the log file name.
      StreamWriter_clsOutput.WriteLine("SET TABLE_NAME=REINDEX")


      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM データベースの接続情報")

      ' Connection values are trimmed and written unquoted, exactly as typed in the form.
      StreamWriter_clsOutput.WriteLine("SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim())
      StreamWriter_clsOutput.WriteLine("SET USER_NAME=" & txtNpgSQLUserName.Text.Trim())
      StreamWriter_clsOutput.WriteLine("SET DB_NAME=" & txtNpgSQLDbName.Text.Trim())
      ' psql reads the PGPASSFILE environment variable, so the password comes from the file that
      ' PutPassFile returns rather than from the command line.
      StreamWriter_clsOutput.WriteLine("SET PGPASSFILE=" & PutPassFile())

      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM ログファイル名")
      '''
      '''''''''''''''''''
      ''' 出力ファイル名の作成
      ''' パッチ名 + 日付 + 時間 + .log
      StreamWriter_clsOutput.WriteLine("SET LOG_FILE=.\log\log_%TABLE_NAME%_%YYYYMMDD%_%TIME_NUM%.txt")

      StreamWriter_clsOutput.WriteLine("")
      ' A single > creates or truncates the log at start. Every later line appends with >>.
      StreamWriter_clsOutput.WriteLine("ECHO START : %DATE% %TIME% > %LOG_FILE%")
      StreamWriter_clsOutput.WriteLine("ECHO. >> %LOG_FILE%")


      StreamWriter_clsOutput.WriteLine("")


      StreamWriter_clsOutput.WriteLine("REM VACUUM")
      StreamWriter_clsOutput.WriteLine("REM Table Name : Newest : Previous : Diff Size")

      ' Every grid row is visited, and rows without the check mark are skipped.
      For intRow = 0 To objGrid.Rows.Count - 1

        strChk = pIn2String(objGrid.Item(COL_CHECK, intRow).Value, False, "", False)

        If strChk <> pMSG_MARK_CHECK Then
          Continue For
        End If

        intREINDEX_Count = intREINDEX_Count + 1

        strTableName = pIn2String(objGrid.Item(COL_TABLE_NAME, intRow).Value, False, "", False)
        strIndexName = pIn2String(objGrid.Item(COL_INDEX_NAME, intRow).Value, False, "", False)
        ' Sizes are taken as shown in the grid. The difference is read from its own column, not
        ' recomputed from Newest minus Previous.
        dblSize_Newest = pIn2Number(objGrid.Item(COL_TOTAL_SIZE, intRow).Value)
        dblSize_Previous = pIn2Number(objGrid.Item(COL_TOTAL_SIZE_PREV, intRow).Value)
        dblSize_Diff = pIn2Number(objGrid.Item(COL_DIFF_SIZE, intRow).Value)

        ' Each size is formatted with "#,0" (1234567.8 becomes "1,234,568") and padded through
        ' pAddLeftSpace to width 10, so the log columns line up.
        strChk = strTableName & " : " & pAddLeftSpace(dblSize_Newest.ToString("#,0"), 10) & " : " & pAddLeftSpace(dblSize_Previous.ToString("#,0"), 10) & " : " & pAddLeftSpace(dblSize_Diff.ToString("#,0"), 10)

        StreamWriter_clsOutput.WriteLine("ECHO " & strChk & " >> %LOG_FILE% ")

        strChk = "REINDEX INDEX " & strIndexName

        ' The first ECHO shows progress on the console. The second appends the same line, with a
        ' timestamp, to the log.
        StreamWriter_clsOutput.WriteLine("ECHO " & strTableName & " : " & strChk)
        StreamWriter_clsOutput.WriteLine("ECHO " & strTableName & " : " & strChk & "  : %DATE% %TIME% >> %LOG_FILE% ")

        ' psql -c runs the single REINDEX statement. Only stderr is appended to the log, so
        ' failures are recorded while normal output goes to the console.
        StreamWriter_clsOutput.WriteLine("psql -h %HOST_NAME% -U %USER_NAME% -d %DB_NAME% -c """ & strChk & """  2>> %LOG_FILE%")

        StreamWriter_clsOutput.WriteLine("ECHO.")
        ' The caret escapes >, so ECHO prints the arrow instead of redirecting.
        StreamWriter_clsOutput.WriteLine("ECHO --^> " & strTableName & " : %DATE% %TIME% >> %LOG_FILE% ")
        StreamWriter_clsOutput.WriteLine("ECHO. >> %LOG_FILE% ")
        StreamWriter_clsOutput.WriteLine("ECHO. >> %LOG_FILE% ")

      Next

      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM  REINDEX Count : " & intREINDEX_Count.ToString())
      StreamWriter_clsOutput.WriteLine("ECHO REINDEX.Count = " & intREINDEX_Count.ToString() & " >> %LOG_FILE% ")
      ' The empty True branch means only a zero count writes the notice, to both the console and
      ' the log.
      If intREINDEX_Count > 0 Then
      Else
        StreamWriter_clsOutput.WriteLine("ECHO REINDEX.対象のテーブルはありませんでした.")
        StreamWriter_clsOutput.WriteLine("ECHO REINDEX.対象のテーブルはありませんでした.  >> %LOG_FILE% ")
      End If


      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("ECHO. >> %LOG_FILE%")
      StreamWriter_clsOutput.WriteLine("ECHO END   : %DATE% %TIME% >> %LOG_FILE%")
      StreamWriter_clsOutput.WriteLine("ECHO. >> %LOG_FILE%")


      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM ----#----#----#----#----#----#----#----#----#----#")
      StreamWriter_clsOutput.WriteLine("")

      StreamWriter_clsOutput.WriteLine("REM End Of File")

      '''
      '''''''''''''''''''''''''''''''''''
      If intREINDEX_Count > 0 Then
      Else
        '' REINDEXするテーブルがありませんでした.
        strMSG = "putbatfile_ReINDEXList.で処理メッセージがありました."
        ' With no targets the batch is still moved into place. The user and the application log
        ' are told that nothing was selected.
        strMSG = strMSG & vbCrLf & "REINDEX.対象はありませんでした."
        If mbolAutoRun = True Then
        Else
          MessageBox.Show(Me, strMSG,
                          "確認",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Exclamation)
        End If

        ' Line breaks are stripped so the log entry stays on one line.
        Call AddLog(strMSG.Replace(vbCrLf, ""), True, False)

        ''REINDEX.対象のテーブルはありませんでした.
        blnMSG = True   ''エラー
      End If

    Catch ex As Exception

      ' Any failure while writing lands here, including encoding lookup or I/O errors.
      strMSG = "putbatfile_ReINDEXList.でエラーがありました."
      strMSG = strMSG & vbCrLf & " " & ex.Message
      If mbolAutoRun = True Then
      Else
        MessageBox.Show(Me, strMSG,
                        "確認",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation)
      End If

      Call AddLog(strMSG.Replace(vbCrLf, ""), True, True)

      blnMSG = True   ''エラー
      ' This flag alone stops Finally from moving a partly written batch into the application
      ' folder.
      blnMSG_Error = True
    Finally

      ' Close flushes the buffered Shift-JIS output before the file is moved.
      If blnStreamWriterOPEN_clsOutput = False Then
      Else
        StreamWriter_clsOutput.Close()
      End If

      '' 一時フォルダーから実行フォルダ－へファイルを移動する関数. 書込み中のエラーでは、途中までのファイルは移さない.
      If blnMSG_Error = False Then
        ' The move runs after a normal finish, with or without targets, but not after an
        ' exception.
        Call pFileMove(OutPathFileName_Temp, OutPathFileName_App)
      End If

    End Try

  End Sub


  ''' <summary>
  '''  REINDEX用、コマンドを実行するバッチファイルの作成
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub putbatfile_ReINDEXApp()
    ' Builds the driver batch that regenerates the REINDEX list through this application and then
    ' runs it.
    Dim strTemp_Path As String
    Dim strApp_Path As String
    Dim strOutFileName As String = ""    ''ファイル名
    ' This must match the name putbatfile_ReINDEXList writes, because the driver CALLs it by that
    ' name.
    Dim OutFileName_DATA_ReINDEX As String
    Dim OutPathFileName_Temp As String  '' パスファイル名        OutPathFileName_Temp
    Dim OutPathFileName_App As String   '' パスファイル名        OutPathFileName_App
    Dim strMSG As String
    Dim strCMD_Param As String = ""

    Dim StreamWriter_clsOutput As StreamWriter = Nothing
    Dim blnStreamWriterOPEN_clsOutput As Boolean = False

    Dim intRow As Integer = 0

    Dim blnMSG_Error As Boolean = False

    '' パス取得
    strTemp_Path = pGetPath2Temp()

    strApp_Path = pGetAppPath()

    '' ファイル名の作成
    OutFileName_DATA_ReINDEX = GetBatReINDEXname()

    ' Suffix built from user and database. For user "app" and database "sales" it is "_app-sales".
    Dim strUNQ As String = "_" & txtNpgSQLUserName.Text.Trim() & "-" & txtNpgSQLDbName.Text.Trim()

    ''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''
    '' 複数のデータベースの修正を同時に実行する為.
    ''
    If chkAddDbName.Checked = False Then
      strOutFileName = "_batReINDEX_CreateBatFile.bat"
    Else
      ' With the option checked, the name becomes "_batReINDEX_CreateBatFile_app-sales.bat", so
      ' drivers for different databases can coexist. pReplaceInvalidChar then cleans characters
      ' unfit for a file name.
      strOutFileName = "_batReINDEX_CreateBatFile" & strUNQ & ".bat"

      strOutFileName = pReplaceInvalidChar(strOutFileName, False)
    End If


    OutPathFileName_Temp = pAdd_PathFileNet(strTemp_Path, strOutFileName)
    OutPathFileName_App = pAdd_PathFileNet(pGetAppPath(), strOutFileName)

    '''
    ''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''


    ''' 
    ''''''''''''''''''''''''''''''''''''''''''''
    ''' 実行中のプロセスが作成している可能性があり、
    ''' 作成しているプロセスで上書きしてしまう為.
    pFileDelete(OutPathFileName_Temp, "")
    ' Old copies are removed first so a driver left from an earlier run is never reused.
    pFileDelete(OutPathFileName_App, "")


    ''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''
    '' OutPathFileName_App が開いていたらエラー
    ''
    pRetVal = pChk_File(OutPathFileName_App)
    ' Same in-use rule as the list generator: only eRetCode.failed lets writing go on.
    If pRetVal = eRetCode.failed Then
    Else
      ''''''''''''
      ''''''''''''
      '' 出力先ファイルが使用中のようです.
      ''   %s
      strMSG = "出力先ファイルが使用中のようです."
      strMSG = strMSG & " " & strOutFileName
      '''
      If mbolAutoRun = True Then
      Else
        MessageBox.Show(Me, strMSG,
                        "確認",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)
      End If
      ' Returning here skips both writing and the move.
      Exit Sub
    End If
    ''
    ''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''


    Try

      ''
      StreamWriter_clsOutput = New StreamWriter(OutPathFileName_Temp, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
      blnStreamWriterOPEN_clsOutput = True

      StreamWriter_clsOutput.WriteLine("ECHO OFF")
      StreamWriter_clsOutput.WriteLine("")

      StreamWriter_clsOutput.WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
      '''''''''''''
      '''''''''''''
      '''''''
      ''' REM 開始
      StreamWriter_clsOutput.WriteLine("REM DATE        : " & Now.ToString(pFORMAT_DATE_YMDTIME))
      StreamWriter_clsOutput.WriteLine("REM Application : " & pGetAppExeName())
      StreamWriter_clsOutput.WriteLine("REM Vearkon     : " & pGetAppVersion(True))
      StreamWriter_clsOutput.WriteLine("REM REINDEX INDEX ")
      StreamWriter_clsOutput.WriteLine("REM ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
      StreamWriter_clsOutput.WriteLine("")


      StreamWriter_clsOutput.WriteLine("REM パッチファイルがある、カレントディレクトリに移動。")
      StreamWriter_clsOutput.WriteLine("cd /d %~dp0")

      StreamWriter_clsOutput.WriteLine("")


      StreamWriter_clsOutput.WriteLine("REM データベースの接続情報")
      StreamWriter_clsOutput.WriteLine("")

      StreamWriter_clsOutput.WriteLine("SET HOST_NAME=" & txtNpgSQLHostName.Text.Trim())
      StreamWriter_clsOutput.WriteLine("SET USER_NAME=" & txtNpgSQLUserName.Text.Trim())
      StreamWriter_clsOutput.WriteLine("SET DB_NAME=" & txtNpgSQLDbName.Text.Trim())
      ' The driver sets PGPASSFILE too, so processes it launches inherit the password file
      ' location.
      StreamWriter_clsOutput.WriteLine("SET PGPASSFILE=" & PutPassFile())
      ''
      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("")

      StreamWriter_clsOutput.WriteLine("REM " & pGetAppExeName() & " のフォルダを入力してください.")
      ' The application folder is recorded as an absolute path at generation time. The REM above
      ' tells users to edit it if the executable moves.
      StreamWriter_clsOutput.WriteLine("SET PATH_APP=" & strApp_Path)
      StreamWriter_clsOutput.WriteLine("")


      ' HOST_NAME and DB_NAME are expanded by cmd when the driver runs. The mode and REINDEX keys
      ' select the list-building run.
      strCMD_Param = "/S:AUTO /H:%HOST_NAME% /D:%DB_NAME% " & mKEY_PARA_MODE & mKEY_PARA_REINDEX

      ' Quotes around the full path keep folders with spaces working.
      StreamWriter_clsOutput.WriteLine("CALL ""%PATH_APP%\" & pGetAppExeName() & """ " & strCMD_Param)

      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM 30秒.休憩")
      ' TIMEOUT waits 30 seconds, or less if a key is pressed, before the freshly generated list
      ' is run.
      StreamWriter_clsOutput.WriteLine("TIMEOUT 30")
      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM 作成された、REINDEX のバッチファイルを実行する.")
      ' CALL runs the list batch and returns control to this driver, which then ends.
      StreamWriter_clsOutput.WriteLine("CALL ""%PATH_APP%\" & OutFileName_DATA_ReINDEX & """")
      StreamWriter_clsOutput.WriteLine("")
      StreamWriter_clsOutput.WriteLine("REM End Of File")

    Catch ex As Exception
      ' Errors are reported the same way as in the list generator.
      strMSG = "putbatfile_ReINDEXApp.でエラーがありました."
      strMSG = strMSG & vbCrLf & " " & ex.Message
      If mbolAutoRun = True Then
      Else
        MessageBox.Show(Me, strMSG,
                        "確認",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation)
      End If

      Call AddLog(strMSG.Replace(vbCrLf, ""), True, True)

      ' Set only on an exception, so a partial driver is never moved into place.
      blnMSG_Error = True   ''エラー
    Finally
      If blnStreamWriterOPEN_clsOutput = False Then
      Else
        StreamWriter_clsOutput.Close()
      End If

      '' 一時フォルダーから実行フォルダ－へファイルを移動する関数. 書込み中のエラーでは、途中までのファイルは移さない.
      If blnMSG_Error = False Then
        ' The driver is moved from temp into the application folder only when writing finished
        ' without error.
        Call pFileMove(OutPathFileName_Temp, OutPathFileName_App)
      End If

    End Try

  End Sub

#End Region

End Class
