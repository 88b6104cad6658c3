' Opens a new ULControl inside a Popup on an enclosing Grid when a menu item is chosen, then plays
' that grid's storyboard on the new panel. Both click handlers follow the same path. They walk six
' parent levels up from the clicked element to reach the Grid. They give the panel a random name
' so the storyboard can target it by name. Then they hide this menu. Moving the pointer off the
' menu's stack panel also hides it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MControl

    Private flag As Integer = 0

    ''' <summary>
    ''' Runs the same steps as textblock_insert_MouseLeftButtonDown, except that here the popup is
    ''' offset 50 pixels right and down from the grid's corner.
    ''' </summary>
    Private Sub closepopup(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim parent_grid As Grid
        ' The sender must sit exactly six levels below a Grid. A shorter chain, a
        ' non-FrameworkElement ancestor or a non-Grid sixth ancestor makes a cast fail or a Parent
        ' come back as Nothing, and an exception follows.
        Dim control_parent As FrameworkElement = DirectCast(sender, FrameworkElement)
        Dim the_parent1 As FrameworkElement = DirectCast(control_parent.Parent, FrameworkElement)
        Dim the_parent2 As FrameworkElement = DirectCast(the_parent1.Parent, FrameworkElement)
        Dim the_parent3 As FrameworkElement = DirectCast(the_parent2.Parent, FrameworkElement)
        Dim the_parent4 As FrameworkElement = DirectCast(the_parent3.Parent, FrameworkElement)
        Dim the_parent5 As FrameworkElement = DirectCast(the_parent4.Parent, FrameworkElement)
        Dim the_parent6 As FrameworkElement = DirectCast(the_parent5.Parent, FrameworkElement)
        parent_grid = DirectCast(the_parent6, Grid)

        Dim panelPopup As New Primitives.Popup
        Dim panel As New ULControl()

        ' Builds a six-letter panel name, drawing each character from the 52 letters. For example,
        ' draws of 0, 26 and 51 give "a", "A" and "Z".
        Dim alphabets As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim ra As Random = New Random()
        Dim panelName As String = ""
        For index As Integer = 1 To 6
            panelName &= alphabets.Substring(ra.Next(alphabets.Length), 1)
        Next

        panel.Name = panelName

        panelPopup.Margin = New Thickness(50, 50, 0, 0)

        parent_grid.Children.Add(panelPopup)

        panelPopup.Child = panel

        panelPopup.Visibility = Windows.Visibility.Visible
        panelPopup.IsOpen = True

        ' Hides the menu itself so only the newly opened panel stays in view.
        Me.Visibility = Windows.Visibility.Collapsed

        ' Looks the storyboard up by name through the grid, so "myStoryboard" must be findable
        ' from there; otherwise the cast yields Nothing and the next call fails.
        Dim myStoryboard As Media.Animation.Storyboard = DirectCast(parent_grid.FindName("myStoryboard"), Media.Animation.Storyboard)
        ' Stops any run on an earlier panel before pointing the storyboard at this panel's name
        ' and playing it from the start.
        myStoryboard.Stop()
        myStoryboard.SetValue(Media.Animation.Storyboard.TargetNameProperty, panel.Name)
        myStoryboard.Begin()

    End Sub

    ''' <summary>
    ''' Handles a click on the insert text block the same way as closepopup, but with no margin, so
    ''' the popup sits at the grid's top-left corner.
    ''' </summary>
    Private Sub textblock_insert_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles textblock_insert.MouseLeftButtonDown

        Dim parent_grid As Grid
        Dim control_parent As FrameworkElement = DirectCast(sender, FrameworkElement)
        Dim the_parent1 As FrameworkElement = DirectCast(control_parent.Parent, FrameworkElement)
        Dim the_parent2 As FrameworkElement = DirectCast(the_parent1.Parent, FrameworkElement)
        Dim the_parent3 As FrameworkElement = DirectCast(the_parent2.Parent, FrameworkElement)
        Dim the_parent4 As FrameworkElement = DirectCast(the_parent3.Parent, FrameworkElement)
        Dim the_parent5 As FrameworkElement = DirectCast(the_parent4.Parent, FrameworkElement)
        Dim the_parent6 As FrameworkElement = DirectCast(the_parent5.Parent, FrameworkElement)
        parent_grid = DirectCast(the_parent6, Grid)

        Dim panelPopup As New Primitives.Popup
        Dim panel As New ULControl()

        Dim alphabets As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim ra As Random = New Random()
        Dim panelName As String = ""
        For index As Integer = 1 To 6
            panelName &= alphabets.Substring(ra.Next(alphabets.Length), 1)
        Next

        panel.Name = panelName

        parent_grid.Children.Add(panelPopup)

        panelPopup.Child = panel

        panelPopup.Visibility = Windows.Visibility.Visible
        panelPopup.IsOpen = True

        Me.Visibility = Windows.Visibility.Collapsed

        Dim myStoryboard As Media.Animation.Storyboard = DirectCast(parent_grid.FindName("myStoryboard"), Media.Animation.Storyboard)
        myStoryboard.Stop()
        myStoryboard.SetValue(Media.Animation.Storyboard.TargetNameProperty, panel.Name)
        myStoryboard.Begin()

    End Sub

    ''' <summary>
    ''' Moving the pointer off the menu hides it without opening any panel.
    ''' </summary>
    Private Sub stackpanel_uc_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles stackpanel_uc.MouseLeave
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
