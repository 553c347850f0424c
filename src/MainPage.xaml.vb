' Hosts a single web view that goes to a setup page the first time this page instance is shown and
' to the home address on later visits. App bar buttons and the phone's hardware back key move
' through the web view's history. Browser_NavigationCompleted counts consecutive failed loads in
' connectAttempt and reloads the setup page until the third failure in a row. The back key handler
' is added in OnNavigatedTo and removed in OnNavigatedFrom, so the two must stay paired.
Imports Windows.UI.Popups
Imports Windows.UI.Xaml.Navigation
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Input
Imports Windows.Phone.UI.Input
Imports Windows.Web
Public NotInheritable Class MainPage
    Inherits Page
    ''' <summary>
    ''' Becomes true on the first OnNavigatedTo, so later visits to this same instance load the home
    ''' address instead of the setup page.
    ''' </summary>
    Private hasSetup As Boolean = false
    ''' <summary>
    ''' Counts consecutive failed loads. Any successful load sets it back to zero.
    ''' </summary>
    Private connectAttempt As Integer = 0
    Private Shared ReadOnly HomeUri As New Uri("http://www.videohost.example/svideo", UriKind.Absolute)
    Public Sub New()
        Me.InitializeComponent()
        ' With caching disabled, each navigation to this page can build a new instance, which
        ' starts again with hasSetup false and connectAttempt zero.
        Me.NavigationCacheMode = Windows.UI.Xaml.Navigation.NavigationCacheMode.Disabled
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As Windows.UI.Xaml.Navigation.NavigationEventArgs)
        Debug.WriteLine("Loading...")
        If hasSetup Then
            Debug.WriteLine("Setup already complete.")
            WebViewControl.Navigate(HomeUri)
        Else
            Debug.WriteLine("Auto setup not complete, redirect.")
            ' The flag is set before the load finishes, so a failed setup load is retried by the
            ' completion handler, not by the next visit.
            hasSetup = true
            Dim AutoSetupUri As New Uri("http://www.videohost.example/svideo/autosetup-lumia.php")
            WebViewControl.Navigate(AutoSetupUri)
        End If
        ' This shared hardware event keeps the handler until OnNavigatedFrom removes it. Without
        ' that removal, each visit would add another handler.
        AddHandler HardwareButtons.BackPressed, AddressOf MainPage_BackPressed
    End Sub
    Protected Overrides Sub OnNavigatedFrom(ByVal e As Windows.UI.Xaml.Navigation.NavigationEventArgs)
        RemoveHandler HardwareButtons.BackPressed, AddressOf MainPage_BackPressed
    End Sub
    Private Sub MainPage_BackPressed(sender As Object, e As BackPressedEventArgs)
        ' The back press is consumed only when the web view has history. Otherwise Handled stays
        ' false and the system's default back behaviour runs.
        If (WebViewControl.CanGoBack) Then
            WebViewControl.GoBack()
            e.Handled = True
        End If
    End Sub
    Private Sub Browser_NavigationCompleted(sender As Object, e As WebViewNavigationCompletedEventArgs)
        'Whilst it should ideally NEVER fail, if it does, it will be great to get it back up and running ASAP.
        If (e.IsSuccess = false) Then
            WebViewControl.NavigateToString("<p>videohost.example memester: Recovery Mode. Please wait...</p>")
            Debug.WriteLine("[ERROR] Web Error: " + e.WebErrorStatus.ToString() + System.Environment.NewLine + "Whilst loading: " + e.Uri.ToString())
            Debug.WriteLine("[RESCUE] Determining current connection attempts")
            ' Example: the first and second consecutive failures give 1 and 2 and reload the setup
            ' page. The third gives exactly 3 and stops retrying.
            connectAttempt += 1
            Debug.WriteLine("[RESCUE] Failures so far: " & connectAttempt)
            If (connectAttempt = 3) Then
                Debug.WriteLine("[RESCUE] 3 Failures so far, no more CPR for this run. ")
                ' Only a connection failure on that third attempt shows a dialog. Other statuses
                ' end with debug output alone.
                If (e.WebErrorStatus = WebErrorStatus.CannotConnect) then
                    Debug.WriteLine("[RESCUE] The failure was caused by CannotConnect. Could be a network or internet issue. Not trying again/")
                    MsgBoxAsync("Error occurred whilst trying to load the page after 3 attempts. Try pushing the Home button.")
                Else
                    Debug.WriteLine("[RESCUE] Wasn't a connection failure :que: but 3 attempts failed. I give up.")
                End If
            Else
                Debug.WriteLine("[RESCUE] Attempting revival now. Standby for explosions and shit")
                Dim AutoSetupUri As New Uri("http://www.videohost.example/svideo/autosetup-lumia.php")
                WebViewControl.Navigate(AutoSetupUri)
            End If
        Else
            ' Resetting here means the limit of three applies only to failures in a row.
            connectAttempt = 0
        End If
    End Sub
    Private Sub ForwardAppBarButton_Click(sender As Object, e As RoutedEventArgs)
        If (WebViewControl.CanGoForward) Then
            WebViewControl.GoForward()
        End If
    End Sub

    Private Sub HomeAppBarButton_Click(sender As Object, e As RoutedEventArgs)
        WebViewControl.Navigate(HomeUri)
    End Sub

    Private Sub BackAppBarButton_Click(sender As Object, e As RoutedEventArgs)
        If (WebViewControl.CanGoBack) Then
            WebViewControl.GoBack()
        End If
    End Sub

    Private Sub Home2AppBarButton_Click(sender As Object, e As RoutedEventArgs)
        ' Does the same as HomeAppBarButton_Click.
        WebViewControl.Navigate(HomeUri)
    End Sub

    Private Sub sysinfoButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Reports the page's current rendered size.
            MsgBoxAsync("Width: " + Me.ActualWidth.ToString + System.Environment.NewLine + "Height: " + Me.ActualHeight.ToString)
        Catch ex As Exception
            MsgBoxAsync(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the setup page on request. It does not change hasSetup or connectAttempt.
    ''' </summary>
    Private Sub ReconfigButton_Click(sender As Object, e As RoutedEventArgs)
        Debug.WriteLine("[Reconfigure] A reconfigure has been requested. Possible page failure?")
        Debug.WriteLine("[Reconfigure] NotingThisDown.gif")
        Dim AutoSetupUri As New Uri("http://www.videohost.example/svideo/autosetup-lumia.php")
        WebViewControl.Navigate(AutoSetupUri)
    End Sub
End Class
