Imports System.IO

''' <summary>
''' Each section's log file, in a folder named by the suite's title under the user's
''' application data.
''' </summary>
Public Class CLog

    Public Sub SaveMessage(ByVal section As String, ByVal title As String, ByVal msg As String, _
                           ByVal overwriteMode As Boolean)
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                                            YSUtil_GetAppTitle())
        Directory.CreateDirectory(folder)
        Dim logFile As String = Path.Combine(folder, section & ".log")
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & title & ": " & msg & Environment.NewLine
        If overwriteMode Then
            File.WriteAllText(logFile, line)
        Else
            File.AppendAllText(logFile, line)
        End If
    End Sub

End Class
