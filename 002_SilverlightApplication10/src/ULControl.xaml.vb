' A Silverlight panel for picking image files, previewing one, uploading it over HTTP and saving a
' record about it through a data service. Picking in the list sets the shared field fi, and both
' the upload and the save buttons do nothing until it is set. Browser wheel events step the list
' selection, but only while the pointer is over the list. Dragging the root grid moves the whole
' panel by changing its margin.
Imports System
Imports System.Linq
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Browser
Imports System.Windows.Interop
Imports System.Windows.Ink
Imports System.IO
Imports System.Data.Services.Client
Imports SilverlightApplication10.ServiceReference1

Partial Public Class ULControl
    Inherits UserControl
    ''' <summary>
    ''' The file last picked in the list; it supplies the upload stream, the preview and the saved
    ''' path.
    ''' </summary>
    Dim fi As FileInfo
    ''' <summary>
    ''' Set to 1 by MouseEnter and 0 by MouseLeave on the list; OnMouseWheel only moves the
    ''' selection while it is 1.
    ''' </summary>
    Dim mouseflag As Integer =0
    Public Sub New()
        InitializeComponent()
        HtmlPage.Document.AttachEvent("oncontextmenu", AddressOf OnContextMenu)
        ' The wheel is hooked under both the DOMMouseScroll and onmousewheel names, so
        ' OnMouseWheel runs whichever name the browser raises.
        HtmlPage.Window.AttachEvent("DOMMouseScroll", AddressOf OnMouseWheel)
        HtmlPage.Window.AttachEvent("onmousewheel", AddressOf OnMouseWheel)
        HtmlPage.Document.AttachEvent("onmousewheel", AddressOf OnMouseWheel)
    End Sub
    Private Sub upbutton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If fi Is Nothing Then Exit Sub
        Dim wc As New WebClient()
        AddHandler wc.OpenWriteCompleted, AddressOf webclient_OpenWriteCompleted
        MessageBox.Show(fi.Name)
        ' The file name is escaped so that spaces or symbols in it can't break the query string.
        Dim post As New Uri("http://localhost:2386/Handler1.ashx?filenamevar=" & Uri.EscapeDataString(fi.Name))
        ' The open file stream is passed as the user token, not written here; the completion
        ' handler gets it back as e.UserState and copies it into the request stream.
        wc.OpenWriteAsync(post, "POST", fi.OpenRead)
        textBlock_msg.Text = "上传中......"
    End Sub
    Public Sub webclient_OpenWriteCompleted(ByVal sender As Object, ByVal e As OpenWriteCompletedEventArgs)
        Dim localStream As Stream = TryCast(e.UserState, Stream)
        If e.Error IsNot Nothing Then
            localStream.Close()
            textBlock_msg.Text = e.Error.Message
            Exit Sub
        End If
        Dim remoteStream As Stream = e.Result
        ' A VB array bound is the last index, so this buffer holds 4097 bytes per read.
        Dim data As Byte() = New Byte(1024 * 4) {}
        Dim bytesRead As Integer = 0
        Do
            bytesRead = localStream.Read(data, 0, data.Length)
            If bytesRead <= 0 Then
                Exit Do
            End If
            remoteStream.Write(data, 0, bytesRead)
        Loop
        ' Closing the request stream finishes the upload body; the local file is closed after it.
        remoteStream.Close()
        localStream.Close()
        textBlock_msg.Text = "图片上传成功!"
    End Sub
    Private Sub buttonClose_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)


        Me.Visibility = Visibility.Collapsed
    End Sub

    Private Sub myList_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles myList.SelectionChanged
        ' MouseLeave sets SelectedIndex to -1, which raises this event with no added item, so the
        ' guard keeps AddedItems(0) from being read.
        If myList.SelectedIndex > -1 Then
            fi = DirectCast(e.AddedItems(0), FileInfo)
            Dim imageStream As FileStream = fi.OpenRead()
            Try
                Dim bmpImage As New BitmapImage()
                bmpImage.SetSource(imageStream)
                myImage.Source = bmpImage
                myImage.Visibility = Windows.Visibility.Visible
            Catch ex As Exception
                textBlock_msg.Text = ex.Message
            Finally
                ' The file stream is closed whether or not the image decodes.
                imageStream.Close()
            End Try
        End If
    End Sub
    Private Sub SelectImageButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles SelectImageButton.Click
        ' The list is cleared first, so a cancelled dialog leaves it empty.
        myList.DataContext = Nothing
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "Jpeg Files (*.jpg)|*.jpg|All Files(*.*)|*.*"
        dialog.Multiselect = True
        If dialog.ShowDialog() = True Then
            myList.DataContext = dialog.Files
        End If
    End Sub
    Private Sub OnContextMenu(ByVal sender As Object, ByVal e As HtmlEventArgs)

    End Sub

    Private Sub myList_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles myList.MouseEnter
        mouseflag = 1
    End Sub

    Private Sub myList_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles myList.MouseLeave
        mouseflag = 0
        myList.SelectedIndex = -1
    End Sub
    Private Sub OnMouseWheel(ByVal sender As Object, ByVal args As HtmlEventArgs)
        ' The document's wheel event would bubble up to the window's handler and move twice.
        args.StopPropagation()
        Dim delta As Double = 0
        Dim eventObject As ScriptObject = args.EventObject
        If eventObject.GetProperty("detail") <> Nothing Then
            ' For Firefox, whose detail is positive downwards, unlike wheelDelta
            delta = -CDbl(eventObject.GetProperty("detail"))
        ElseIf eventObject.GetProperty("wheelDelta") <> Nothing Then
            ' For IE and other browsers
            delta = CDbl(eventObject.GetProperty("wheelDelta"))
        End If
        delta = Math.Sign(delta)
        ' The wheel direction is reduced to its sign. For example, IE wheelDelta 120 or Firefox
        ' detail -3 both give 1, which moves index 3 to 2. From -1, a downward step gives 0 and
        ' selects the first item.
        Dim newSelectedIndex = myList.SelectedIndex - CInt(delta)
        ' Out-of-range indexes are dropped, so wheeling past either end changes nothing.
        If mouseflag = 1 AndAlso (newSelectedIndex > -1 And newSelectedIndex < myList.Items.Count) Then 'onMouse
            myList.ScrollIntoView(myList.Items(newSelectedIndex))
            myList.SelectedIndex = newSelectedIndex
        End If
       
    End Sub
    Dim isMouseCaptured As Boolean
    Dim mouseVerticalPosition As Double
    Dim mouseHorizontalPosition As Double
    Private Sub LayoutRoot_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonDown
        Dim panelGrid As Grid = DirectCast(sender, Grid)
        mouseVerticalPosition = e.GetPosition(Nothing).Y
        mouseHorizontalPosition = e.GetPosition(Nothing).X
        isMouseCaptured = True
        ' Capturing the mouse keeps move and up events coming even when the pointer leaves the
        ' grid during a fast drag.
        panelGrid.CaptureMouse()
    End Sub
    Private Sub LayoutRoot_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonUp
        Dim panelGrid As Grid = DirectCast(sender, Grid)
        isMouseCaptured = False
        panelGrid.ReleaseMouseCapture()
        ' -1 marks that no drag is active; MouseMove ignores these values because isMouseCaptured
        ' is False.
        mouseVerticalPosition = -1
        mouseHorizontalPosition = -1
    End Sub
    Private Sub LayoutRoot_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles LayoutRoot.MouseMove
        Dim panelGrid As Grid = DirectCast(sender, Grid)
        If isMouseCaptured Then
            ' Each move is measured from the last stored point, not from the press. For example, a
            ' press at (100,50) and a move to (110,45) shift Left by 10 and Top by -5.
            Dim deltaV As Double = e.GetPosition(Nothing).Y - mouseVerticalPosition
            Dim deltaH As Double = e.GetPosition(Nothing).X - mouseHorizontalPosition
            ' Thickness is a structure, so the changed copy must be written back with SetValue to
            ' take effect.
            Dim margin As Thickness = panelGrid.GetValue(Grid.MarginProperty)
            margin.Top += deltaV
            margin.Left += deltaH
            panelGrid.SetValue(Grid.MarginProperty, margin)
            mouseVerticalPosition = e.GetPosition(Nothing).Y
            mouseHorizontalPosition = e.GetPosition(Nothing).X
        End If
    End Sub
    Dim proxy As PhotoEntities
    Private Sub submitbutton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles submitbutton.Click
        If fi Is Nothing Then Exit Sub

        Dim photo As New Photos()
        photo.name = TextBoxName.Text
        photo.context = TextBoxContent.Text
        photo.type = TextBoxType.Text
        photo.Tag = TextBoxTag.Text
        photo.path = "image/" & fi.Name

        ' The service address is resolved relative to the XAP's own URI, so it follows wherever
        ' the app is hosted. A new context is made on each click.
        proxy = New PhotoEntities(New Uri(Application.Current.Host.Source, "../WebDataService1.svc"))
        proxy.AddToPhotos(photo)
        ' The context is passed as the async state so that over ends the same save it began.
        proxy.BeginSaveChanges(AddressOf over, proxy)
        textBlock_msg.Text = "正在保存到数据库..."
 
    End Sub
    Private Sub over(ByVal ar As IAsyncResult)
        Try
            ' EndSaveChanges rethrows any save error, and its message is shown. The callback runs on a
            ' background thread, so the text is set on the page's thread.
            DirectCast(ar.AsyncState, PhotoEntities).EndSaveChanges(ar)
            Deployment.Current.Dispatcher.BeginInvoke(Sub() textBlock_msg.Text = "完成")
        Catch ex As Exception
            Deployment.Current.Dispatcher.BeginInvoke(Sub() textBlock_msg.Text = ex.Message)
        End Try
    End Sub
End Class
