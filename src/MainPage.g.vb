Partial Class MainPage
    Friend WebViewControl As Windows.UI.Xaml.Controls.WebView

    Private Sub InitializeComponent()
        Windows.UI.Xaml.Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
    End Sub
End Class
