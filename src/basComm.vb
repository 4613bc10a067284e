''' <summary>
''' Shared values, conversions and log helpers of the program. A Boolean that every caller passes
''' with the same value is named for its role and has no behaviour beyond what that value needs.
''' </summary>
Module basComm

    ''' <summary>failed is 0, the default, so a function that never sets its result fails.</summary>
    Public Enum eRetCode
        failed = 0
        ok = 1
    End Enum

    Public Enum eGetSave
        eGet
        eSave
    End Enum

    ''' <summary>The task batch files that putbatfile_Task writes.</summary>
    Public Enum enumCreate
        c05_bat_funcHIS_INDEX = 5
        c06_bat_HIS_PG_STAT = 6
    End Enum

    Public pRetVal As eRetCode
    Public pbolDebugMode As Boolean = False

    Public Const pFORMAT_DATE_YMDTIME As String = "yyyy/MM/dd HH:mm:ss"
    Public Const pMSG_MARK_CHECK As String = "✓"
    Public Const pMSG_MARK_OFF As String = ""

    ''' <summary>The environment variable that switches debug mode on when it is 1.</summary>
    Private Const mENV_DEBUG As String = "LORVITIA_DEBUG"

    Public Structure pinfDbSetting
        Dim strHostName As String
        Dim strDBname As String
        Dim strUserName As String
        Dim strPassword As String
        Dim lngPort As Long
    End Structure

    ''' <summary>Nothing and DBNull give "". A date with a format is written in that format.</summary>
    Public Function pIn2String(ByVal objValue As Object, ByVal bolTrim As Boolean,
                               ByVal strFormat As String, ByVal bolZeroToEmpty As Boolean) As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then
            Return ""
        End If
        If TypeOf objValue Is Date AndAlso strFormat.Length > 0 Then
            Return CDate(objValue).ToString(strFormat)
        End If
        Return objValue.ToString()
    End Function

    ''' <summary>Nothing, DBNull and text that is no number give 0; "1,234 " gives 1234.</summary>
    Public Function pIn2Number(ByVal objValue As Object) As Double
        Dim dblValue As Double = 0
        If objValue Is Nothing OrElse IsDBNull(objValue) Then
            Return 0
        End If
        If TypeOf objValue Is String Then
            Double.TryParse(CStr(objValue), Globalization.NumberStyles.Any, Nothing, dblValue)
            Return dblValue
        End If
        Try
            dblValue = Convert.ToDouble(objValue)
        Catch ex As Exception
        End Try
        Return dblValue
    End Function

    Public Function pIsDate(ByVal strDate As String, ByVal bolTrim As Boolean) As Boolean
        Return IsDate(If(bolTrim, strDate.Trim(), strDate))
    End Function

    Public Sub pDoevents()
        Application.DoEvents()
    End Sub

    Public Function pGetUserName() As String
        Return Environment.UserName
    End Function

    Public Function pGetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>The program's version, Major.Minor.Build.Revision when bolFull.</summary>
    Public Function pGetAppVersion(ByVal bolFull As Boolean) As String
        Dim objVersion As Version = GetType(basComm).Assembly.GetName().Version
        Return If(bolFull, objVersion.ToString(), objVersion.ToString(2))
    End Function

    ''' <summary>Debug mode is on when the environment variable LORVITIA_DEBUG is 1.</summary>
    Public Function pGetDebugMode() As Boolean
        pbolDebugMode = (Environment.GetEnvironmentVariable(mENV_DEBUG) = "1")
        Return pbolDebugMode
    End Function

    ''' <summary>
    ''' Writes the lines to a new file in the log folder, named from strName and the time.
    ''' </summary>
    Public Sub pLogPutToFile(ByVal objLines As List(Of String), ByVal strName As String, ByVal bolOpen As Boolean)
        Dim strFolder As String = pAdd_PathFileNet(pGetAppPath(), "log")
        If strName.Length = 0 Then
            strName = pGetApp2RouteExecuteName()
        End If
        Dim strPathFile As String = pAdd_PathFileNet(strFolder,
            pReplaceInvalidChar(pChkLast1(strName) & Now.ToString("yyyyMMdd_HHmmss_fff") & ".log", False))
        Try
            pCreateFolder(strFolder)
            IO.File.WriteAllLines(strPathFile, objLines, Text.Encoding.GetEncoding("Shift-JIS"))
            If bolOpen Then
                pOpenExplorer(strPathFile)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pLogPutToFileStr(ByVal strText As String, ByVal strName As String, ByVal bolOpen As Boolean)
        pLogPutToFile(New List(Of String) From {strText}, strName, bolOpen)
    End Sub

    Public Sub pPutStringToFile(ByVal strText As String, ByVal strName As String, ByVal bolOpen As Boolean)
        pLogPutToFileStr(strText, strName, bolOpen)
    End Sub

    Public Sub pLogSetMemory(ByVal strMsg As String, ByRef rLogs As List(Of String), ByVal bolAdd As Boolean)
        If bolAdd Then
            rLogs.Add(strMsg)
        End If
    End Sub

    Public Function pAddLeftSpace(ByVal strText As String, ByVal intWidth As Integer) As String
        Return strText.PadLeft(intWidth)
    End Function

    Public Function pAddRightSpace(ByVal strText As String, ByVal intWidth As Integer) As String
        Return strText.PadRight(intWidth)
    End Function

    Public Function pIsIpAddress(ByVal strText As String) As eRetCode
        Dim objAddress As Net.IPAddress = Nothing
        Return If(Net.IPAddress.TryParse(strText, objAddress), eRetCode.ok, eRetCode.failed)
    End Function

    Public Function pBase64Encord(ByVal strText As String, ByVal strEncoding As String) As String
        Return Convert.ToBase64String(Text.Encoding.GetEncoding(strEncoding).GetBytes(strText))
    End Function

    ''' <summary>Text that is no Base64 gives "".</summary>
    Public Function pBase64Decord(ByVal strText As String, ByVal strEncoding As String) As String
        Try
            Return Text.Encoding.GetEncoding(strEncoding).GetString(Convert.FromBase64String(strText))
        Catch ex As FormatException
            Return ""
        End Try
    End Function

End Module
