Imports System.IO
Imports System.Windows.Forms
Imports ElnetoShared
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from a clean settings section and no log.
''' </summary>
Public MustInherit Class TestBase

    Protected Const Section As String = "HideFaxNumber"
    ''' <summary>
    ''' The same path CLog builds for the HideFaxNumber section, so tests can read what the module
    ''' logs.
    ''' </summary>
    Protected Shared ReadOnly LogFile As String = Path.Combine( _
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), YSUtil_GetAppTitle(), "HideFaxNumber.log")

    Protected Sub New()
        Try
            ' DeleteSetting throws ArgumentException when the section does not exist yet, the
            ' usual case before a test has stored anything.
            DeleteSetting(YSUtil_GetAppTitle(), Section)
        Catch ex As ArgumentException
        End Try
        If File.Exists(LogFile) Then File.Delete(LogFile)
    End Sub

    Protected Shared Sub Store(ByVal key As String, ByVal value As String)
        SaveSetting(YSUtil_GetAppTitle(), Section, key, value)
    End Sub

    Protected Shared Function Setting(ByVal key As String) As String
        Return GetSetting(YSUtil_GetAppTitle(), Section, key, "")
    End Function

    ''' <summary>
    ''' Runs the action, closes each message box that it shows, and returns their titles.
    ''' </summary>
    Protected Shared Function BoxesShownBy(ByVal action As Action) As List(Of String)
        Dim titles As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop pumps, as the modal loop of a
        ' shown box does; every 50 ms the tick records and closes each open form so the action can
        ' go on.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' ToList takes a copy because closing a form removes it
                                       ' from OpenForms during the loop.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           titles.Add(box.Text)
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return titles
    End Function

End Class
