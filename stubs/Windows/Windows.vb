' A plain console stand-in of the phone's Windows Runtime, with only the members that drarotix calls.
' The console is the screen: each line read clicks an app bar button by its Label or x:Name;
' "backkey" presses the hardware back key, "launch" launches again; the end of input ends.
Namespace Windows.ApplicationModel.Activation
    Public Class LaunchActivatedEventArgs
        Public Arguments As String
    End Class
End Namespace

Namespace Windows.Globalization
    Public Class ApplicationLanguages
        ''' <summary>
        ''' Holds only the current UI culture's name in this stub, whereas the real list comes from
        ''' the user's ranked language preferences and the app's manifest.
        ''' </summary>
        Public Shared ReadOnly Languages As String() = {CultureInfo.CurrentUICulture.Name}
    End Class
End Namespace

Namespace Windows.Web
    ''' <summary>An HTTP error is carried as its status code.</summary>
    Public Enum WebErrorStatus
        CannotConnect = 1
        HostNameNotResolved = 2
    End Enum
End Namespace

Namespace Windows.Phone.UI.Input
    Public Class HardwareButtons
        Public Shared Event BackPressed(sender As Object, e As BackPressedEventArgs)

        Friend Shared Function Press() As Boolean
            Dim e As New BackPressedEventArgs
            RaiseEvent BackPressed(Nothing, e)
            Return e.Handled
        End Function
    End Class

    Public Class BackPressedEventArgs
        Public Handled As Boolean
    End Class
End Namespace

Namespace Windows.UI.Popups
    Public Class MessageDialog
        Private ReadOnly content As String

        Public Sub New(content As String)
            Me.content = content
        End Sub

        ''' <summary>
        ''' Completes at once after printing, whereas the real ShowAsync returns an operation that
        ''' finishes only when the user dismisses the dialog.
        ''' </summary>
        Public Function ShowAsync() As Task
            Console.WriteLine("[Dialog] " & content)
            Return Task.CompletedTask
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml
    Public Class RoutedEventArgs
    End Class

    Public Class DebugSettings
        ''' <summary>
        ''' Setting this has no effect in this stub, whereas the real setting overlays frame-rate
        ''' counters on the app.
        ''' </summary>
        Public EnableFrameRateCounter As Boolean
    End Class

    Public Class Window
        Public Shared Current As Window
        Public Content As Object
        ''' <summary>The next load of each WebView, run after the handler or command that asked for it.</summary>
        Friend ReadOnly Loads As New Dictionary(Of Object, Action)

        ''' <summary>
        ''' Does nothing here, whereas the real Activate brings the window to the foreground and
        ''' dismisses the splash screen.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Class Application
        Public DebugSettings As New DebugSettings

        Protected Friend Overridable Sub OnLaunched(e As ApplicationModel.Activation.LaunchActivatedEventArgs)
        End Sub

        Public Shared Sub Start(callback As Func(Of Object, Application))
            Trace.Listeners.Add(New ConsoleTraceListener(True))
            Window.Current = New Window
            ' The callback gets Nothing here, where the real Start passes it an
            ' ApplicationInitializationCallbackParams object.
            Dim app = callback(Nothing)
            Dim line = "launch"
            Do
                If line = "launch" Then
                    app.OnLaunched(New ApplicationModel.Activation.LaunchActivatedEventArgs With {.Arguments = Command()})
                ElseIf line = "backkey" Then
                    If Not Phone.UI.Input.HardwareButtons.Press() Then Return
                Else
                    Dim button = CType(Window.Current.Content, Controls.Frame).Content.Elements.OfType(Of Controls.AppBarButton).FirstOrDefault(Function(b) b.Label = line OrElse b.Name = line)
                    If button Is Nothing Then Console.WriteLine("no button " & line) Else button.Press()
                End If
                Dim loads = Window.Current.Loads
                Do While loads.Count > 0
                    Dim load = loads.First()
                    loads.Remove(load.Key)
                    load.Value.Invoke()
                Loop
                line = Console.ReadLine()
            Loop Until line Is Nothing
        End Sub

        ''' <summary>Creates the markup's elements that have a type here, with their fields, events and x:Name.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            For Each x In XDocument.Load(IO.Path.Combine(AppContext.BaseDirectory, resourceLocator.AbsolutePath.TrimStart("/"c))).Root.Descendants()
                Dim t = GetType(Application).Assembly.GetType("Windows.UI.Xaml.Controls." & x.Name.LocalName)
                If t Is Nothing Then Continue For
                Dim element = Activator.CreateInstance(t)
                CType(component, Controls.Page).Elements.Add(element)
                For Each a In x.Attributes()
                    Dim name = a.Name.LocalName, ev = t.GetEvent(name)
                    ev?.AddEventHandler(element, [Delegate].CreateDelegate(ev.EventHandlerType, component, a.Value))
                    t.GetField(name)?.SetValue(element, a.Value)
                    If name = "Name" Then component.GetType().GetField(a.Value, BindingFlags.Instance Or BindingFlags.NonPublic)?.SetValue(component, element)
                Next
            Next
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    Public Enum NavigationCacheMode
        Disabled
    End Enum

    Public Class NavigationEventArgs
    End Class

    Public Class NavigationFailedEventArgs
        Public SourcePageType As Type
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls
    Public Class Page
        Public NavigationCacheMode As Navigation.NavigationCacheMode
        ''' <summary>
        ''' These are fixed, writable sizes here, whereas in the real Page they are read-only and
        ''' come from layout.
        ''' </summary>
        Public ActualWidth As Double = 480, ActualHeight As Double = 800
        Friend ReadOnly Elements As New List(Of Object)

        Protected Friend Overridable Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        End Sub

        Protected Friend Overridable Sub OnNavigatedFrom(e As Navigation.NavigationEventArgs)
        End Sub
    End Class

    Public Class Frame
        Public Language As String
        Public Content As Page
        Public Event NavigationFailed(sender As Object, e As Navigation.NavigationFailedEventArgs)

        Public Function Navigate(sourcePageType As Type, parameter As Object) As Boolean
            Dim page As Page
            Try
                page = Activator.CreateInstance(sourcePageType)
            Catch
                RaiseEvent NavigationFailed(Me, New Navigation.NavigationFailedEventArgs With {.SourcePageType = sourcePageType})
                Return False
            End Try
            Content?.OnNavigatedFrom(New Navigation.NavigationEventArgs)
            Content = page
            page.OnNavigatedTo(New Navigation.NavigationEventArgs)
            Return True
        End Function
    End Class

    Public Class AppBarButton
        Public Label As String, Name As String
        Public Event Click(sender As Object, e As RoutedEventArgs)

        Friend Sub Press()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class WebViewNavigationCompletedEventArgs
        Public Uri As Uri, IsSuccess As Boolean, WebErrorStatus As Web.WebErrorStatus
    End Class

    ''' <summary>Loads pages for real; http_proxy points it at a site on this machine.</summary>
    Public Class WebView
        Private Shared ReadOnly Http As New HttpClient
        Private ReadOnly back As New Stack(Of Uri), forward As New Stack(Of Uri)
        Private source As Uri
        Public Event NavigationCompleted(sender As Object, e As WebViewNavigationCompletedEventArgs)

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return back.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanGoForward As Boolean
            Get
                Return forward.Count > 0
            End Get
        End Property

        Public Sub Navigate(uri As Uri)
            If source IsNot Nothing Then back.Push(source)
            forward.Clear()
            Show(uri)
        End Sub

        Public Sub GoBack()
            forward.Push(source)
            Show(back.Pop())
        End Sub

        Public Sub GoForward()
            back.Push(source)
            Show(forward.Pop())
        End Sub

        Public Sub NavigateToString(text As String)
            Window.Current.Loads(Me) = Sub()
                                           Console.WriteLine("[WebView] " & text)
                                           RaiseEvent NavigationCompleted(Me, New WebViewNavigationCompletedEventArgs With {.IsSuccess = True})
                                       End Sub
        End Sub

        Private Sub Show(uri As Uri)
            source = uri
            Window.Current.Loads(Me) = Sub()
                                           Dim e As New WebViewNavigationCompletedEventArgs With {.Uri = uri}
                                           Try
                                               Dim response = Http.GetAsync(uri).GetAwaiter().GetResult()
                                               e.IsSuccess = response.IsSuccessStatusCode
                                               e.WebErrorStatus = response.StatusCode
                                           Catch ex As HttpRequestException
                                               e.WebErrorStatus = If(ex.HttpRequestError = HttpRequestError.NameResolutionError, Web.WebErrorStatus.HostNameNotResolved, Web.WebErrorStatus.CannotConnect)
                                           End Try
                                           Console.WriteLine(If(e.IsSuccess, "[WebView] shows ", "[WebView] cannot show ") & uri.ToString())
                                           RaiseEvent NavigationCompleted(Me, e)
                                       End Sub
        End Sub
    End Class
End Namespace
