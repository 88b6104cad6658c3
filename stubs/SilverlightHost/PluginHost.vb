' Stand-in for the Silverlight browser plug-in itself: creates the application, raises Startup, shows
' RootVisual, then hands a person's input (one command a line, from standard input) to the page's
' elements and prints what the page shows. Commands, where NAME is an element's x:Name or the text it
' shows, and PANEL/NAME picks the element inside one panel:
'   rightclick X Y | click NAME | type NAME TEXT | select NAME INDEX | wheel DELTA | scroll DETAIL
'   enter NAME | leave NAME | drag NAME DX DY | wait (until the page changes, as after a network call)
'   show
' wheel is the mousewheel event with wheelDelta (120 a notch up), scroll Firefox's DOMMouseScroll with
' detail (3 a notch down); both go to the document, then bubble up to the window.
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Browser
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class PluginHost
    Public ReadOnly App As Application
    ' Completions of the client's network calls, delivered between a person's inputs.
    Friend Shared ReadOnly Arrived As New Concurrent.ConcurrentQueue(Of Action)

    Public Shared Sub Main(args As String())
        Dim host As New PluginHost(If(args.Length > 0, args(0), "SilverlightApplication10.App, SilverlightApplication10"))
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Try
                host.Send(line)
            Catch ex As ArgumentException
                Console.WriteLine(ex.Message)
            End Try
            line = Console.ReadLine()
        Loop
        host.Send("show")
        host.Deliver(Sub() host.App.OnExit())
    End Sub

    Public Sub New(entryPoint As String)
        HtmlPage.Document = New HtmlDocument()
        HtmlPage.Window = New HtmlWindow()
        SynchronizationContext.SetSynchronizationContext(New DispatcherSynchronizationContext())
        App = Activator.CreateInstance(Type.GetType(entryPoint, True))
        Deliver(Sub() App.OnStartup())
        Deliver(Sub() DirectCast(App.RootVisual, FrameworkElement).RaiseLoaded())
    End Sub

    Public Sub Send(line As String)
        Dim w = line.Split(" "c)
        ' wait delivers them itself, after noting what the page shows.
        If w(0) <> "wait" Then DeliverArrived()
        Select Case w(0)
            Case "rightclick"
                Dim e As New HtmlEventArgs With {.OffsetX = w(1), .OffsetY = w(2)}
                Deliver(Sub() HtmlPage.Document.Raise("oncontextmenu", e))
                If e.DefaultPrevented Then Console.WriteLine("(browser menu suppressed)")
            Case "click"
                Dim target = Find(w(1))
                If TypeOf target Is Button Then
                    Deliver(Sub() DirectCast(target, Button).RaiseClick())
                Else
                    Mouse(target, "down", 0, 0)
                    Mouse(target, "up", 0, 0)
                End If
            Case "type"
                Find(w(1)).Text = String.Join(" ", w.Skip(2))
            Case "select"
                Dim target = Find(w(1))
                Deliver(Sub() target.SelectedIndex = CInt(w(2)))
            Case "wheel", "scroll"
                Dim e As New HtmlEventArgs()
                e.EventObject.Properties(If(w(0) = "wheel", "wheelDelta", "detail")) = CInt(w(1))
                Dim name = If(w(0) = "wheel", "onmousewheel", "DOMMouseScroll")
                Deliver(Sub() HtmlPage.Document.Raise(name, e))
                If Not e.PropagationStopped Then Deliver(Sub() HtmlPage.Window.Raise(name, e))
            Case "enter", "leave"
                Mouse(Find(w(1)), w(0), 0, 0)
            Case "drag"
                Dim target = Find(w(1))
                Mouse(target, "down", 100, 100)
                Mouse(target, "move", 100 + CDbl(w(2)), 100 + CDbl(w(3)))
                Mouse(target, "up", 100 + CDbl(w(2)), 100 + CDbl(w(3)))
            Case "wait"
                Dim before = Show(), limit = DateTime.Now.AddSeconds(60)
                Do While Show() = before AndAlso DateTime.Now < limit
                    Thread.Sleep(50)
                    DeliverArrived()
                Loop
            Case "show"
                Console.Write(Show())
            Case Else
                Console.WriteLine("unknown command: " & line)
        End Select
    End Sub

    Private Sub Mouse(target As UIElement, kind As String, x As Double, y As Double)
        Deliver(Sub() target.RaiseMouse(kind, New MouseButtonEventArgs With {.Position = New Point(x, y)}))
    End Sub

    ' Runs one piece of input, then what the dispatcher queued; an exception goes to UnhandledException.
    Private Sub Deliver(action As Action)
        Try
            action()
        Catch ex As Exception
            If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
            Dim e As New ApplicationUnhandledExceptionEventArgs(ex, False)
            App.OnUnhandledException(e)
            If Not e.Handled Then Console.WriteLine("unhandled: " & ex.Message)
        End Try
        Pump()
    End Sub

    Private Sub Pump()
        Dim queued As Action = Nothing
        Do While Deployment.Current.Dispatcher.Queue.TryDequeue(queued)
            Deliver(queued)
        Loop
    End Sub

    Private Sub DeliverArrived()
        Dim completion As Action = Nothing
        Do While Arrived.TryDequeue(completion)
            Deliver(completion)
        Loop
        Pump()
    End Sub

    ' What a person can reach: shown elements, matched by name or by the text they show.
    Public Function Find(path As String) As Object
        Dim scope As DependencyObject = App.RootVisual
        For Each key In path.Split("/"c)
            scope = Shown(scope, 0).Select(Function(s) s.Element).FirstOrDefault(Function(o) o.Name = key OrElse Label(o) = key)
            If scope Is Nothing Then Throw New ArgumentException("nothing shown is named " & path)
        Next
        Return scope
    End Function

    Private Iterator Function Shown(o As DependencyObject, depth As Integer) As IEnumerable(Of (Element As DependencyObject, Depth As Integer))
        Dim element = TryCast(o, UIElement)
        If element Is Nothing OrElse element.Visibility = Visibility.Collapsed OrElse (TypeOf o Is Popup AndAlso Not DirectCast(o, Popup).IsOpen) Then Return
        Yield (o, depth)
        For Each kid In o.Kids()
            For Each s In Shown(kid, depth + 1)
                Yield s
            Next
        Next
    End Function

    Private Function Label(o As Object) As String
        If TypeOf o Is TextBlock OrElse TypeOf o Is TextBox Then Return o.Text
        If TypeOf o Is Button Then Return o.Content?.ToString()
        Return Nothing
    End Function

    ' One line for each shown element, indented by its depth in the tree.
    Public Function Show() As String
        Dim text As New Text.StringBuilder()
        For Each s In Shown(App.RootVisual, 0)
            Dim o As FrameworkElement = s.Element
            Dim line = Space(2 * s.Depth) & o.GetType().Name & " " & o.Name
            If o.Margin.Left <> 0 OrElse o.Margin.Top <> 0 Then line &= " margin=" & o.Margin.ToString()
            If TypeOf o Is UserControl Then line &= " opacity=" & o.Opacity
            If Label(o) IsNot Nothing Then line &= " """ & Label(o) & """"
            If TypeOf o Is ListBox Then
                Dim list As ListBox = o
                Dim items = list.Items.Select(Function(i) If(list.DisplayMemberPath Is Nothing, i, CallByName(i, list.DisplayMemberPath, CallType.Get)))
                line &= " items=[" & String.Join(", ", items) & "] selected=" & list.SelectedIndex
            End If
            Dim image = TryCast(o, Image)
            If image?.Source IsNot Nothing Then line &= " source=" & CType(image.Source, BitmapImage).Bytes.Length & " bytes"
            text.AppendLine(line)
        Next
        Return text.ToString()
    End Function
End Class

' Brings completions of the client's network calls (WebClient) back to the page's thread, as the plug-in does.
Friend Class DispatcherSynchronizationContext
    Inherits SynchronizationContext
    Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        PluginHost.Arrived.Enqueue(Sub() d(state))
    End Sub
End Class
