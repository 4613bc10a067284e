Imports System.IO

''' <summary>One test for each job of the program, through frmMain as the program makes it.</summary>
Public Class JobTests
    Inherits FormTestBase

    <Fact>
    Public Sub Start_OpensAndRestoresTheLastConnectionAndControls()
        Dim objForm = OpenForm()
        Assert.Contains(" ver : " & basComm.pGetAppVersion(True), objForm.Text)
        objForm.txtNpgSQLHostName.Text = Host
        objForm.txtNpgSQLUserName.Text = User
        objForm.txtNpgSQLPassword.Text = "pässword:1"
        objForm.txtNpgSQLDbName.Text = DbName
        objForm.txtVACUUM_Num.Text = "250"
        objForm.txtINDEX_Num.Text = "30"
        objForm.chkPara.Checked = True
        objForm.chkAddDbName.Checked = True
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
        Connect(objForm)
        Assert.Equal({"None", "None", "None"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
        Assert.True(objForm.panSetting.Visible)
        Assert.Single(Dialogs)

        Click(objForm.cmd01)
        Click(objForm.cmd02)
        Click(objForm.cmd03)
        Sql("CREATE TABLE t_big (id int)")
        AddSnapshot(0, "t_big", 300)
        Click(objForm.cmdDisConnect)
        Click(objForm.cmdPostgreSQLConnect)
        Assert.Equal({"OK", "OK", "OK"}, {objForm.lbl01.Text, objForm.lbl02.Text, objForm.lbl03.Text})
        Assert.False(objForm.panPostgreSQL.Enabled)
        Assert.Equal(1, objForm.objGrid.RowCount)
        Assert.Equal("t_big", objForm.objGrid(2, 0).Value)
    End Sub

    <Fact>
    Public Sub ConnectMistakes_AreLoggedAndConnectNothing()
        Dim objForm = OpenForm()
        Connect(objForm, "")
        Connect(objForm, "localhost")
        Assert.Equal({"     [ERROR] : Host Name.が未設定です.", "     [ERROR] : Host Name.がIPAddressとして正しくありません."}, LogLines(objForm))
        Assert.Equal(2, Dialogs.Count)
        Assert.False(objForm.panTableInfo.Enabled)
        Assert.True(objForm.panPostgreSQL.Enabled)

        ' lstLog is drawn by its owner: the entry's text must reach the screen.
        Dim objList = objForm.lstLog
        Using objBitmap As New Bitmap(objList.Width, objList.Height)
            objList.DrawToBitmap(objBitmap, New Rectangle(Point.Empty, objList.Size))
            Dim objRow = objList.GetItemRectangle(0)
            Dim objColors As New HashSet(Of Integer)
            For intX = objRow.Left + 2 To objRow.Right - 3
                objColors.Add(objBitmap.GetPixel(intX, objRow.Top + objRow.Height \ 2).ToArgb())
            Next
            Assert.True(objColors.Count > 2, "the log entry is not drawn")
        End Using
    End Sub

End Class
