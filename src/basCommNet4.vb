''' <summary>
''' Decodes percent-encoded URL text back into plain characters.
''' </summary>
Module basCommNet4
    Public Function pURLDecode(strIn As String) As String
        ' Preset so that any decoding exception returns the input unchanged.
        Dim strReturn As String = strIn
        Try
            strReturn = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As System.Exception
        End Try
        Return strReturn
    End Function
End Module
