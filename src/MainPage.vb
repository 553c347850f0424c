' Shows a plain message dialog for the page without waiting for it to close.
Imports Windows.UI.Popups
Partial Public NotInheritable Class MainPage

    Public Async Sub MsgBoxAsync(ByVal text As String)
        Dim msg = New MessageDialog(text)
        Await msg.ShowAsync()
    End Sub

End Class
