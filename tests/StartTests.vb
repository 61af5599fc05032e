''' <summary>
''' Starts the built DryWeb.exe as a user does and reads what it writes: DryWeb.dml beside the exe
''' and, for the start page, the page it writes into its temp folder.
''' </summary>
Public Class StartTests
    Private ReadOnly mstrExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DryWeb.exe")
    ''' <summary>
    ''' Path.ChangeExtension matches the name clsDryNI builds by default: "DryWeb.exe" becomes
    ''' "DryWeb.dml".
    ''' </summary>
    Private ReadOnly mstrDml As String = Path.ChangeExtension(mstrExe, "dml")
    Private ReadOnly mstrDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName

    ''' <summary>Runs the exe until ynDone holds, then ends it by its handle.</summary>
    Private Sub Launch(ByVal strArgs As String, ByVal ynDone As Func(Of Boolean))
        Dim psi As New ProcessStartInfo("mono", """" & mstrExe & """ " & strArgs)
        psi.UseShellExecute = False
        ' On Unix, TMPDIR decides Path.GetTempPath in the child process, so its temp pages land in
        ' mstrDir.
        psi.EnvironmentVariables("TMPDIR") = mstrDir
        Using p As Process = Process.Start(psi)
            Try
                Dim dtEnd As Date = Date.Now.AddSeconds(60)
                ' Polls every 200 ms for up to 60 seconds, and stops early if the process exits.
                Do Until Date.Now > dtEnd OrElse p.HasExited
                    Try
                        ' Errors from ynDone, such as a file not yet written or still locked, are
                        ' ignored and retried. Exit Sub still runs the Finally block.
                        If ynDone() Then Exit Sub
                    Catch
                    End Try
                    Threading.Thread.Sleep(200)
                Loop
                ' Reached only on timeout or an early exit.
                Assert.True(False, "DryWeb did not get there: " & strArgs)
            Finally
                If Not p.HasExited Then p.Kill()
                ' Waiting for exit lets the process release its files before the test reads them.
                p.WaitForExit()
            End Try
        End Using
    End Sub

    Private Function LastURL() As String
        ' A new store each call rereads the file, so each save by the running exe is seen.
        Return New clsDryNI(mstrDml).ValueGet("LastURL", "")
    End Function

    <Fact>
    Public Sub PageArgumentIsShownAndSaved()
        Dim strPage As String = Path.Combine(mstrDir, "page.htm")
        File.WriteAllText(strPage, "<html><body>Hello</body></html>")
        ' Deleting the settings file stops a LastURL left by an earlier run from meeting the
        ' condition.
        File.Delete(mstrDml)
        Launch("""" & strPage & """", Function() LastURL() = strPage)
    End Sub

    <Fact>
    Public Sub ImageArgumentIsWrappedInAPage()
        Dim strImage As String = Path.Combine(mstrDir, "pic.PNG")
        Using bmp As New Drawing.Bitmap(4, 4)
            bmp.Save(strImage, Drawing.Imaging.ImageFormat.Png)
        End Using
        File.Delete(mstrDml)
        Launch("""" & strImage & """", Function() LastURL().EndsWith(".htm"))
        Assert.Equal("<html><img src=""" & strImage & """></html>", File.ReadAllText(LastURL()))
    End Sub

    <Fact>
    Public Sub StartPageListsKeysAndLastLocation()
        Dim xSettings As New clsDryNI(mstrDml)
        xSettings.ValueSet("LastURL", "/somewhere/last.htm")
        xSettings.SaveData()
        Dim strStart As String = ""
        Launch("", Function()
                       ' Until a page exists, indexing the empty file list throws, and Launch
                       ' retries.
                       strStart = File.ReadAllText(Directory.GetFiles(mstrDir, "*.htm")(0))
                       Return strStart.Contains("</a>")
                   End Function)
        Assert.Contains("Dry Web " & GetType(clsDryNI).Assembly.GetName.Version.ToString, strStart)
        Assert.Contains("CAS F12 = Load URL", strStart)
        Assert.Contains("<a href=""/somewhere/last.htm"">", strStart)
    End Sub
End Class
