' Hosts the main page, which opens ULControl panels in popups, animates them with the page's
' storyboard and shows its own context menu in place of the browser's. The constructor hooks
' browser DOM events through HtmlPage.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Browser
Imports System.Windows.Media.Animation


Partial Public Class Page
    Inherits UserControl
    Dim ds As New DoubleAnimation
    Dim popup_t1 As New Primitives.Popup
    Dim popup_t2 As New Primitives.Popup
    ''' <summary>
    ''' The bb handler reuses this single panel and popup_t1 on every click. inflag records whether
    ''' popup_t1 has already joined LayoutRoot.
    ''' </summary>
    Dim ulcontrol_t As New ULControl
    Dim popupmenu_flag As Integer = 0
    Dim inflag As Integer = 0

    Public Sub New()
        InitializeComponent()

        HtmlPage.Document.AttachEvent("oncontextmenu", AddressOf OnContextMenu)

        HtmlPage.Window.AttachEvent("DOMMouseScroll", AddressOf OnMouseWheel)

        HtmlPage.Window.AttachEvent("onmousewheel", AddressOf OnMouseWheel)

        HtmlPage.Document.AttachEvent("onmousewheel", AddressOf OnMouseWheel)

    End Sub

    Private Sub ButtonInsert(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ulcontrol1.Visibility = Windows.Visibility.Visible
        popup1.IsOpen = True
        myStoryboard.Stop()
        myStoryboard.SetValue(Media.Animation.Storyboard.TargetNameProperty, ulcontrol1.Name)
        myStoryboard.Begin()
    End Sub


    Private Sub OnContextMenu(ByVal sender As Object, ByVal e As HtmlEventArgs)

        e.PreventDefault()

        ' PreventDefault suppresses the browser's own menu. Popup2 is then placed just up and left
        ' of the pointer, so a right-click at offset (200, 120) gives a margin of (195, 115).
        popup2.Margin = New Thickness(e.OffsetX - 5, e.OffsetY - 5, 0, 0)
        mcontrol1.Visibility = Windows.Visibility.Visible
        popup2.IsOpen = True
        popupmenu_flag = 1

    End Sub

    Private Sub OnMouseWheel(ByVal sender As Object, ByVal args As HtmlEventArgs)


    End Sub

    Private Sub bb_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles bb.Click
        ' Adds the reused popup only on the first click, since an element already in LayoutRoot
        ' cannot be added again.
        If (inflag = 0) Then
            LayoutRoot.Children.Add(popup_t1)
            inflag = 1
        End If
        popup_t1.Margin = New Thickness(60, 60, 20, 20)
        popup_t1.Child = ulcontrol_t

        ulcontrol_t.Visibility = Windows.Visibility.Visible
        popup_t1.IsOpen = True
        myStoryboard.Stop()

        ' Targets the storyboard by the name that Page_Loaded assigns to the reused panel.
        myStoryboard.SetValue(Media.Animation.Storyboard.TargetNameProperty, ulcontrol_t.Name)

        myStoryboard.Begin()

    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Names the reused panel so bb_Click can point the storyboard at it by name.
        ulcontrol_t.Name = "ulcontrol_t"

    End Sub

End Class
