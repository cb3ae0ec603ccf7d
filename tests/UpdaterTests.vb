' Runs the built updater as users do: mono SAPB1UPDATE.exe in a folder of its own, on the
' current DISPLAY, against the stand-in update service on a free port.
Public Class UpdaterTests
    Implements IDisposable

    Private ReadOnly built As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Each test instance gets its own random temp folder, because xUnit creates a new instance for
    ''' each test, and Dispose deletes the folder.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly updateFolder As String = Path.Combine(folder, "update")
    Private ReadOnly settingsFile As String = Path.Combine(folder, "Settings.ini")
    Private ReadOnly programFolder As String = Path.Combine(folder, "app")
    Private ReadOnly port As Integer
    Private ReadOnly serviceUrl As String
    Private updater As Process

    Public Sub New()
        Directory.CreateDirectory(updateFolder)
        Directory.CreateDirectory(programFolder)
        ' The updater and libcoredll.so go into their own folder, which is also the updater's
        ' working directory.
        For Each name In {"SAPB1UPDATE.exe", "libcoredll.so"}
            File.Copy(Path.Combine(built, name), Path.Combine(programFolder, name))
        Next
        ' SAP_B1.exe is placed only in the served folder, so it exists in programFolder only if
        ' the updater downloaded it, or if a test moves it there.
        File.Copy(Path.Combine(built, "SAP_B1.exe"), Path.Combine(updateFolder, "SAP_B1.exe"))
        For Each name In {"OpenNETCF.Net.dll", "OpenNETCF.dll"}
            ' The library files hold distinct text, so a byte comparison can tell a served copy
            ' from one already present.
            File.WriteAllText(Path.Combine(updateFolder, name), "served " & name)
        Next
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        serviceUrl = String.Format("http://127.0.0.1:{0}/Service.asmx", port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An updater still running, for example after a failed assertion, is killed before its
        ' folder is deleted.
        If updater IsNot Nothing AndAlso Not updater.HasExited Then updater.Kill()
        Directory.Delete(folder, True)
    End Sub

    Private Sub WriteIni(ByVal url1 As String)
        ' URL1 and URL2 get the same address, one per line with LF endings.
        File.WriteAllText(Path.Combine(programFolder, "EBI.ini"), "URL1 = " & url1 & vbLf & "URL2 = " & url1 & vbLf)
    End Sub

    Private Sub WriteSettings(ByVal url1 As String, ByVal url2 As String)
        File.WriteAllText(settingsFile, "SERVER = 127.0.0.1" & vbLf & "COMPANY = TEST" & vbLf & "USER = test" & vbLf &
                          "URL1 = " & url1 & vbLf & "URL2 = " & url2 & vbLf)
    End Sub

    Private Sub StartUpdater()
        Dim info As New ProcessStartInfo("mono", "SAPB1UPDATE.exe") With {.WorkingDirectory = programFolder, .UseShellExecute = False}
        ' MONO_IOMAP=all makes Mono resolve paths ignoring case and backslashes.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        updater = Process.Start(info)
    End Sub

    ' Runs the updater against the stand-in service until it ends: on its own, or after its message box.
    Private Sub RunUpdate(Optional ByVal withMessageBox As Boolean = False)
        ' The service starts before the updater, so the updater's first call finds a listener, and
        ' Finally stops it even when an assertion fails.
        Dim service As Net.HttpListener = UpdateService.Start(port, updateFolder, settingsFile)
        Try
            StartUpdater()
            If withMessageBox Then
                CloseMessageBox()
            Else
                Assert.True(updater.WaitForExit(60000), "the updater did not end")
            End If
        Finally
            service.Stop()
        End Try
    End Sub

    Private Function Xdotool(ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ' Polls until the condition holds or the time is up; says whether it held.
    Private Function WaitUntil(ByVal condition As Func(Of Boolean), ByVal milliseconds As Integer) As Boolean
        ' There are milliseconds/500 + 1 checks: 20000 gives 41 checks, roughly 20 s.
        For waited As Integer = 0 To milliseconds Step 500
            If condition() Then Return True
            Threading.Thread.Sleep(500)
        Next
        Return False
    End Function

    ' The updater's MsgBox is a window titled with the program's name; it is closed with Enter.
    Private Sub CloseMessageBox()
        Dim window As String = ""
        Assert.True(WaitUntil(Function()
                                  window = Xdotool("search --name ^SAPB1UPDATE$")
                                  Return window <> ""
                              End Function, 60000), "no message box")
        ' The box must appear while the updater is still running, not after it has ended.
        Assert.False(updater.HasExited, "the updater ended before its message box was closed")
        Xdotool("key --window " & window & " Return")
        Assert.True(updater.WaitForExit(20000), "the updater did not end after its message box")
    End Sub

    <Fact>
    Public Sub StartsAndShowsItsMessageWhenEbiIniIsMissing()
        ' With no EBI.ini and no service, the updater still starts and shows its message.
        StartUpdater()
        CloseMessageBox()
    End Sub

    <Fact>
    Public Sub UnreachableUrl1ShowsItsMessageAndDownloadsNothing()
        ' EBI.ini names serviceUrl, but no service is listening, so URL1 cannot be reached.
        WriteIni(serviceUrl)
        StartUpdater()
        CloseMessageBox()
        Assert.False(File.Exists(Path.Combine(programFolder, "SAP_B1.exe")))
    End Sub

    <Fact>
    Public Sub DownloadsSapB1AndMissingLibrariesThenStartsSapB1()
        WriteIni(serviceUrl)
        ' The settings repeat the ini's URL1, so EBI.ini is expected to stay as it was.
        WriteSettings(serviceUrl, "http://127.0.0.1:1/Other.asmx")
        Dim ini As String = File.ReadAllText(Path.Combine(programFolder, "EBI.ini"))
        RunUpdate()
        For Each name In {"SAP_B1.exe", "OpenNETCF.Net.dll", "OpenNETCF.dll"}
            Assert.Equal(File.ReadAllBytes(Path.Combine(updateFolder, name)), File.ReadAllBytes(Path.Combine(programFolder, name)))
        Next
        Assert.Equal(ini, File.ReadAllText(Path.Combine(programFolder, "EBI.ini")))
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(programFolder, "SAP_B1.log")), 20000), "SAP_B1.exe was not started")
    End Sub

    <Fact>
    Public Sub AFileTheServerLacksShowsTheErrorThenStartsTheSapB1ThatIsThere()
        WriteIni(serviceUrl)
        ' The server now lacks SAP_B1.exe and answers 404, while a local copy exists for the
        ' updater to start.
        File.Move(Path.Combine(updateFolder, "SAP_B1.exe"), Path.Combine(programFolder, "SAP_B1.exe"))
        RunUpdate(withMessageBox:=True)
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(programFolder, "SAP_B1.log")), 20000), "SAP_B1.exe was not started")
    End Sub

    <Fact>
    Public Sub LeavesPresentLibrariesAndRewritesEbiIniWhenTheServerNamesAnotherUrl1()
        WriteIni(serviceUrl)
        ' The server's URL1 differs from the one in EBI.ini, which triggers the rewrite.
        WriteSettings("http://127.0.0.1:1/New.asmx", "http://127.0.0.1:2/New.asmx")
        For Each name In {"OpenNETCF.Net.dll", "OpenNETCF.dll"}
            File.WriteAllText(Path.Combine(programFolder, name), "present")
        Next
        RunUpdate()
        For Each name In {"OpenNETCF.Net.dll", "OpenNETCF.dll"}
            Assert.Equal("present", File.ReadAllText(Path.Combine(programFolder, name)))
        Next
        ' The rewritten EBI.ini must hold exactly the server's two URLs, in this order and format.
        Assert.Equal({"URL1 = http://127.0.0.1:1/New.asmx", "URL2 = http://127.0.0.1:2/New.asmx"},
                     File.ReadAllLines(Path.Combine(programFolder, "EBI.ini")))
    End Sub

End Class
