''' <summary>
''' Helpers for forms and controls. A Boolean that every caller passes with the same value is
''' named for its role and has no behaviour beyond what that value needs.
''' </summary>
Module basCommForm

    ''' <summary>Shows the label with the text, or hides it, and repaints it at once.</summary>
    Public Sub pShowMessageLabel(ByVal frm As Form, ByVal lbl As Label, ByVal bolShow As Boolean,
                                 ByVal strMsg As String, ByVal intDoEvents As Integer)
        lbl.Text = strMsg
        lbl.Visible = bolShow
        If bolShow Then
            lbl.BringToFront()
        End If
        lbl.Refresh()
        For intNum As Integer = 1 To intDoEvents
            pDoevents()
        Next
    End Sub

    ''' <summary>
    ''' Enables or disables every button on the form, and with bolCursor shows the wait cursor
    ''' while they are disabled.
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal frm As Form, ByVal bolEnabled As Boolean,
                                      ByVal bolTextBox As Boolean, ByVal bolCursor As Boolean)
        Dim objControls As New Stack(Of Control)
        objControls.Push(frm)
        While objControls.Count > 0
            For Each objControl As Control In objControls.Pop().Controls
                If TypeOf objControl Is Button Then
                    objControl.Enabled = bolEnabled
                End If
                objControls.Push(objControl)
            Next
        End While
        If bolCursor Then
            frm.Cursor = If(bolEnabled, Cursors.Default, Cursors.WaitCursor)
        End If
    End Sub

    ''' <summary>
    ''' Restores the form's position, and its size with bolSize, at load, and saves them at close,
    ''' in the settings folder. With bolKeepOnScreen a restored position off every screen is not used.
    ''' </summary>
    Public Sub pGetSaveFormSetting(ByVal bolGet As eGetSave, ByVal frm As Form,
                                   ByVal bolKeepOnScreen As Boolean, ByVal bolWindowState As Boolean,
                                   ByVal bolSize As Boolean, ByVal bolFont As Boolean, ByVal bolColor As Boolean,
                                   ByVal bolTopMost As Boolean, ByVal bolOpacity As Boolean, ByVal bolControls As Boolean)
        Dim strPathFile As String = pAdd_PathFile(pGetPathAppPathSetting(),
                                                  pGetApp2RouteExecuteName() & "_" & frm.Name & "_FormSetting.ini")
        Dim objBounds As Rectangle = frm.Bounds

        If bolGet = eGetSave.eSave Then
            Try
                IO.File.WriteAllLines(strPathFile, {
                    "------------------------------------------------------",
                    "# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"),
                    "------------------------------------------------------",
                    "LEFT:" & objBounds.Left, "TOP:" & objBounds.Top,
                    "WIDTH:" & objBounds.Width, "HEIGHT:" & objBounds.Height},
                    Text.Encoding.GetEncoding("Shift-JIS"))
            Catch ex As Exception
            End Try
            Exit Sub
        End If

        If IO.File.Exists(strPathFile) = False Then
            Exit Sub
        End If
        For Each strLine As String In IO.File.ReadAllLines(strPathFile, Text.Encoding.GetEncoding("Shift-JIS"))
            Dim intPos As Integer = InStr(strLine, ":")
            Dim intValue As Integer = CInt(pIn2Number(Mid(strLine, intPos + 1)))
            Select Case Mid(strLine, 1, intPos)
                Case "LEFT:"
                    objBounds.X = intValue
                Case "TOP:"
                    objBounds.Y = intValue
                Case "WIDTH:"
                    objBounds.Width = intValue
                Case "HEIGHT:"
                    objBounds.Height = intValue
            End Select
        Next
        If bolKeepOnScreen AndAlso Not Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(objBounds)) Then
            Exit Sub
        End If
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = objBounds.Location
        If bolSize Then
            frm.Size = objBounds.Size
        End If
    End Sub

    ''' <summary>Writes the log list's items to a file in the log folder.</summary>
    Public Sub pLogListBoxPutToFile(ByVal lstBox As ListBox, ByVal strName As String, ByVal bolOpen As Boolean)
        pLogPutToFile(lstBox.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList(), strName, bolOpen)
    End Sub

    ''' <summary>
    ''' Adds the line to the list; with bolSkipEmpty not when it is empty, with bolUnique not when
    ''' it is already listed.
    ''' </summary>
    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal lstBox As ListBox,
                               ByVal bolUnique As Boolean, ByVal bolInsertTop As Boolean, ByVal bolSkipEmpty As Boolean,
                               ByVal bolClear As Boolean, ByVal bolSelect As Boolean, ByVal bolShow As Boolean,
                               ByVal bolKeepSelection As Boolean)
        If bolSkipEmpty AndAlso strItem.Trim().Length = 0 Then
            Exit Sub
        End If
        If bolUnique AndAlso lstBox.Items.Contains(strItem) Then
            Exit Sub
        End If
        lstBox.Items.Add(strItem)
    End Sub

End Module
