Public Class AppTests
    Private Const Setup = "[WebView] shows http://www.videohost.example/svideo/autosetup-lumia.php" & vbLf, Home = "[WebView] shows http://www.videohost.example/svideo" & vbLf
    Private Const Notice = "[WebView] <p>videohost.example memester: Recovery Mode. Please wait...</p>" & vbLf
    Private Shared ReadOnly SiteProxy As String = Site.Listen(FreePort()).Prefixes.First().Replace("*", "127.0.0.1")

    ''' <summary>
    ''' Binding to port 0 lets the OS pick an unused port, which is read back and then released so
    ''' that an HttpListener can take it.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Runs the built app with the lines as its input; gives back its standard output and error.</summary>
    Private Shared Function Run(lines As String, proxy As String, Optional folder As String = Nothing) As String()
        Dim start As New ProcessStartInfo("dotnet", Path.Combine(If(folder, AppContext.BaseDirectory), "drarotix.dll")) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.Environment("http_proxy") = proxy
        Using app = Process.Start(start)
            ' Closing input after the last line gives the app end of input, which ends its command
            ' loop and lets ReadToEnd finish.
            app.StandardInput.Write(lines)
            app.StandardInput.Close()
            ' Standard error is read concurrently while standard output is drained, so neither
            ' pipe can fill up and stall the child.
            Dim errors = app.StandardError.ReadToEndAsync()
            Return {app.StandardOutput.ReadToEnd(), errors.Result}
        End Using
    End Function

    <Fact>
    Public Sub FailedLoadsRetrySetupThenShowTheDialogAndHomeStartsANewRun()
        Dim cannot = "[WebView] cannot show http://www.videohost.example/svideo", dialog = "[Dialog] Error occurred whilst trying to load the page after 3 attempts. Try pushing the Home button." & vbLf
        Dim setupFails = cannot & "/autosetup-lumia.php" & vbLf
        ' After the home command, the failed /svideo load and two more failed setup loads make
        ' three attempts, and then the dialog and notice appear again.
        Assert.Equal(setupFails & setupFails & setupFails & dialog & Notice & cannot & vbLf & setupFails & setupFails & dialog & Notice, Run("home" & vbLf, "http://127.0.0.1:9")(0))
    End Sub

    <Fact>
    Public Sub HttpErrorsStopOnTheNoticeWithoutADialog()
        Dim port = FreePort(), server As New HttpListener
        server.Prefixes.Add($"http://*:{port}/")
        server.Start()
        Task.Run(Sub()
                     Do
                         Dim context = server.GetContext()
                         context.Response.StatusCode = 503
                         context.Response.Close()
                     Loop
                 End Sub)
        Dim cannot = "[WebView] cannot show http://www.videohost.example/svideo/autosetup-lumia.php" & vbLf
        ' A 503 still completes the load as unsuccessful: the expected output is three failures
        ' and the notice, with no dialog.
        Assert.Equal(cannot & cannot & cannot & Notice, Run("", $"http://127.0.0.1:{port}")(0))
    End Sub

    <Fact>
    Public Sub RelaunchLoadsNothingNew()
        Assert.Equal(Setup, Run("launch" & vbLf, SiteProxy)(0))
    End Sub

    <Fact>
    Public Sub MissingMarkupFailsThePageNavigation()
        Dim folder = Directory.CreateTempSubdirectory().FullName
        ' Copies every built file except the .xaml markup, so MainPage cannot find its markup; the
        ' failure message is read from standard error, index 1.
        For Each file In Directory.GetFiles(AppContext.BaseDirectory).Where(Function(f) Not f.EndsWith(".xaml"))
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        Assert.Contains("Failed to load Page drarotix.MainPage", Run("", SiteProxy, folder)(1))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub HomeButtonsAndReconfigureShowTheirPages()
        Assert.Equal(Setup & Home & Home & Setup, Run("home" & vbLf & "HomeAppBarButton" & vbLf & "reconfigure" & vbLf, SiteProxy)(0))
    End Sub

    <Fact>
    Public Sub BackAndForwardMoveThroughHistoryOnly()
        Assert.Equal(Setup & Home & Setup & Home, Run("back" & vbLf & "forward" & vbLf & "home" & vbLf & "back" & vbLf & "forward" & vbLf, SiteProxy)(0))
    End Sub

    <Fact>
    Public Sub BackKeyGoesBackThenLeavesTheApp()
        ' The second backkey finds no history and ends the app, so the final home line is never
        ' read.
        Assert.Equal(Setup & Home & Setup, Run("home" & vbLf & "backkey" & vbLf & "backkey" & vbLf & "home" & vbLf, SiteProxy)(0))
    End Sub

    <Fact>
    Public Sub SysinfoShowsTheScreenSize()
        Assert.Equal(Setup & "[Dialog] Width: 480" & vbLf & "Height: 800" & vbLf, Run("sysinfo" & vbLf, SiteProxy)(0))
    End Sub
End Class
