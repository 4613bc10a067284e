' Stores this form's settings in Shift-JIS text files, lays out the size-history grid, and checks
' for or creates the PostgreSQL history tables and function. GetSaveControlSetting and
' GetSaveUserDBSetting share one "TAG:value" line format. On load they reset controls to defaults
' and then apply each tag they recognise; on save they delete the file and write it again in full.
' NPGChkObject and NPGCreateObject each open the shared mNpgConn through NPGConnection, then close
' and dispose it in their Finally block, so each call needs its own new connection. Both mark
' their result labels blue "OK" or red "None". GridIni builds the columns while mbolGridEventsIni
' is held True.
Imports lorviTia.basCommForm
Imports lorviTia.basComm
Imports lorviTia.basFile
Imports lorviTia.basPostgreSQL
Imports Npgsql
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Text written to a result label on success. GetSaveUserDBSetting compares loaded text against
    ''' it exactly to restore the blue style, so changing it makes files saved earlier load with
    ''' base colours.
    ''' </summary>
    Private Const mMSG_OK As String = "OK"
    ''' <summary>
    ''' Text shown in the red result labels when an object is missing or could not be created. On
    ''' load it gets no special colour, only the base colours.
    ''' </summary>
    Private Const mMSG_NONE As String = "None"

    ''' <summary>
    ''' 設定関連 画面項目の読込保存
    ''' </summary>
    ''' <param name="bolGet"></param>
    Private Sub GetSaveControlSetting(ByVal bolGet As eGetSave)

        ' Loads (eGet) or saves the DB maintenance counts and the three AUTO-search check boxes.
        ' The file name joins the execute name with the form's Name, so each form has its own
        ' file. For example, a form named frmMain uses "..._frmMain_ControlSetting.ini" in the
        ' settings folder.
        Dim strPath As String
        Dim strFileName As String
        Dim strWk As String
        Dim lngPos As Integer
        Dim strLine As String
        Dim strTag As String
        Dim strData As String
        Dim lngValue As Double
        Dim strNameControl As String
        Dim bolValue As Boolean


        strWk = ""

        '-----パスの取得---------
        strPath = pGetPathAppPathSetting()


        '-----ファイル名---------
        strFileName = pGetApp2RouteExecuteName() & "_" & Me.Name & "_ControlSetting.ini"
        strFileName = pAdd_PathFile(strPath, strFileName)

        ' Any value other than eGet takes the save branch.
        If bolGet = eGetSave.eGet Then

            '-------------------------------
            '   Get
            '-------------------------------

            '初期値を設定
            '-----DB関連---------------------------------------
            txtVACUUM_Num.Text = "100"
            ' Defaults are set before the existence check, so a missing file, or a key absent from
            ' the file, still leaves known values. They match the lower clamps applied when a
            ' value is read.
            txtINDEX_Num.Text = "10"
            '-----AUTO検索---------------------------------------
            chkMatchMonth.Checked = False
            chkPara.Checked = False
            chkAddDbName.Checked = False


            ' A missing file is not an error; the defaults above stay.
            If System.IO.File.Exists(strFileName) = False Then
                Exit Sub
            End If


            ' The encoding must match the one the save branch writes, or non-ASCII text would be
            ' misread.
            Dim objStreamReader As New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    strLine = objStreamReader.ReadLine()
                    ' At end of file ReadLine returns Nothing, and in VB Nothing = "" is True. The
                    ' last pass therefore does nothing here, and the Loop Until test ends the
                    ' loop. Blank lines are skipped the same way.
                    If strLine = "" Then
                        '処理なし
                    Else


                        ' The line is split at its first colon. Divider lines made of dashes have
                        ' no colon and are skipped. The "# File Make Date:" line has a colon, but
                        ' its tag matches no case below.
                        lngPos = InStr(strLine, ":")
                        If lngPos > 0 Then

                            ' The tag keeps its trailing colon because Mid takes lngPos
                            ' characters. For example, "VACUUM_NUM:250" gives lngPos 11, tag
                            ' "VACUUM_NUM:" and data "250".
                            strTag = Mid(strLine, 1, lngPos)
                            strData = Mid(strLine, lngPos + 1)

                            ' Only a case-insensitive "TRUE" counts as checked; "1", "yes" or a
                            ' blank value give False. The save branch writes Boolean.ToString,
                            ' which is "True" or "False".
                            If UCase(strData) = "TRUE" Then
                                bolValue = True
                            Else
                                bolValue = False
                            End If
                            ' Parsed for every tag; the check-box cases simply ignore it.
                            lngValue = pIn2Number(strData)

                            Select Case strTag
                                Case "VACUUM_NUM:"
                                    ' Clamped to 100..9999. For example, a stored 50 loads as 100
                                    ' and 12000 loads as 9999.
                                    If lngValue < 100 Then lngValue = 100
                                    If lngValue > 9999 Then lngValue = 9999
                                    txtVACUUM_Num.Text = lngValue
                                Case "INDEX_NUM:"
                                    ' Clamped to 10..9999. For example, 5 loads as 10.
                                    If lngValue < 10 Then lngValue = 10
                                    If lngValue > 9999 Then lngValue = 9999
                                    txtINDEX_Num.Text = lngValue
                                Case "CHK_MATCH_MONTH:"
                                    chkMatchMonth.Checked = bolValue
                                Case "CHK_PARA:"
                                    chkPara.Checked = bolValue
                                Case "CHK_ADD_DBNAME:"
                                    chkAddDbName.Checked = bolValue
                            End Select


                        End If

                    End If
                Loop Until strLine Is Nothing
                '読込終了
                objStreamReader.Close()
            Catch ex As Exception
            End Try

        Else


            '-------------------------------
            '   Save
            '-------------------------------

            '既存ファイルがあれば削除
            If System.IO.File.Exists(strFileName) Then
                Try
                    System.IO.File.Delete(strFileName)
                Catch ex As Exception
                End Try
                ' If the old file could not be deleted, the save is abandoned and the old file
                ' keeps its contents.
                If System.IO.File.Exists(strFileName) Then
                    Exit Sub
                End If
            End If

            ' The append flag is False, so any file left in place would be overwritten rather than
            ' added to.
            Dim objStreamWriter As New System.IO.StreamWriter(strFileName, False,
                                                              System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try

                ' Header lines carry no known tag, so the reader ignores them.
                objStreamWriter.WriteLine("------------------------------------------------------")
                objStreamWriter.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                objStreamWriter.WriteLine("------------------------------------------------------")
                '-----DB関連---------------------------------------
                objStreamWriter.WriteLine("VACUUM_NUM:" & pIn2Number(txtVACUUM_Num.Text).ToString)
                objStreamWriter.WriteLine("INDEX_NUM:" & pIn2Number(txtINDEX_Num.Text).ToString)
                '-----AUTO検索---------------------------------------
                objStreamWriter.WriteLine("CHK_MATCH_MONTH:" & chkMatchMonth.Checked.ToString)
                ' Boolean.ToString writes "True" or "False", which the UCase comparison reads
                ' back.
                objStreamWriter.WriteLine("CHK_PARA:" & chkPara.Checked.ToString)
                objStreamWriter.WriteLine("CHK_ADD_DBNAME:" & chkAddDbName.Checked.ToString)
                objStreamWriter.Close()

            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' UserDBごとの設定関連 画面項目の読込保存
    ''' </summary>
    ''' <param name="bolGet"></param>
    Private Sub GetSaveUserDBSetting(ByVal bolGet As eGetSave)

        ' Loads or saves the lbl04/lbl05 result texts separately for each PostgreSQL user and
        ' database pair. The file name uses the trimmed, lower-cased user and DB names, so "Admin
        ' " and "admin" share one file.
        Dim strPath As String
        Dim strFileName As String
        Dim strWk As String
        Dim lngPos As Integer
        Dim strLine As String
        Dim strTag As String
        Dim strData As String
        Dim lngValue As Double
        Dim strNameControl As String
        Dim bolValue As Boolean
        Dim strUserName As String
        Dim strDBName As String

        strWk = ""

        '-----パスの取得---------
        strPath = pGetPathAppPathSetting()

        '-----ファイル名---------
        strUserName = txtNpgSQLUserName.Text.Trim.ToLower
        strDBName = txtNpgSQLDbName.Text.Trim.ToLower

        Dim strFn As String
        strFn = ""
        ' For example, user "postgres" and DB "sales" give "UserDbSetting_postgres-sales.ini" when
        ' pReplaceInvalidChar leaves every character as it is.
        strFn = pReplaceInvalidChar("UserDbSetting_" & strUserName & "-" & strDBName & ".ini", True)
        strFileName = pAdd_PathFile(strPath, strFn)

        If bolGet = eGetSave.eGet Then

            '-------------------------------
            '   Get
            '-------------------------------

            '初期値を設定
            lbl04.Text = "-"
            ' Resetting first means that switching to a user and DB with no file clears the
            ' results shown for the previous pair.
            lbl05.Text = "-"
            lbl04.BackColor = lblBase.BackColor
            lbl04.ForeColor = lblBase.ForeColor

            lbl05.BackColor = lblBase.BackColor
            lbl05.ForeColor = lblBase.ForeColor

            ' No file means nothing has been recorded for this pair; the "-" placeholders stay.
            If System.IO.File.Exists(strFileName) = False Then
                Exit Sub
            End If

            Dim objStreamReader As New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    strLine = objStreamReader.ReadLine()
                    ' As in GetSaveControlSetting, a Nothing at end of file compares equal to ""
                    ' and is skipped; the Loop Until test ends the loop.
                    If strLine = "" Then
                        '処理なし
                    Else

                        lngPos = InStr(strLine, ":")
                        If lngPos > 0 Then

                            ' The data is everything after the first colon, so label text that
                            ' contains colons is restored whole.
                            strTag = Mid(strLine, 1, lngPos)
                            strData = Mid(strLine, lngPos + 1)

                            If UCase(strData) = "TRUE" Then
                                bolValue = True
                            Else
                                bolValue = False
                            End If
                            lngValue = pIn2Number(strData)

                            Select Case strTag
                                Case "LBL04:"
                                    lbl04.Text = strData
                                    ' Only an exact "OK" restores the blue style; any other stored
                                    ' text, "None" included, keeps the base colours.
                                    If strData = mMSG_OK Then
                                        lbl04.BackColor = Color.Blue
                                        lbl04.ForeColor = Color.White
                                    End If
                                Case "LBL05:"
                                    lbl05.Text = strData
                                    If strData = mMSG_OK Then
                                        lbl05.BackColor = Color.Blue
                                        lbl05.ForeColor = Color.White
                                    End If
                            End Select


                        End If

                    End If
                Loop Until strLine Is Nothing
                '読込終了
                objStreamReader.Close()
            Catch ex As Exception
            End Try

        Else
            '-------------------------------
            '   Save
            '-------------------------------

            '既存ファイルがあれば削除
            If System.IO.File.Exists(strFileName) Then
                Try
                    System.IO.File.Delete(strFileName)
                Catch ex As Exception
                End Try
                If System.IO.File.Exists(strFileName) Then
                    Exit Sub
                End If
            End If

            Dim objStreamWriter As New System.IO.StreamWriter(strFileName, False,
                                                              System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try

                objStreamWriter.WriteLine("------------------------------------------------------")
                objStreamWriter.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                objStreamWriter.WriteLine("------------------------------------------------------")
                '-------------------------------
                '-----DB関連---------------------------------------
                objStreamWriter.WriteLine("LBL04:" & pIn2String(lbl04.Text, False, "", False))
                objStreamWriter.WriteLine("LBL05:" & pIn2String(lbl05.Text, False, "", False))
                objStreamWriter.Close()

            Catch ex As Exception
            End Try

        End If


    End Sub

#Region "グリッド関連"
    ''' <summary>
    ''' Builds the ten history columns. bolModeIndex chooses index mode, which shows INDEX_NAME and
    ''' hides N_LIVE_TUP, or table mode, which does the opposite. mbolGridEventsIni is True while
    ''' this runs; a call made while it is already True returns at once.
    ''' </summary>
    Private Sub GridIni(ByVal bolModeIndex As Boolean)

        Dim strWk As String
        Dim objGr As Graphics
        Dim lngBaseFontSize As Integer
        Dim bolInit As Boolean
        Dim strInit As String

        strWk = "A"
        '----文字数指定 ダメなら　文字"A"の幅をもとに採寸--------------------
        lngBaseFontSize = 10
        bolInit = False
        strInit = ""
        '----------------------------------------
        If lngBaseFontSize = 0 Then
            lngBaseFontSize = 9
        End If
        ' Used only to measure the letter "A" in the form's Font. Every column width is a multiple
        ' of that width; for example, if "A" measures 8 px, TABLE_NAME is 8 × 15 = 120 px.
        objGr = Me.CreateGraphics

        If mbolGridEventsIni = True Then
            ' The Graphics object was created before the guard, so the early exit must dispose of
            ' it too.
            objGr.Dispose()
            Exit Sub
        End If
        mbolGridEventsIni = True
        Call pDoevents()


        objGrid.Rows.Clear()
        objGrid.Columns.Clear()
        ' With this off the grid shows no blank new-row line, so every row comes from the code.
        objGrid.AllowUserToAddRows = False


        objGrid.Rows.Clear()
        objGrid.Columns.Clear()


        '2019/1/30-------
        objGrid.EditMode = DataGridViewEditMode.EditOnEnter
        objGrid.RowTemplate.Height = 25
        objGrid.RowTemplate.MinimumHeight = 25
        objGrid.RowHeadersWidth = 20
        objGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ' Headers are fixed at 31 px and cannot be resized, which leaves room for the two-line
        ' captions built with vbCrLf below.
        objGrid.ColumnHeadersHeight = 31
        objGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        '0-行削除ができなくなるので↓を使うこと.
        objGrid.RowCount = 0
        objGrid.MultiSelect = False
        objGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect      '行選択

        objGrid.DefaultCellStyle.Font = New Font(Font.FontFamily, lngBaseFontSize, FontStyle.Regular)

        '----7---------------------------------
        '2019/1/29--------
        objGrid.EnableHeadersVisualStyles = False           'Falseにしないとヘッダーの背景色の指定が無視される
        ' Headers take the form's background colour.
        objGrid.ColumnHeadersDefaultCellStyle.BackColor = BackColor
        objGrid.RowHeadersDefaultCellStyle.BackColor = BackColor


        ' Columns are matched later by Index, so each COL_* constant must equal its column's
        ' position in this Add order. This overload creates text-box columns, so "Check" is also a
        ' text column.
        objGrid.Columns.Add("COL_" & COL_CHECK.ToString, "Check")

        objGrid.Columns.Add("COL_" & COL_DATE.ToString, "DATE")
        objGrid.Columns.Add("COL_" & COL_TABLE_NAME.ToString, "TABLE_NAME")
        objGrid.Columns.Add("COL_" & COL_INDEX_NAME.ToString, "INDEX_NAME")
        objGrid.Columns.Add("COL_" & COL_TABLE_PARTITION.ToString, "PARTITION" & vbCrLf & " yyymmdd ")
        objGrid.Columns.Add("COL_" & COL_TOTAL_SIZE.ToString, "Newest" & vbCrLf & "Size(MB)")
        objGrid.Columns.Add("COL_" & COL_TOTAL_SIZE_PREV.ToString, "Previous" & vbCrLf & "Size(MB)")
        objGrid.Columns.Add("COL_" & COL_DIFF_SIZE.ToString, "Diff" & vbCrLf & "Size(MB)")
        objGrid.Columns.Add("COL_" & COL_N_LIVE_TUP.ToString, "N_LIVE_TUP")
        objGrid.Columns.Add("COL_" & COL_LAST_VACUUM.ToString, "LAST" & vbCrLf & "VACUUM")

        Dim objCol As DataGridViewColumn

        For Each objCol In objGrid.Columns
            ' Every column is read-only; the Select below only changes width, alignment, sorting
            ' and visibility.
            objGrid.Columns(objCol.Index).ReadOnly = True

            ' Sorting is off by default and turned back on only for CHECK, TABLE_NAME, INDEX_NAME
            ' and the numeric columns.
            objCol.SortMode = DataGridViewColumnSortMode.NotSortable
            objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

            Select Case objCol.Index
                'チェックボックス--------------------------
                Case COL_CHECK
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 5
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    objCol.SortMode = DataGridViewColumnSortMode.Automatic

                Case COL_DATE
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 7
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                Case COL_TABLE_NAME
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 15
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    objCol.SortMode = DataGridViewColumnSortMode.Automatic

                Case COL_INDEX_NAME
                    ' INDEX_NAME is shown only in index mode, and its text wraps so that long
                    ' index names stay readable in the fixed width.
                    objCol.Visible = bolModeIndex
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 15
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    objCol.SortMode = DataGridViewColumnSortMode.Automatic
                    objGrid.Columns(objCol.Index).CellTemplate.Style.WrapMode = DataGridViewTriState.True

                Case COL_TABLE_PARTITION
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 7
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter


                ' 数値--------------------------
                Case COL_TOTAL_SIZE, COL_TOTAL_SIZE_PREV, COL_DIFF_SIZE, COL_N_LIVE_TUP
                    ' The three size columns are always visible; N_LIVE_TUP is shown only in table
                    ' mode.
                    If bolModeIndex = False Then
                        If objCol.Index = COL_N_LIVE_TUP Then
                            objCol.Visible = True
                        End If
                    Else
                        If objCol.Index = COL_N_LIVE_TUP Then
                            objCol.Visible = False
                        End If
                    End If

                    If objCol.Index = COL_DIFF_SIZE Then
                        ' The Diff header gets a light-yellow background; this works because
                        ' EnableHeadersVisualStyles is False.
                        objCol.HeaderCell.Style.BackColor = Color.LightYellow
                    End If

                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 7
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    objCol.SortMode = DataGridViewColumnSortMode.Automatic
                    ' Numeric cell values show two decimals with thousands separators; for
                    ' example, 1234.5 shows as "1,234.50".
                    objCol.DefaultCellStyle.Format = "#,0.00"

                Case COL_LAST_VACUUM
                    objCol.Width = objGr.MeasureString(strWk, Font).Width * 12
                    objGrid.Columns(objCol.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft


            End Select
        Next

        ' Freezing TABLE_NAME also keeps the columns to its left in place during horizontal
        ' scrolling.
        objGrid.Columns(COL_TABLE_NAME).Frozen = True

        Call pDoevents()
        ' Released only after the build finishes.
        mbolGridEventsIni = False
        objGr.Dispose()
    End Sub
#End Region

#Region "PostgreSQL関連共通"
    ''' <summary>
    ''' 確認処理
    ''' </summary>
    Private Function NPGChkInput() As eRetCode
        ' Checks the connection boxes in a fixed order: host, port range, DB, user, password, then
        ' host as an IP address. Only the first failure is reported; that box gets the focus, a
        ' warning is shown and logged, and the result is failed.
        NPGChkInput = eRetCode.ok   '戻り値初期化

        Dim strMsg As String

        Dim strHostName As String
        Dim strPort As String
        Dim strDbName As String
        Dim strUserName As String
        Dim strPassWord As String
        Dim lngPort As Double
        '-------------------------------------------
        strMsg = ""
        strHostName = pIn2String(txtNpgSQLHostName.Text.Trim, False, "", False)
        ' The port is held as the string form of the parsed number and converted back with CDbl in
        ' the range checks.
        strPort = pIn2Number(txtNpgSQLPort.Text.Trim)
        strDbName = pIn2String(txtNpgSQLDbName.Text.Trim, False, "", False)
        strUserName = pIn2String(txtNpgSQLUserName.Text.Trim, False, "", False)
        strPassWord = pIn2String(txtNpgSQLPassword.Text.Trim, False, "", False)

        Try
            '設定チェック.
            If strHostName.Length = 0 Then
                strMsg = "Host Name.が未設定です."
                txtNpgSQLHostName.Focus()
                '-----Port
            ElseIf CDbl(strPort) > 65535 And txtNpgSQLPort.Text.Trim.Length > 0 Then
                strMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()
            ElseIf CDbl(strPort) < 0 And txtNpgSQLPort.Text.Trim.Length > 0 Then
                strMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()
                '-----DB
            ElseIf strDbName.Length = 0 Then
                strMsg = "DB Name.が未設定です."
                txtNpgSQLDbName.Focus()
            ElseIf strUserName.Length = 0 Then
                strMsg = "User Name.が未設定です."
                txtNpgSQLUserName.Focus()
            ElseIf strPassWord.Length = 0 Then
                strMsg = "Password.が未設定です."
                txtNpgSQLPassword.Focus()
            ElseIf pIsIpAddress(strHostName) = eRetCode.failed Then 'Hostに入力してIPAddressに変換する場合.
                strMsg = "Host Name.がIPAddressとして正しくありません."
                txtNpgSQLHostName.Focus()
            Else
            End If
        Catch ex As Exception
            ' Any exception during the checks is reported in the same warning dialog and makes the
            ' result failed.
            strMsg = "NPGChkInput.でエラーがありました."
            strMsg = strMsg & vbCrLf & " " & ex.Message
        End Try

        If strMsg.Length = 0 Then
        Else
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            NPGChkInput = eRetCode.failed
            ' Line breaks are replaced with "." so the message fits on one log line.
            AddLog(strMsg.Replace(vbCrLf, "."), False, True)
        End If

    End Function
    ''' <summary>
    ''' DB接続
    ''' </summary>
    ''' <returns></returns>
    Private Function NPGConnection() As eRetCode
        ' Starts as failed and then takes the result of pNPGDbConnection. NPGChkObject and
        ' NPGCreateObject use mNpgConn directly once this returns ok.
        NPGConnection = eRetCode.failed
        Dim strSQL As String
        Dim pinfDbSetting As New pinfDbSetting
        Dim strTableList As String
        strTableList = ""
        '-----------------------------

        Dim objList As New List(Of String)
        strSQL = ""

        ' The DB list is hidden while connecting and is not shown again here.
        lstDbList.Visible = False

        pinfDbSetting.strHostName = pIn2String(txtNpgSQLHostName.Text.Trim, False, "", False)
        pinfDbSetting.strDBname = pIn2String(txtNpgSQLDbName.Text.Trim, False, "", False)
        pinfDbSetting.strUserName = pIn2String(txtNpgSQLUserName.Text.Trim, False, "", False)
        pinfDbSetting.strPassword = pIn2String(txtNpgSQLPassword.Text.Trim, False, "", False)
        pinfDbSetting.lngPort = pIn2Number(txtNpgSQLPort.Text.Trim)

        ' On success, strTableList is filled and loaded into lstDbList. On failure, the first
        ' message in objList is logged and nothing is added.
        NPGConnection = pNPGDbConnection(pinfDbSetting, mNpgConn, objList, True, strTableList)
        If NPGConnection = eRetCode.failed Then
            AddLog(objList(0), True, True)
            Exit Function
        End If

        pAddListBoxItem(strTableList, lstDbList, True, False, True, False, False, False, True)

        AddLog("PostgreSQL.に接続しました.", True, False)
        AddLog(pinfDbSetting.strHostName & " : " & pinfDbSetting.strDBname, False, False)


    End Function
    ''' <summary>
    ''' 確認対象のオブジェクトが設定されているかを確認
    ''' </summary>
    ''' <returns></returns>
    Private Function NPGChkObject() As eRetCode
        NPGChkObject = eRetCode.failed
        Dim objListNPGFields As New List(Of pinfNPGFields)
        Dim strMsg As String
        ' lngNgCnt starts at 0, so the result is ok only when all three objects are found and no
        ' check threw.
        Dim lngNgCnt As Integer

        strMsg = ""
        ' Shows which user and DB the label results below belong to.
        txtCheckUserDB.Text = " User : " & txtNpgSQLUserName.Text.Trim & " / Db : " & txtNpgSQLDbName.Text.Trim

        '---------------------------
        pRetVal = NPGConnection()
        If pRetVal = eRetCode.failed Then
            Exit Function
        End If
        ' Loads the saved lbl04/lbl05 results for the same user and DB that is checked next.
        Call GetSaveUserDBSetting(eGetSave.eGet)
        '---------------------------
        Try
            '存在チェック
            pRetVal = pNPGTableNmToFieldInfo(mNpgConn, "public", "_HIS_INDEX_SIZE", objListNPGFields, strMsg)
            If pRetVal = eRetCode.failed Then
                lbl01.BackColor = Color.Red
                lbl01.ForeColor = Color.Yellow
                lbl01.Text = mMSG_NONE
                lngNgCnt = lngNgCnt + 1
            Else
                lbl01.BackColor = Color.Blue
                lbl01.ForeColor = Color.White
                lbl01.Text = mMSG_OK
            End If
            '----------------
            '存在チェック
            pRetVal = pNPGTableNmToFieldInfo(mNpgConn, "public", "_HIS_PG_STAT_ALL_TABLES", objListNPGFields, strMsg)
            If pRetVal = eRetCode.failed Then
                lbl02.BackColor = Color.Red
                lbl02.ForeColor = Color.Yellow
                lbl02.Text = mMSG_NONE
                lngNgCnt = lngNgCnt + 1
            Else
                lbl02.BackColor = Color.Blue
                lbl02.ForeColor = Color.White
                lbl02.Text = mMSG_OK
            End If
            '----------------
            '関数が設定されているか
            pRetVal = pNPGCheckFunction(mNpgConn, "func_HIS_INDEX_SIZE", strMsg)
            If pRetVal = eRetCode.failed Then
                lbl03.BackColor = Color.Red
                lbl03.ForeColor = Color.Yellow
                lbl03.Text = mMSG_NONE
                lngNgCnt = lngNgCnt + 1
            Else
                lbl03.BackColor = Color.Blue
                lbl03.ForeColor = Color.White
                lbl03.Text = mMSG_OK
            End If
            '----------------
        Catch ex As Exception
            strMsg = "NPGChkObject.でエラーがありました."
            strMsg = strMsg & vbCrLf & " " & ex.Message
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' An exception counts as a failure, so the result is failed even when some labels were
            ' already set to OK.
            lngNgCnt = lngNgCnt + 1
        Finally
            ' The shared connection is closed and disposed of whatever the outcome, so every later
            ' database call must reconnect through NPGConnection.
            mNpgConn.Close()
            mNpgConn.Dispose()
        End Try

        If lngNgCnt = 0 Then
            NPGChkObject = eRetCode.ok
        Else
            NPGChkObject = eRetCode.failed
        End If

    End Function
    ''' <summary>
    ''' 不足している、テーブル、インデックス、オブジェクトを作成する.
    ''' intNumは順番.
    ''' </summary>
    ''' <param name="intNUm"></param>
    Private Function NPGCreateObject(ByVal intNUm As Integer) As eRetCode
        ' intNUm selects what to create: 1 is the index-size table, 2 is the table-statistics
        ' history table and 3 is the function that fills the index-size table. The matching
        ' lbl01–lbl03 shows the outcome. The whole batch for the chosen object is sent in one
        ' ExecuteNonQuery.
        Dim strMsg As String
        Dim strObjectName As String
        Dim lblResult As Label
        Dim objList As New List(Of String)
        Dim pinfDbSetting As New pinfDbSetting
        Dim objNpgCmd As New NpgsqlCommand
        Dim objDataReader As NpgsqlDataReader = Nothing
        Dim strSQL As String

        strSQL = ""
        strMsg = ""
        lblResult = Nothing
        strObjectName = ""
        '---------------------------
        pRetVal = NPGConnection()
        If pRetVal = eRetCode.failed Then
            Exit Function
        End If

        '---------------------------
        Try
            objNpgCmd.Connection = mNpgConn

            Select Case intNUm
                '   1-テーブル作成 _HIS_INDEX_SIZE
                Case 1
                    lblResult = lbl01
                    strObjectName = "_HIS_INDEX_SIZE"
                    strSQL = " CREATE TABLE _HIS_INDEX_SIZE"
                    strSQL = strSQL & "   ("
                    strSQL = strSQL & vbTab & "HIS_YMD" & vbTab & "date NOT NULL"
                    strSQL = strSQL & vbTab & ",TABLE_NAME" & vbTab & "varchar(100)  NOT NULL"
                    strSQL = strSQL & vbTab & ",INDEX_NAME" & vbTab & "varchar(100)  NOT NULL"
                    strSQL = strSQL & vbTab & ",SIZE_BYTES" & vbTab & "numeric(20)  NULL"
                    ' One row per date, table and index, so the same index can be recorded only
                    ' once a day; the function deletes today's rows first for that reason.
                    strSQL = strSQL & vbTab & ",PRIMARY KEY ( HIS_YMD,TABLE_NAME,INDEX_NAME ) "
                    strSQL = strSQL & ") "
                    strSQL = strSQL & ";"
                    strSQL = strSQL & ""
                    strSQL = strSQL & "-- CREATE TABLE と、INDEX等は別々に実行してください。"
                    strSQL = strSQL & "-- 同時に実行すると、エラーで作成されない場合があります."
                    strSQL = strSQL & ""
                    strSQL = strSQL & " COMMENT ON TABLE _HIS_INDEX_SIZE IS 'インデックスの容量を保持する'"
                    strSQL = strSQL & ";"
                    strSQL = strSQL & " COMMENT ON  COLUMN _HIS_INDEX_SIZE.HIS_YMD IS '履歴作成日'"
                    strSQL = strSQL & ";"

                Case 2
                    lblResult = lbl02
                    strObjectName = "_HIS_PG_STAT_ALL_TABLES"
                    ' Plain CREATE TABLE, so running case 1 or 2 when the table already exists
                    ' raises an error and the label turns red "None".
                    strSQL = " CREATE TABLE _HIS_PG_STAT_ALL_TABLES"
                    strSQL = strSQL & "   ("
                    strSQL = strSQL & vbTab & "HIS_YMD" & vbTab & "date NOT NULL"
                    strSQL = strSQL & vbTab & ",RELID" & vbTab & "bigint NOT NULL"
                    strSQL = strSQL & vbTab & ",SCHEMANAME" & vbTab & "varchar(100)  NULL"
                    strSQL = strSQL & vbTab & ",TABLE_NAME" & vbTab & "varchar(100)  NULL"
                    strSQL = strSQL & vbTab & ",SEQ_SCAN" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",SEQ_TUP_READ" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",IDX_SCAN" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",IDX_TUP_FETCH" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_TUP_INS" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_TUP_UPD" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_TUP_DEL" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_TUP_HOT_UPD" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_LIVE_TUP" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_DEAD_TUP" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",N_MOD_SINCE_ANALYZE" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",LAST_VACUUM" & vbTab & "timestamp NULL"
                    strSQL = strSQL & vbTab & ",LAST_AUTOVACUUM" & vbTab & "timestamp NULL"
                    strSQL = strSQL & vbTab & ",LAST_ANALYZE" & vbTab & "timestamp NULL"
                    strSQL = strSQL & vbTab & ",LAST_AUTOANALYZE" & vbTab & "timestamp NULL"
                    strSQL = strSQL & vbTab & ",VACUUM_COUNT" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",AUTOVACUUM_COUNT" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",ANALYZE_COUNT" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",AUTOANALYZE_COUNT" & vbTab & "bigint NULL"
                    strSQL = strSQL & vbTab & ",TOTAL_SIZE" & vbTab & "bigint NULL"
                    ' One row per date and table OID (RELID).
                    strSQL = strSQL & vbTab & ",PRIMARY KEY ( HIS_YMD,RELID ) "
                    strSQL = strSQL & ") "
                    strSQL = strSQL & ";"
                    strSQL = strSQL & ""
                    strSQL = strSQL & "-- CREATE TABLE と、INDEX等は別々に実行してください。"
                    strSQL = strSQL & "-- 同時に実行すると、エラーで作成されない場合があります."
                    strSQL = strSQL & ""
                    strSQL = strSQL & " COMMENT ON TABLE _HIS_PG_STAT_ALL_TABLES IS '統計情報の履歴(取得タイミングでの履歴を保存する)'"
                    strSQL = strSQL & ";"
                    strSQL = strSQL & " COMMENT ON  COLUMN _HIS_PG_STAT_ALL_TABLES.HIS_YMD IS '履歴作成日'"
                    strSQL = strSQL & ";"

                Case 3
                    lblResult = lbl03
                    strObjectName = "func_HIS_INDEX_SIZE()"
                    ' CREATE OR REPLACE lets case 3 run again without an error, replacing any
                    ' existing definition.
                    strSQL = " CREATE OR REPLACE FUNCTION func_HIS_INDEX_SIZE() "
                    strSQL = strSQL & " RETURNS VOID AS $$ "
                    strSQL = strSQL & " BEGIN "
                    strSQL = strSQL & ""
                    ' Deleting today's rows first lets the function run several times a day
                    ' without breaking the primary key; the last run replaces earlier ones.
                    strSQL = strSQL & " DELETE FROM _HIS_INDEX_SIZE "
                    strSQL = strSQL & " WHERE HIS_YMD = current_date "
                    strSQL = strSQL & ";"
                    strSQL = strSQL & ""
                    strSQL = strSQL & " InSert Into _HIS_INDEX_SIZE "
                    strSQL = strSQL & " ( "
                    strSQL = strSQL & vbTab & "HIS_YMD "
                    strSQL = strSQL & vbTab & ",TABLE_NAME "
                    strSQL = strSQL & vbTab & ",INDEX_NAME "
                    strSQL = strSQL & vbTab & ",SIZE_BYTES "
                    strSQL = strSQL & " ) "
                    strSQL = strSQL & "  SELECT "
                    strSQL = strSQL & "     current_date "
                    strSQL = strSQL & "    ,relname "
                    strSQL = strSQL & "    ,indexrelname "
                    ' pg_relation_size gives the index size in bytes. Only user indexes in the
                    ' public schema are recorded.
                    strSQL = strSQL & "    ,pg_relation_size(indexrelid) "
                    strSQL = strSQL & "  FROM pg_stat_user_indexes "
                    strSQL = strSQL & "  WHERE schemaname = 'public'; "
                    strSQL = strSQL & " END; "
                    strSQL = strSQL & " $$ LANGUAGE plpgsql; "

            End Select

            objNpgCmd.CommandText = strSQL
            objNpgCmd.ExecuteNonQuery()

            ' Set to ok only after the statement has run without an exception.
            NPGCreateObject = eRetCode.ok

        Catch ex As Exception
            strMsg = "NPGCreateObject.Error."
            strMsg = strMsg & vbCrLf & " object: " & strObjectName
            strMsg = strMsg & vbCrLf & " Msg   : " & ex.Message

            '自動実行の場合
            If mbolAutoRun = True Then

            Else
                MessageBox.Show(Me, strMsg, "Confirm", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Finally
            ' NPGChkObject と同じく、コマンドとコネクションを閉じる.
            objNpgCmd.Dispose()
            mNpgConn.Close()
            mNpgConn.Dispose()
        End Try

        ' An intNUm other than 1 to 3 leaves lblResult as Nothing, so no label changes.
        If IsNothing(lblResult) Then
        Else
            If NPGCreateObject = eRetCode.failed Then
                lblResult.BackColor = Color.Red
                lblResult.ForeColor = Color.Yellow
                lblResult.Text = mMSG_NONE
            Else
                lblResult.BackColor = Color.Blue
                lblResult.ForeColor = Color.White
                lblResult.Text = mMSG_OK
            End If

        End If

    End Function

#End Region

End Class
