''' <summary>
''' The library's error log. ErrLog appends one line per call to LogFileName, creating the
''' file's folder when it is missing. A failed write is dropped, so logging never throws back
''' into the caller's error path.
''' </summary>
Public Class clsErrLog
    Public LogFileName As String = "DntFile.log"

    Public Sub ErrLog(ByVal lngErrNo As Long, ByVal strLevel As String, ByVal strMessage As String, ByVal strDetail As String)
        Try
            Dim intSep As Integer = LogFileName.LastIndexOfAny(New Char() {"\"c, "/"c})
            If intSep > 0 Then Directory.CreateDirectory(LogFileName.Substring(0, intSep))
            File.AppendAllText(LogFileName, Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & lngErrNo & vbTab & strLevel & vbTab & strMessage & vbTab & strDetail & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub
End Class
