' Stand-in for the Silverlight browser plug-in's runtime: only the types and members that
' SilverlightApplication10 and its XAML use. Properties hold their values and events are raised
' by the host (PluginHost); nothing is drawn.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.IO

Namespace System.Windows
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double
        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Overrides Function ToString() As String
            Return String.Join(",", Left, Top, Right, Bottom)
        End Function
    End Structure

    Public Structure Point
        Public X, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    Public NotInheritable Class DependencyProperty
        Friend ReadOnly DefaultValue As Object
        Friend Sub New(defaultValue As Object)
            Me.DefaultValue = defaultValue
        End Sub
    End Class

    Public Class DependencyObject
        Private ReadOnly values As New Dictionary(Of DependencyProperty, Object)
        Private ReadOnly owner As Global.System.Threading.Thread = Global.System.Threading.Thread.CurrentThread
        Public Property Name As String
        Public Property Parent As DependencyObject

        Public Function GetValue(dp As DependencyProperty) As Object
            Dim value As Object = Nothing
            Return If(values.TryGetValue(dp, value), value, dp.DefaultValue)
        End Function

        Public Sub SetValue(dp As DependencyProperty, value As Object)
            values(dp) = value
        End Sub

        ' As in the plug-in, an element may only be changed on the thread that made it (the page's).
        Friend Sub VerifyAccess()
            If Global.System.Threading.Thread.CurrentThread IsNot owner Then Throw New UnauthorizedAccessException("Invalid cross-thread access.")
        End Sub

        ' The objects below this one in the tree: panel children, content, popup child, resources.
        Friend Overridable Function Kids() As IEnumerable(Of DependencyObject)
            Return {}
        End Function

        ' A XAML name is looked up in the namescope of the UserControl (or tree root) holding this object.
        Friend Function FindInScope(key As String) As Object
            Dim scope As DependencyObject = Me
            Do While scope.Parent IsNot Nothing AndAlso Not TypeOf scope Is Controls.UserControl
                scope = scope.Parent
            Loop
            Return Search(scope, key, True)
        End Function

        Private Shared Function Search(o As DependencyObject, key As String, isScope As Boolean) As Object
            If o Is Nothing Then Return Nothing
            If o.Name = key Then Return o
            If Not isScope AndAlso TypeOf o Is Controls.UserControl Then Return Nothing
            Return o.Kids().Select(Function(k) Search(k, key, False)).FirstOrDefault(Function(found) found IsNot Nothing)
        End Function
    End Class

    Public Class DependencyObjectCollection(Of T As DependencyObject)
        Inherits Collection(Of T)
        Private ReadOnly owner As DependencyObject
        Friend Sub New(owner As DependencyObject)
            Me.owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            ' Sets the new parent without any check; in Silverlight, adding an element that
            ' already has a parent throws InvalidOperationException.
            item.Parent = owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Class UIElement
        Inherits DependencyObject
        Public Property Visibility As Visibility
        Public Property Opacity As Double = 1
        Public Event MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event MouseMove(sender As Object, e As Input.MouseEventArgs)
        Public Event MouseEnter(sender As Object, e As Input.MouseEventArgs)
        Public Event MouseLeave(sender As Object, e As Input.MouseEventArgs)

        Public Function CaptureMouse() As Boolean
            ' Always reports success; in Silverlight, CaptureMouse returns False when the capture
            ' can't be taken, such as when the left button isn't pressed.
            Return True
        End Function

        Public Sub ReleaseMouseCapture()
        End Sub

        ''' <summary>
        ''' Each event reaches only this element's own handlers; in Silverlight,
        ''' MouseLeftButtonDown, MouseLeftButtonUp and MouseMove also bubble up to the element's
        ''' parents.
        ''' </summary>
        Friend Sub RaiseMouse(kind As String, e As Input.MouseButtonEventArgs)
            Select Case kind
                Case "down" : RaiseEvent MouseLeftButtonDown(Me, e)
                Case "up" : RaiseEvent MouseLeftButtonUp(Me, e)
                Case "move" : RaiseEvent MouseMove(Me, e)
                Case "enter" : RaiseEvent MouseEnter(Me, e)
                Case "leave" : RaiseEvent MouseLeave(Me, e)
            End Select
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Public Shared ReadOnly MarginProperty As New DependencyProperty(New Thickness())
        Private ReadOnly bound As New List(Of String)
        Private _dataContext As Object
        Public ReadOnly Property Resources As New DependencyObjectCollection(Of DependencyObject)(Me)
        Public Event Loaded(sender As Object, e As RoutedEventArgs)

        Public Property Margin As Thickness
            Get
                Return GetValue(MarginProperty)
            End Get
            Set(value As Thickness)
                SetValue(MarginProperty, value)
            End Set
        End Property

        ' Properties bound with {Binding} take the DataContext whenever it changes.
        Public Property DataContext As Object
            Get
                Return _dataContext
            End Get
            Set(value As Object)
                ' Only this element's bound properties get the value; in Silverlight, DataContext
                ' is also inherited by every element below that has no DataContext of its own.
                _dataContext = value
                For Each prop In bound
                    CallByName(Me, prop, CallType.Let, value)
                Next
            End Set
        End Property

        Friend Sub Bind(prop As String)
            bound.Add(prop)
        End Sub

        Public Function FindName(name As String) As Object
            Return FindInScope(name)
        End Function

        Friend Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub

        Friend Overrides Function Kids() As IEnumerable(Of DependencyObject)
            Return Resources
        End Function
    End Class

    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
        Public Sub New(ex As Exception, isTerminating As Boolean)
            ExceptionObject = ex
        End Sub
    End Class

    Public Class Application
        Public Shared Property Current As Application
        Public Property RootVisual As UIElement
        Public ReadOnly Property Resources As New DependencyObjectCollection(Of DependencyObject)(Nothing)
        Public ReadOnly Property Host As New Interop.SilverlightHost()
        Public Event Startup(sender As Object, e As StartupEventArgs)
        Public Event [Exit](sender As Object, e As EventArgs)
        Public Event UnhandledException(sender As Object, e As ApplicationUnhandledExceptionEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        ' Fills component from the XAML resource at "/Assembly;component/File.xaml".
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim parts = resourceLocator.OriginalString.TrimStart("/"c).Split({";component/"}, StringSplitOptions.None)
            Dim assembly = AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = parts(0))
            Using stream = assembly.GetManifestResourceStream(parts(1))
                XamlLoader.Load(component, Xml.Linq.XElement.Load(stream))
            End Using
        End Sub

        Friend Sub OnStartup()
            RaiseEvent Startup(Me, New StartupEventArgs())
        End Sub

        Friend Sub OnExit()
            RaiseEvent Exit(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnUnhandledException(e As ApplicationUnhandledExceptionEventArgs)
            RaiseEvent UnhandledException(Me, e)
        End Sub
    End Class

    Public Class Deployment
        Public Shared ReadOnly Property Current As New Deployment()
        Public ReadOnly Property Dispatcher As New Threading.Dispatcher()
    End Class

    Public NotInheritable Class MessageBox
        Public Shared Sub Show(messageText As String)
            ' Prints and returns at once; the real MessageBox.Show shows a modal box, waits until
            ' it is closed and returns a MessageBoxResult.
            Console.WriteLine("MessageBox: " & messageText)
        End Sub
    End Class
End Namespace

Namespace System.Windows.Threading
    ' Calls queued here run after the current input has been handled (PluginHost.Pump).
    Public Class Dispatcher
        Friend ReadOnly Queue As New Concurrent.ConcurrentQueue(Of Action)
        Public Sub BeginInvoke(d As [Delegate], ParamArray args As Object())
            Queue.Enqueue(Sub() d.DynamicInvoke(args))
        End Sub
        Public Sub BeginInvoke(a As Action)
            Queue.Enqueue(a)
        End Sub
    End Class
End Namespace

Namespace System.Windows.Interop
    Public Class SilverlightHost
        ' The address the package (.xap) was loaded from: the site's ClientBin.
        Public ReadOnly Property Source As New Uri("http://localhost:2386/ClientBin/SilverlightApplication10.xap")
    End Class
End Namespace

Namespace System.Windows.Input
    Public Class MouseEventArgs
        Inherits RoutedEventArgs
        Friend Position As Point
        ''' <summary>
        ''' Returns the host's point whatever relativeTo is; in Silverlight, the point is measured
        ''' from that element, or from the plug-in when it is Nothing.
        ''' </summary>
        Public Function GetPosition(relativeTo As UIElement) As Point
            Return Position
        End Function
    End Class

    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs
    End Class
End Namespace

Namespace System.Windows.Controls
    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New DependencyObjectCollection(Of UIElement)(Me)
        Friend Overrides Function Kids() As IEnumerable(Of DependencyObject)
            Return MyBase.Kids().Concat(Children)
        End Function
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class Canvas
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
    End Class

    Public Class UserControl
        Inherits FrameworkElement
        Private _content As UIElement
        Public Property Content As UIElement
            Get
                Return _content
            End Get
            Set(value As UIElement)
                _content = value
                value.Parent = Me
            End Set
        End Property
        Friend Overrides Function Kids() As IEnumerable(Of DependencyObject)
            Return MyBase.Kids().Concat({Content})
        End Function
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Private _text As String = ""
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                ' Only this setter checks the thread here; in Silverlight, getting or setting any
                ' element's properties from another thread throws UnauthorizedAccessException.
                VerifyAccess()
                _text = value
            End Set
        End Property
    End Class

    Public Class TextBox
        Inherits FrameworkElement
        Public Property Text As String = ""
    End Class

    Public Class Button
        Inherits FrameworkElement
        Public Property Content As Object
        Public Event Click(sender As Object, e As RoutedEventArgs)
        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As Media.ImageSource
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
        Public ReadOnly Property RemovedItems As IList
        Public ReadOnly Property AddedItems As IList
        Public Sub New(removedItems As IList, addedItems As IList)
            Me.RemovedItems = removedItems
            Me.AddedItems = addedItems
        End Sub
    End Class

    Public Class ListBox
        Inherits FrameworkElement
        Private _itemsSource As IEnumerable
        Private _selectedIndex As Integer = -1
        Public Property DisplayMemberPath As String
        Public ReadOnly Property Items As New List(Of Object)
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Public Property ItemsSource As IEnumerable
            Get
                Return _itemsSource
            End Get
            Set(value As IEnumerable)
                SelectedIndex = -1
                _itemsSource = value
                Items.Clear()
                ' Items is a copy taken at this moment, so later changes to the source don't show;
                ' in Silverlight, an ObservableCollection source keeps Items in step.
                If value IsNot Nothing Then Items.AddRange(value.Cast(Of Object)())
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value = _selectedIndex Then Return
                Dim removed = If(_selectedIndex < 0, New List(Of Object)(), New List(Of Object) From {Items(_selectedIndex)})
                Dim added = If(value < 0, New List(Of Object)(), New List(Of Object) From {Items(value)})
                _selectedIndex = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(removed, added))
            End Set
        End Property

        Public Sub ScrollIntoView(item As Object)
        End Sub
    End Class

    ' The person picking files answers on standard input: one line of paths separated by "|";
    ' an empty line cancels.
    Public Class OpenFileDialog
        Public Property Filter As String
        Public Property Multiselect As Boolean
        Public Property Files As IEnumerable(Of FileInfo)

        ''' <summary>
        ''' Reads the choice from standard input at any time; the real dialog may only be shown from
        ''' a handler of user input and throws SecurityException otherwise.
        ''' </summary>
        Public Function ShowDialog() As Boolean?
            Console.WriteLine("OpenFileDialog " & Filter & ": paths separated by |")
            Dim line = Console.ReadLine()
            If String.IsNullOrWhiteSpace(line) Then Return False
            ' Filter is only printed here; it is not used to limit the paths given.
            Files = line.Split("|"c).Take(If(Multiselect, Integer.MaxValue, 1)).Select(Function(p) New FileInfo(p.Trim())).ToList()
            Return True
        End Function
    End Class
End Namespace

Namespace System.Windows.Controls.Primitives
    Public Class Popup
        Inherits FrameworkElement
        Private _child As UIElement
        Public Property IsOpen As Boolean
        Public Property Child As UIElement
            Get
                Return _child
            End Get
            Set(value As UIElement)
                _child = value
                value.Parent = Me
            End Set
        End Property
        Friend Overrides Function Kids() As IEnumerable(Of DependencyObject)
            Return {Child}
        End Function
    End Class
End Namespace

Namespace System.Windows.Media
    Public Enum Stretch
        None
        Fill
        Uniform
        UniformToFill
    End Enum

    Public Class ImageSource
        Inherits DependencyObject
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    ' Like the plug-in, takes JPEG and PNG only (known by their first bytes) and refuses other data.
    Public Class BitmapImage
        Inherits ImageSource
        Friend Bytes As Byte() = {}
        Public Sub SetSource(streamSource As Stream)
            Dim copy As New MemoryStream()
            streamSource.CopyTo(copy)
            Dim data = copy.ToArray()
            If Not (data.Take(3).SequenceEqual(New Byte() {&HFF, &HD8, &HFF}) OrElse data.Take(4).SequenceEqual(New Byte() {&H89, &H50, &H4E, &H47})) Then
                Throw New NotSupportedException("The image is not a JPEG or PNG.")
            End If
            Bytes = data
        End Sub
    End Class
End Namespace

Namespace System.Windows.Media.Animation
    Public Class Timeline
        Inherits DependencyObject
    End Class

    Public Class DoubleAnimation
        Inherits Timeline
        Public Property From As Double?
        Public Property [To] As Double?
        Public Property Duration As TimeSpan
    End Class

    ' Begin puts each animation's end value (To) on the element named by TargetName at once.
    Public Class Storyboard
        Inherits Timeline
        Public Shared ReadOnly TargetNameProperty As New DependencyProperty(Nothing)
        Public Shared ReadOnly TargetPropertyProperty As New DependencyProperty(Nothing)
        Public ReadOnly Property Children As New DependencyObjectCollection(Of Timeline)(Me)

        Public Shared Sub SetTargetProperty(element As Timeline, path As String)
            element.SetValue(TargetPropertyProperty, path)
        End Sub

        Public Sub Begin()
            For Each animation As DoubleAnimation In Children
                Dim target = FindInScope(If(animation.GetValue(TargetNameProperty), GetValue(TargetNameProperty)))
                If target Is Nothing Then Throw New InvalidOperationException("Cannot resolve TargetName " & GetValue(TargetNameProperty))
                CallByName(target, animation.GetValue(TargetPropertyProperty), CallType.Let, animation.To.Value)
            Next
        End Sub

        ''' <summary>
        ''' Leaves the values that Begin set; in Silverlight, stopping a storyboard returns the
        ''' animated properties to the values they had before it began.
        ''' </summary>
        Public Sub [Stop]()
        End Sub

        Friend Overrides Function Kids() As IEnumerable(Of DependencyObject)
            Return Children
        End Function
    End Class
End Namespace

Namespace System.Windows.Browser
    Public Class ScriptObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)
        Public Function GetProperty(name As String) As Object
            Dim value As Object = Nothing
            Properties.TryGetValue(name, value)
            Return value
        End Function
    End Class

    Public Class HtmlEventArgs
        Inherits EventArgs
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
        Public Property EventObject As New ScriptObject()
        Friend DefaultPrevented, PropagationStopped As Boolean
        Public Sub PreventDefault()
            DefaultPrevented = True
        End Sub
        Public Sub StopPropagation()
            PropagationStopped = True
        End Sub
    End Class

    Public Class HtmlObject
        Inherits ScriptObject
        Private ReadOnly handlers As New Dictionary(Of String, EventHandler(Of HtmlEventArgs))
        Public Function AttachEvent(eventName As String, handler As EventHandler(Of HtmlEventArgs)) As Boolean
            Dim present As EventHandler(Of HtmlEventArgs) = Nothing
            handlers.TryGetValue(eventName, present)
            handlers(eventName) = CType([Delegate].Combine(present, handler), EventHandler(Of HtmlEventArgs))
            Return True
        End Function
        Friend Sub Raise(eventName As String, e As HtmlEventArgs)
            If handlers.ContainsKey(eventName) Then handlers(eventName)(Me, e)
        End Sub
    End Class

    Public Class HtmlDocument
        Inherits HtmlObject
    End Class

    ' Eval prints the script, as the browser's console would show it.
    Public Class HtmlWindow
        Inherits HtmlObject
        Public Function Eval(code As String) As Object
            Console.WriteLine("console: " & code)
            Return Nothing
        End Function
    End Class

    Public NotInheritable Class HtmlPage
        Public Shared Property Document As New HtmlDocument()
        Public Shared Property Window As New HtmlWindow()
    End Class
End Namespace
