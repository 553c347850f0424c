Partial Class App
    Public Shared Sub Main()
        Windows.UI.Xaml.Application.Start(Function(p) New App())
    End Sub
End Class
