''' <summary>
''' File and folder helpers. The program's folder is the folder of lorviTia.exe itself.
''' </summary>
Module basFile

    Private ReadOnly mAppLocation As String = GetType(basFile).Assembly.Location

    ''' <summary>The program file's name with its extension.</summary>
    Public Function pGetAppExeName() As String
        Return IO.Path.GetFileName(mAppLocation)
    End Function

    ''' <summary>The program file's name without its extension.</summary>
    Public Function pGetApp2RouteExecuteName() As String
        Return IO.Path.GetFileNameWithoutExtension(mAppLocation)
    End Function

    Public Function pGetAppPath() As String
        Return IO.Path.GetDirectoryName(mAppLocation)
    End Function

    ''' <summary>The folder of the task batch files: the program's folder.</summary>
    Public Function pGetPath2Exe() As String
        Return pGetAppPath()
    End Function

    Public Function pGetPath2Temp() As String
        Return IO.Path.GetTempPath()
    End Function

    Public Function pGetPath2AppData() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    End Function

    ''' <summary>The settings folder under the program's folder, made when missing.</summary>
    Public Function pGetPathAppPathSetting() As String
        Dim strPath As String = pAdd_PathFileNet(pGetAppPath(), "Setting")
        pCreateFolder(strPath)
        Return strPath
    End Function

    Public Function pAdd_PathFile(ByVal strFolder As String, ByVal strFile As String) As String
        Return pAdd_PathFileNet(strFolder, strFile)
    End Function

    Public Function pAdd_PathFileNet(ByVal strFolder As String, ByVal strFile As String) As String
        Return IO.Path.Combine(strFolder, strFile)
    End Function

    ''' <summary>ok when the file exists.</summary>
    Public Function pChk_File(ByVal strPathFile As String) As eRetCode
        Return If(IO.File.Exists(strPathFile), eRetCode.ok, eRetCode.failed)
    End Function

    ''' <summary>Deletes the file; a file in use stays. Every caller passes "" as strMsg.</summary>
    Public Sub pFileDelete(ByVal strPathFile As String, ByVal strMsg As String)
        Try
            IO.File.Delete(strPathFile)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Moves the file, replacing the target.</summary>
    Public Sub pFileMove(ByVal strFrom As String, ByVal strTo As String)
        Try
            If IO.File.Exists(strFrom) Then
                IO.File.Delete(strTo)
                IO.File.Move(strFrom, strTo)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pCreateFolder(ByVal strPath As String)
        IO.Directory.CreateDirectory(strPath)
    End Sub

    ''' <summary>Replaces the characters that a file name can't hold with "_", and spaces too when bolSpace.</summary>
    Public Function pReplaceInvalidChar(ByVal strName As String, ByVal bolSpace As Boolean) As String
        For Each chrInvalid As Char In IO.Path.GetInvalidFileNameChars().Concat("\/:*?""<>|")
            strName = strName.Replace(chrInvalid, "_"c)
        Next
        Return If(bolSpace, strName.Replace(" "c, "_"c), strName)
    End Function

    ''' <summary>Opens the folder or file in Windows Explorer (stubs/explorer.exe on Linux).</summary>
    Public Sub pOpenExplorer(ByVal strPath As String)
        Try
            Process.Start("explorer.exe", strPath)
        Catch ex As Exception
        End Try
    End Sub

End Module
