' Loads size-history comparisons from the PostgreSQL history tables _HIS_PG_STAT_ALL_TABLES and
' _HIS_INDEX_SIZE into the form's objGrid, and builds the batch file names for VACUUM and REINDEX
' runs. Each loader follows the same sequence. It resets the grid and connects. It then picks the
' latest snapshot date and the snapshot just before it. Next it collects the names of partitioned
' parent tables, and finally joins the two snapshots with the live catalog to write one
' colour-coded grid row per record. All queries run one after another on a single shared
' NpgsqlCommand over mNpgConn. Each reader is closed before the next ExecuteReader, because one
' connection cannot hold two open readers. mbolReadData stays True while a load is running.
Imports Npgsql

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Const"
    ''' <summary>
    ''' Zero-padded row header counter, so 0 becomes "00000" and 12 becomes "00012".
    ''' </summary>
    Private Const mFORMAT_NUM5 As String = "00000"
#End Region

#Region "NPGGet_HIS_PG_STAT_ALL_TABLES: Npgデータ読込"
    ''' <summary>
    ''' Reads the table-size snapshots and returns eRetCode.ok only when every query and the grid
    ''' output finish. A connection failure or any exception inside the Try leaves the result as
    ''' failed.
    ''' </summary>
    Private Function NPGGet_HIS_PG_STAT_ALL_TABLES() As basComm.eRetCode
        ' Failed is the default, and only the last step of the Try switches it to ok, so any early
        ' exit or exception reports failure.
        NPGGet_HIS_PG_STAT_ALL_TABLES = basComm.eRetCode.failed

        Dim strErrAdd As String = ""                                   'エラー発生時の追加メッセージ
        Dim strWYmd As String = ""                                     '機能：処理年月
        Dim strTableNameTarget As String = ""                          '機能：テーブル名から取得した年月部分
        Dim strTableValue_ As String = ""                              '機能：テーブル名
        ' Both dates start at seven days ago. datHisDate is moved to the newest snapshot on or
        ' after that day, and datHisDate2 to the newest snapshot before datHisDate. If either
        ' lookup finds nothing, its seven-days-ago default is used as is. Only the yyyy/MM/dd part
        ' reaches the SQL.
        Dim datHisDate As DateTime = DateAdd(DateInterval.Day, -7, Now) '機能：HIS表データのチェック年月
        Dim datHisDate2 As DateTime = DateAdd(DateInterval.Day, -7, Now) '機能：HIS表データのチェック年月
        Dim intRowCount As Integer = 0                                 '機能：読込データ行
        Dim intColCount As Integer = 0                                 '機能：読込データ列
        Dim lngIndex As Long = 0                                       '機能：データインデックス
        Dim strWork As String = ""                                     '機能：配列データ退避用
        Dim dblOneSize0 As Double = 0                                  '機能： 現在のサイズ
        Dim dblOneSize As Double = 0                                   '機能： 一段前のサイズ
        Dim dblSizeDiff As Double = 0                                  '機能： DIFF

#Region "SQL_DEBUG_STR"
        Dim intDebugCount As Integer = 0
        Dim olistDebug_STR As New List(Of String)
#End Region
        'VACUUM閾値
        '機能：VACUUM行数閾値
        Dim intVACUUM_Num As Integer = CInt(basComm.pIn2Number(txtVACUUM_Num.Text))

        Dim olistTableName As New List(Of String)
        Dim intTableNameCt As Integer = 0
        Dim bolOFF As Boolean

        'VACUUMより、一ヶ月分回す。
        Dim strBaseMonth As String      '基準となる冗長データ格納年月

        ' Eight-character "yyyyMM" + "01" string for the current month. It is compared as text
        ' with a partition suffix taken from a table name, so both sides must be fixed-width digit
        ' strings for the order to hold.
        strBaseMonth = Now.ToString("yyyyMM") & "01"
        bolOFF = False

        Dim olistDEL As New List(Of String)

        ' 接続クラスの宣言
        Dim pinfNpgDb As New basComm.pinfDbSetting
        Dim pNpgCmd As New NpgsqlCommand
        Dim pNpgRds As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""

        ' Rebuilds the grid for the mode chosen by chkModeIndex before any rows are added, so each
        ' load starts from an empty grid.
        GridIni(chkModeIndex.Checked)

        basComm.pDoevents()

        'データグリッドをクリアする
        txtRowsCount.Text = ""
        txtCheckNum.Text = ""

        ' Marks a load in progress. It is cleared at the end of the function after the Try block,
        ' whether the Try succeeded or was caught.
        mbolReadData = True

        'PGへ接続
        basComm.pRetVal = NPGConnection()
        ' Without a connection no query is attempted and the caller gets failed.
        If basComm.pRetVal = basComm.eRetCode.failed Then
            Return basComm.eRetCode.failed
        End If

        ' Clamps the threshold to 100..9999, so 50 becomes 100 and 20000 becomes 9999. The clamped
        ' value is later compared with the size difference in megabytes, not with a row count.
        If intVACUUM_Num < 100 Then
            intVACUUM_Num = 100
        End If
        If intVACUUM_Num > 9999 Then
            intVACUUM_Num = 9999
        End If

        ' The Finally disposes the shared command whether the queries succeed or throw.
        Try
            'NPGクエリコマンドオブジェクト生成

            pNpgCmd.Connection = mNpgConn

            'SQLの作成
            With pinfNpgDb
                '処理基本年月を求める
                strSQL = " SELECT"
                ' MAX over an empty range still returns one row with a NULL value. HasRows
                ' therefore does not reveal missing history; the length and date checks below are
                ' what keep the default date.
                strSQL &= " MAX(h.his_ymd) as his_ymd"
                strSQL &= " FROM _HIS_PG_STAT_ALL_TABLES as h"
                strSQL &= " WHERE h.his_ymd >= '" & datHisDate.ToString("yyyy/MM/dd") & "'"

                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    pNpgRds.Read()
                    strWYmd = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)
                    If strWYmd.Length = 0 Then
                        '遍歴データはない
                    Else
                        If basComm.pIsDate(strWYmd, True) = False Then
                        Else
                            ' Newest snapshot date becomes the current snapshot for the comparison
                            ' query.
                            datHisDate = CDate(strWYmd)
                        End If
                    End If
                End If
                pNpgRds.Close()

                '比較対象となる前回の年月を求める
                strSQL = " SELECT"
                strSQL &= " MAX(h.his_ymd) as his_ymd"
                strSQL &= " FROM _HIS_PG_STAT_ALL_TABLES as h"
                ' Strictly earlier than the current snapshot, so this finds the previous snapshot
                ' to compare against. It must run after datHisDate has been updated above.
                strSQL &= " WHERE h.his_ymd < '" & datHisDate.ToString("yyyy/MM/dd") & "'"

                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    pNpgRds.Read()
                    strWYmd = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)
                    If strWYmd.Length = 0 Then
                        '遍歴データはない
                    Else
                        If basComm.pIsDate(strWYmd, True) = False Then
                        Else
                            datHisDate2 = CDate(strWYmd)
                        End If
                    End If
                End If
                pNpgRds.Close()

                'テーブル構成が変わったことをふまえて、テーブル名から年度を特定する。
                strSQL = "SELECT "
                strSQL &= " relname as table_name"
                strSQL &= " FROM pg_class "
                ' relkind 'p' selects partitioned parent tables. Descending name order puts a
                ' longer name before a shorter name that is its prefix, so "sales_detail" is tried
                ' before "sales" when partition names are stripped later.
                strSQL &= " WHERE relkind = 'p' "
                strSQL &= " ORDER BY relname DESC "
                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    While pNpgRds.Read()
                        ' Stored in lower case because the matching loop lower-cases each history
                        ' table name before comparing.
                        olistTableName.Add(basComm.pIn2String(pNpgRds.Item("table_name"), False, "", False).ToLower())
                    End While
                End If
                pNpgRds.Close()

                ' Writes zero into NULL TOTAL_SIZE values from the previous snapshot onward. Both
                ' snapshots then hold numbers, so the diff and the zero-size check see 0 rather
                ' than NULL.
                strSQL = "UPDATE _HIS_PG_STAT_ALL_TABLES"
                strSQL &= " SET TOTAL_SIZE = 0 "
                strSQL &= " WHERE HIS_YMD >= '" & datHisDate2.ToString("yyyy/MM/dd") & "' "
                strSQL &= " AND TOTAL_SIZE IS NULL"
                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgCmd.ExecuteNonQuery()

                'データを呼び出しSQL作成
                strSQL = " SELECT " & vbCrLf
                ' DIFF is current minus previous size in bytes. A table with no previous row
                ' counts its previous size as 0, so its DIFF equals its whole current size. ORDER
                ' BY 1 DESC lists the largest growth first.
                strSQL &= "  (COALESCE(m.TOTAL_SIZE,0) - COALESCE(p.TOTAL_SIZE,0)) as DIFF " & vbCrLf
                strSQL &= " ,m.* " & vbCrLf
                strSQL &= " ,p.TOTAL_SIZE as pTOTAL_SIZE " & vbCrLf
                strSQL &= " ,c.oid " & vbCrLf
                strSQL &= " ,c.relkind " & vbCrLf
                strSQL &= " FROM ( " & vbCrLf
                strSQL &= "        SELECT * FROM _HIS_PG_STAT_ALL_TABLES " & vbCrLf
                strSQL &= "        WHERE  his_ymd = '" & datHisDate.ToString("yyyy/MM/dd") & "' " & vbCrLf
                strSQL &= "        AND    schemaname = 'public' " & vbCrLf
                strSQL &= "    ) as m " & vbCrLf
                strSQL &= "    LEFT OUTER JOIN ( " & vbCrLf
                strSQL &= "        SELECT * FROM _HIS_PG_STAT_ALL_TABLES " & vbCrLf
                strSQL &= "        WHERE  his_ymd = '" & datHisDate2.ToString("yyyy/MM/dd") & "' " & vbCrLf
                strSQL &= "        AND    schemaname = 'public' " & vbCrLf
                strSQL &= "    ) as p " & vbCrLf
                ' Snapshots are paired by relation id, so a table that was dropped and recreated
                ' under the same name does not pair with its old row.
                strSQL &= "    ON m.RELID = p.RELID " & vbCrLf
                strSQL &= "    LEFT OUTER JOIN ( " & vbCrLf
                strSQL &= "        SELECT oid , relkind FROM pg_class " & vbCrLf
                strSQL &= "        WHERE  relname in ( " & vbCrLf
                strSQL &= "            SELECT tablename FROM pg_tables " & vbCrLf
                strSQL &= "            WHERE  schemaname = 'public' " & vbCrLf
                strSQL &= "         ) " & vbCrLf
                strSQL &= "    ) as c " & vbCrLf
                ' c.oid is found only for tables that currently exist in the public schema. A
                ' history row for a vanished table gets NULL here and is greyed out in the loop.
                strSQL &= "    ON m.RELID = c.oid " & vbCrLf
                strSQL &= " ORDER BY 1 DESC , m.table_name, m.his_ymd " & vbCrLf
                ' In debug mode the SQL is written to a log file with its line breaks kept. The
                ' text sent to the server has them replaced by spaces.
                If mbolDebugMode = False Then
                Else
                    olistDebug_STR.Add(strSQL)
                    basComm.pLogPutToFile(olistDebug_STR, "SQL_" & Me.Name & "_NPGGet_HIS_PG_STAT_ALL_TABLES", False)
                End If
                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)

                If pNpgRds.HasRows = False Then

                Else
                    basCommForm.pShowMessageLabel(Me, lblMessage, True, "Outputting...", 3)

                    Do While pNpgRds.Read
                        'カウンタ計算
                        intDebugCount = 0

                        bolOFF = False

                        ' The header number uses intRowCount as left by the previous record.
                        ' intRowCount is then reset from the grid's RowCount, and that index
                        ' addresses every cell written for this record.
                        objGrid.Rows.Add("ROW_" & Format(intRowCount, mFORMAT_NUM5))
                        intRowCount = objGrid.RowCount - 1
                        objGrid(COL_CHECK, intRowCount).Value = ""

                        'データ出力
                        objGrid(COL_DATE, intRowCount).Value = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)

                        'テーブル名からその年を取得。
                        strTableValue_ = basComm.pIn2String(pNpgRds.Item("table_name"), False, "", False)
                        objGrid(COL_TABLE_NAME, intRowCount).Value = strTableValue_
                        '上記のテーブルは日付部分で分割されているため、テーブル名からその年月を取得する。
                        strTableNameTarget = strTableValue_.ToLower()

                        '基準となるための年月を取得する
                        For intTableNameCt = 0 To olistTableName.Count - 1
                            ' Strips the parent table name from the history table name. An exact
                            ' match means the row is the parent itself, so the target is cleared.
                            ' A match anywhere inside the name removes the parent part; for
                            ' example "sales_part_9" with parent "sales" leaves "_part_9". The
                            ' first matching parent in descending order wins.
                            strWYmd = olistTableName(intTableNameCt)

                            If strTableNameTarget = strWYmd Then
                                '主テーブルのため飛ばす
                                strTableNameTarget = ""
                                Exit For
                            ElseIf Not strTableNameTarget.IndexOf(strWYmd) = -1 Then
                                strTableNameTarget = strTableNameTarget.Replace(strWYmd, "")
                                Exit For
                            End If
                        Next
                        ' An empty target means the row is a parent table. A target equal to the
                        ' original name means no parent matched. In both cases no partition value
                        ' is written.
                        If strTableNameTarget.Length = 0 Then
                            '何もしない
                        Else
                            If strTableNameTarget = strTableValue_ Then
                                '何もしない
                            Else
                                ' Underscores are dropped, so "_part_9" is shown as "part9".
                                objGrid(COL_TABLE_PARTITION, intRowCount).Value = strTableNameTarget.Replace("_", "")

                                ' With chkMatchMonth unchecked, a partition whose suffix sorts at
                                ' or after strBaseMonth is marked "-" and greyed. bolOFF then
                                ' keeps the size colouring below from overriding it.
                                If chkMatchMonth.Checked = True Then
                                    '何もしない
                                Else
                                    '削除対象..
                                    If strBaseMonth <= objGrid(COL_TABLE_PARTITION, intRowCount).Value Then
                                        '当月以降
                                        objGrid(COL_CHECK, intRowCount).Value = "-"
                                        objGrid.Rows(intRowCount).DefaultCellStyle.BackColor = Color.LightGray

                                        bolOFF = True
                                    End If
                                End If
                            End If
                        End If

                        'チェック
                        objGrid(COL_N_LIVE_TUP, intRowCount).Value = basComm.pIn2Number(pNpgRds.Item("n_live_tup"))
                        ' last_vacuum is shown with seconds. The sizes below are divided by
                        ' 1048576 to turn bytes into megabytes, so 5242880 bytes shows as 5. The
                        ' ptotal_size alias is read in lower case because PostgreSQL folds the
                        ' unquoted pTOTAL_SIZE alias.
                        objGrid(COL_LAST_VACUUM, intRowCount).Value = basComm.pIn2String(pNpgRds.Item("last_vacuum"), False, "yyyy/MM/dd HH:mm:ss", False)
                        'byteをメガバイトへ
                        dblOneSize0 = basComm.pIn2Number(pNpgRds.Item("total_size")) / 1048576
                        dblOneSize = basComm.pIn2Number(pNpgRds.Item("ptotal_size")) / 1048576
                        dblSizeDiff = basComm.pIn2Number(pNpgRds.Item("DIFF")) / 1048576
                        objGrid(COL_TOTAL_SIZE, intRowCount).Value = dblOneSize0
                        objGrid(COL_TOTAL_SIZE_PREV, intRowCount).Value = dblOneSize
                        objGrid(COL_DIFF_SIZE, intRowCount).Value = dblSizeDiff

                        If bolOFF = True Then
                            '何もしない
                        Else
                            ' An oid of 0 comes from the unmatched join with pg_class and means
                            ' the table no longer exists. The whole row is greyed and marked "-".
                            If basComm.pIn2Number(pNpgRds.Item("oid")) = 0 Then
                                '実態がないテーブルのため色を変更。
                                objGrid(COL_CHECK, intRowCount).Value = "-"
                                objGrid.Rows(intRowCount).DefaultCellStyle.BackColor = Color.LightGray
                            Else
                                ' Colour order matters. With a threshold of 100, a growth of 150
                                ' MB turns pink. Two zero sizes grey only the three size cells. A
                                ' shrink such as -3 MB gets red text, and any other change gets a
                                ' light blue background.
                                If dblSizeDiff >= intVACUUM_Num Then
                                    objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightPink
                                ElseIf dblOneSize0 = dblOneSize And dblOneSize0 = 0 Then
                                    objGrid(COL_TOTAL_SIZE, intRowCount).Style.BackColor = Color.LightGray
                                    objGrid(COL_TOTAL_SIZE_PREV, intRowCount).Style.BackColor = Color.LightGray
                                    objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightGray
                                Else
                                    If dblSizeDiff < 0 Then
                                        objGrid(COL_DIFF_SIZE, intRowCount).Style.ForeColor = Color.Red
                                    Else
                                        objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightBlue
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If
                pNpgRds.Close()

                ' Runs only after the reader is closed and every row is in the grid.
                ChkVACUUMtoGrid(False)

                objGrid.Focus()

                ' Thousands separator plus a trailing space, so 1234 rows shows as "1,234 ".
                txtRowsCount.Text = objGrid.RowCount.ToString("#,0") & " "

                NPGGet_HIS_PG_STAT_ALL_TABLES = basComm.eRetCode.ok
            End With
        Catch ex As Exception
            ' The message includes the grid row index reached, which shows how far the output got
            ' before the failure.
            strErrAdd = "NPGGet_HIS_PG_STAT_ALL_TABLES.Error."
            strErrAdd &= vbCrLf & " Msg   : " & ex.Message
            strErrAdd &= vbCrLf & " Rows  : " & intRowCount

            ' Auto-run mode suppresses the dialog; the caller still receives failed.
            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strErrAdd, "Confirm", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            pNpgCmd.Dispose()
        End Try

        ' Reached after both success and a caught exception, but not after the early return on
        ' connection failure.
        mbolReadData = False
    End Function
#End Region

    '---------------------------------------------------------------------
    '処理概要：INDEX_SIZEデータ読込
    '
    '---------------------------------------------------------------------
#Region "NPGGet_HIS_INDEX_SIZE: Npgデータ読込"
    ''' <summary>
    ''' Index counterpart of the table loader. It uses the same snapshot, partition and colouring
    ''' steps, with four differences. Rows are keyed by table and index name. The threshold range
    ''' starts at 10. No NULL sizes are rewritten. Only the exact current month is greyed.
    ''' </summary>
    Private Function NPGGet__HIS_INDEX_SIZE() As basComm.eRetCode
        ' Failed is the default, and only the last step of the Try sets ok.
        NPGGet__HIS_INDEX_SIZE = basComm.eRetCode.failed

        Dim strErrAdd As String = ""                                   'エラー発生時の追加メッセージ
        Dim strWYmd As String = ""                                     '機能：処理年月
        Dim strTableNameTarget As String = ""                          '機能：テーブル名から取得した年月部分
        Dim strTableValue_ As String = ""                              '機能：テーブル名
        Dim datHisDate As DateTime = DateAdd(DateInterval.Day, -7, Now) '機能：HIS表データのチェック年月
        Dim datHisDate2 As DateTime = DateAdd(DateInterval.Day, -7, Now) '機能：HIS表データのチェック年月
        Dim intRowCount As Integer = 0                                 '機能：読込データ行
        Dim intColCount As Integer = 0                                 '機能：読込データ列
        Dim lngIndex As Long = 0                                       '機能：データインデックス
        Dim strWork As String = ""                                     '機能：配列データ退避用
        Dim dblOneSize0 As Double = 0                                  '機能： 現在のサイズ
        Dim dblOneSize As Double = 0                                   '機能： 一段前のサイズ
        Dim dblSizeDiff As Double = 0                                  '機能： DIFF

#Region "SQL_DEBUG_STR"
        Dim intDebugCount As Integer = 0
        Dim olistDebug_STR As New List(Of String)
#End Region

        'INDEX閾値
        '機能：INDEXサイズ閾値
        Dim intINDEX_Num As Integer = CInt(basComm.pIn2Number(txtINDEX_Num.Text))

        Dim olistTableName As New List(Of String)
        Dim intTableNameCt As Integer = 0
        Dim bolOFF As Boolean

        'VACUUMより、一ヶ月分回す。
        Dim strBaseMonth As String      '基準となる冗長データ格納年月

        strBaseMonth = Now.ToString("yyyyMM") & "01"
        bolOFF = False

        Dim olistDEL As New List(Of String)

        ' 接続クラスの宣言
        Dim pinfNpgDb As New basComm.pinfDbSetting
        Dim pNpgCmd As New NpgsqlCommand
        Dim pNpgRds As NpgsqlDataReader = Nothing
        Dim strSQL As String = ""

        GridIni(chkModeIndex.Checked)

        basComm.pDoevents()

        'データグリッドをクリアする
        txtRowsCount.Text = ""
        txtCheckNum.Text = ""

        mbolReadData = True

        'PGへ接続
        basComm.pRetVal = NPGConnection()
        If basComm.pRetVal = basComm.eRetCode.failed Then
            Return basComm.eRetCode.failed
        End If

        ' Clamps the megabyte growth threshold to 10..9999, so 5 becomes 10.
        If intINDEX_Num < 10 Then
            intINDEX_Num = 10
        End If
        If intINDEX_Num > 9999 Then
            intINDEX_Num = 9999
        End If

        Try
            'NPGクエリコマンドオブジェクト生成

            pNpgCmd.Connection = mNpgConn

            'SQLの作成
            With pinfNpgDb
                '処理基本年月を求める
                strSQL = " SELECT"
                strSQL &= " MAX(h.his_ymd) as his_ymd"
                strSQL &= " FROM _HIS_INDEX_SIZE as h"
                ' MAX returns a single row even when no snapshot matches, so the empty-string and
                ' date checks decide whether datHisDate changes.
                strSQL &= " WHERE h.his_ymd >= '" & datHisDate.ToString("yyyy/MM/dd") & "'"

                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    pNpgRds.Read()
                    strWYmd = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)
                    If strWYmd.Length = 0 Then
                        '遍歴データはない
                    Else
                        If basComm.pIsDate(strWYmd, True) = False Then
                        Else
                            datHisDate = CDate(strWYmd)
                        End If
                    End If
                End If
                pNpgRds.Close()

                '比較対象となる前回の年月を求める
                strSQL = " SELECT"
                strSQL &= " MAX(h.his_ymd) as his_ymd"
                strSQL &= " FROM _HIS_INDEX_SIZE as h"
                ' Must follow the update of datHisDate so the previous snapshot is the one just
                ' before the newest.
                strSQL &= " WHERE h.his_ymd < '" & datHisDate.ToString("yyyy/MM/dd") & "'"

                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    pNpgRds.Read()
                    strWYmd = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)
                    If strWYmd.Length = 0 Then
                        '遍歴データはない
                    Else
                        If basComm.pIsDate(strWYmd, True) = False Then
                        Else
                            datHisDate2 = CDate(strWYmd)
                        End If
                    End If
                End If
                pNpgRds.Close()


                'テーブル構成が変わったことをふまえて、テーブル名から年度を特定する。
                strSQL = "SELECT "
                strSQL &= " relname as table_name"
                strSQL &= " FROM pg_class "
                strSQL &= " WHERE relkind = 'p' "
                ' Descending order lets longer parent names that begin with a shorter parent name
                ' match first in the stripping loop.
                strSQL &= " ORDER BY relname DESC "
                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)
                If pNpgRds.HasRows = False Then
                Else
                    While pNpgRds.Read()
                        olistTableName.Add(basComm.pIn2String(pNpgRds.Item("table_name"), False, "", False).ToLower())
                    End While
                End If
                pNpgRds.Close()

                'データを呼び出しSQL作成
                strSQL = " SELECT " & vbCrLf
                ' SIZE_BYTES difference in bytes. An index with no previous snapshot counts as 0
                ' before, so its DIFF is its full size.
                strSQL &= "  (COALESCE(m.SIZE_BYTES,0) - COALESCE(p.SIZE_BYTES,0)) as DIFF " & vbCrLf
                strSQL &= " ,m.* " & vbCrLf
                strSQL &= " ,p.SIZE_BYTES as pSIZE_BYTES " & vbCrLf
                strSQL &= " ,c.INDEX_NAME as cINDEX_NAME" & vbCrLf
                strSQL &= " FROM ( " & vbCrLf
                strSQL &= "        SELECT * FROM _HIS_INDEX_SIZE " & vbCrLf
                strSQL &= "        WHERE  his_ymd = '" & datHisDate.ToString("yyyy/MM/dd") & "' " & vbCrLf
                strSQL &= "    ) as m " & vbCrLf
                strSQL &= "    LEFT OUTER JOIN ( " & vbCrLf
                strSQL &= "        SELECT * FROM _HIS_INDEX_SIZE " & vbCrLf
                strSQL &= "        WHERE  his_ymd = '" & datHisDate2.ToString("yyyy/MM/dd") & "' " & vbCrLf
                strSQL &= "    ) as p " & vbCrLf
                ' Index history has no relation id here, so snapshots are paired by table and
                ' index name together.
                strSQL &= "    ON  m.TABLE_NAME = p.TABLE_NAME " & vbCrLf
                strSQL &= "    AND m.INDEX_NAME = p.INDEX_NAME " & vbCrLf
                strSQL &= "    LEFT OUTER JOIN ( " & vbCrLf
                strSQL &= "        SELECT " & vbCrLf
                strSQL &= "             relname      as TABLE_NAME " & vbCrLf
                strSQL &= "            ,indexrelname as INDEX_NAME" & vbCrLf
                ' Lists indexes that currently exist on public tables. A history row with no match
                ' here gets an empty cINDEX_NAME and is greyed in the loop.
                strSQL &= "        FROM   pg_stat_user_indexes " & vbCrLf
                strSQL &= "        WHERE  schemaname = 'public' " & vbCrLf
                strSQL &= "    ) as c " & vbCrLf
                strSQL &= "    ON  m.TABLE_NAME = c.TABLE_NAME " & vbCrLf
                strSQL &= "    AND m.INDEX_NAME = c.INDEX_NAME " & vbCrLf
                strSQL &= " ORDER BY 1 DESC , m.table_name, m.INDEX_NAME, m.his_ymd " & vbCrLf

                ' In debug mode the SQL text is logged before it runs.
                If mbolDebugMode = False Then
                Else
                    olistDebug_STR.Add(strSQL)
                    basComm.pLogPutToFile(olistDebug_STR, "SQL_" & Me.Name & "_NPGGet__HIS_INDEX_SIZE", False)
                End If
                pNpgCmd.CommandText = strSQL.Replace(vbCrLf, " ")
                pNpgRds = pNpgCmd.ExecuteReader(CommandBehavior.Default)

                If pNpgRds.HasRows = False Then

                Else
                    basCommForm.pShowMessageLabel(Me, lblMessage, True, "Outputting...", 3)

                    Do While pNpgRds.Read
                        'カウンタ計算
                        intDebugCount = 0

                        bolOFF = False

                        ' The header uses the previous intRowCount, and the row index is then
                        ' taken from the grid's RowCount.
                        objGrid.Rows.Add("ROW_" & Format(intRowCount, mFORMAT_NUM5))
                        intRowCount = objGrid.RowCount - 1
                        objGrid(COL_CHECK, intRowCount).Value = ""

                        'データ出力
                        objGrid(COL_DATE, intRowCount).Value = basComm.pIn2String(pNpgRds.Item("his_ymd"), False, "yyyy/MM/dd", False)

                        'テーブル名からその年を取得。
                        strTableValue_ = basComm.pIn2String(pNpgRds.Item("table_name"), False, "", False)
                        objGrid(COL_TABLE_NAME, intRowCount).Value = strTableValue_
                        ' Extra column in index mode, filled from the same reader row.
                        objGrid(COL_INDEX_NAME, intRowCount).Value = basComm.pIn2String(pNpgRds.Item("index_name"), False, "", False)

                        '上記のテーブルは日付部分で分割されているため、テーブル名からその年月を取得する。
                        strTableNameTarget = strTableValue_.ToLower()

                        '基準となるための年月を取得する
                        For intTableNameCt = 0 To olistTableName.Count - 1
                            ' An exact match with a parent name clears the target. A match inside
                            ' the name removes the parent part and leaves the partition suffix.
                            strWYmd = olistTableName(intTableNameCt)

                            If strTableNameTarget = strWYmd Then
                                '主テーブルのため飛ばす
                                strTableNameTarget = ""
                                Exit For
                            ElseIf Not strTableNameTarget.IndexOf(strWYmd) = -1 Then

                                strTableNameTarget = strTableNameTarget.Replace(strWYmd, "")
                                Exit For
                            End If
                        Next
                        ' Nothing is written when the row is a parent table or no parent name
                        ' matched.
                        If strTableNameTarget.Length = 0 Then
                            '何もしない
                        Else
                            If strTableNameTarget = strTableValue_ Then
                                '何もしない
                            Else
                                objGrid(COL_TABLE_PARTITION, intRowCount).Value = strTableNameTarget.Replace("_", "")

                                ' Unlike the table loader, only a suffix equal to strBaseMonth is
                                ' greyed. Partitions from later months are still coloured by size.
                                If chkMatchMonth.Checked = True Then
                                    '何もしない
                                Else
                                    '削除対象..
                                    If strBaseMonth = objGrid(COL_TABLE_PARTITION, intRowCount).Value Then
                                        '当月
                                        objGrid(COL_CHECK, intRowCount).Value = "-"
                                        objGrid.Rows(intRowCount).DefaultCellStyle.BackColor = Color.LightGray

                                        bolOFF = True
                                    End If
                                End If
                            End If
                        End If

                        'byteをメガバイトへ
                        dblOneSize0 = basComm.pIn2Number(pNpgRds.Item("SIZE_BYTES")) / 1048576
                        ' Sizes are shown in megabytes; 2097152 bytes becomes 2.
                        dblOneSize = basComm.pIn2Number(pNpgRds.Item("pSIZE_BYTES")) / 1048576
                        dblSizeDiff = basComm.pIn2Number(pNpgRds.Item("DIFF")) / 1048576
                        objGrid(COL_TOTAL_SIZE, intRowCount).Value = dblOneSize0
                        objGrid(COL_TOTAL_SIZE_PREV, intRowCount).Value = dblOneSize
                        objGrid(COL_DIFF_SIZE, intRowCount).Value = dblSizeDiff

                        '表示しない判定を入れる。
                        If bolOFF = True Then
                            '何もしない
                        Else
                            ' An empty cINDEX_NAME means the index is no longer present on a
                            ' public table. The row is greyed and marked "-".
                            If basComm.pIn2String(pNpgRds.Item("cINDEX_NAME"), False, "", False).Length = 0 Then
                                '実態がないインデックスのため色を変更。
                                objGrid(COL_CHECK, intRowCount).Value = "-"
                                objGrid.Rows(intRowCount).DefaultCellStyle.BackColor = Color.LightGray
                            Else
                                ' The same colour order as for tables: pink at or above the
                                ' threshold, grey when both sizes are zero, red text on a shrink,
                                ' light blue otherwise.
                                If dblSizeDiff >= intINDEX_Num Then
                                    objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightPink
                                ElseIf dblOneSize0 = dblOneSize And dblOneSize0 = 0 Then
                                    objGrid(COL_TOTAL_SIZE, intRowCount).Style.BackColor = Color.LightGray
                                    objGrid(COL_TOTAL_SIZE_PREV, intRowCount).Style.BackColor = Color.LightGray
                                    objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightGray
                                Else
                                    If dblSizeDiff < 0 Then
                                        objGrid(COL_DIFF_SIZE, intRowCount).Style.ForeColor = Color.Red
                                    Else
                                        objGrid(COL_DIFF_SIZE, intRowCount).Style.BackColor = Color.LightBlue
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If
                pNpgRds.Close()

                ' Runs after the reader is closed and all index rows are in the grid.
                ChkVACUUMtoGrid(False)

                objGrid.Focus()

                txtRowsCount.Text = objGrid.RowCount.ToString("#,0") & " "

                NPGGet__HIS_INDEX_SIZE = basComm.eRetCode.ok
            End With
        Catch ex As Exception
            ' The message includes the row index reached when the failure happened.
            strErrAdd = "NPGGet__HIS_INDEX_SIZE.Error."
            strErrAdd &= vbCrLf & " Msg   : " & ex.Message
            strErrAdd &= vbCrLf & " Rows  : " & intRowCount

            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strErrAdd, "Confirm", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' The command is disposed whether the queries succeeded or failed.
            pNpgCmd.Dispose()
        End Try

        mbolReadData = False
    End Function
#End Region

    '------------------------------------------------------------------------------
    '機能：VACUUM処理をかけるためのbatファイル名取得(テーブル)
    '
    '------------------------------------------------------------------------------
    Private Function GetBatVACUUMname() As String
        ' Returns the fixed name unless chkAddDbName is checked. In that case the trimmed database
        ' name is inserted before ".bat", so a database "sales" gives
        ' "_batVACUUM_Start_sales.bat".
        Dim strBatFn = "_batVACUUM_Start.bat"

        If chkAddDbName.Checked = False Then
            strBatFn = "_batVACUUM_Start.bat"
        Else
            strBatFn = "_batVACUUM_Start_" & txtNpgSQLDbName.Text.Trim() & ".bat"
            ' The name comes from the free-text database name box, so it is passed through
            ' basFile.pReplaceInvalidChar before it is used as a file name.
            strBatFn = basFile.pReplaceInvalidChar(strBatFn, False)
        End If
        GetBatVACUUMname = strBatFn

    End Function

    '------------------------------------------------------------------------------
    '機能：REINDEX処理をかけるためのbatファイル名取得(インデックス)
    '
    '------------------------------------------------------------------------------
    Private Function GetBatReINDEXname() As String
        ' Same naming rule as the VACUUM batch name, with the REINDEX prefix.
        Dim strBatFn = "_batReINDEX_Start.bat"

        If chkAddDbName.Checked = False Then
            strBatFn = "_batReINDEX_Start.bat"
        Else
            strBatFn = "_batReINDEX_Start_" & txtNpgSQLDbName.Text.Trim() & ".bat"
            ' The database name typed by the user goes through basFile.pReplaceInvalidChar before
            ' becoming part of the file name.
            strBatFn = basFile.pReplaceInvalidChar(strBatFn, False)
        End If
        GetBatReINDEXname = strBatFn

    End Function

End Class
