Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports SilverlightApplication10
Imports SilverlightApplication10.ServiceReference1
Imports Xunit

' The client as the plug-in host starts it (App, then Page), driven by a person's input.
Public Class ClientTests
    ''' <summary>
    ''' Everything the client and host write to the console lands here. The tests assert on its
    ''' "console:", "MessageBox:" and "unhandled:" lines. Console.SetOut is process-wide, which is
    ''' why the assembly turns off parallel test runs.
    ''' </summary>
    Private ReadOnly output As New StringWriter()
    Private ReadOnly host As PluginHost

    Public Sub New()
        Console.SetOut(output)
        ' xUnit builds a new ClientTests for each test, so every test starts with its own host,
        ' App, Page and output. The host is given App by its assembly-qualified type name.
        host = New PluginHost("SilverlightApplication10.App, SilverlightApplication10")
    End Sub

    ' Opens the Insert panel and picks these new files in its dialog, as the person answers it.
    Private Function OpenPanelWith(ParamArray names As String()) As String()
        Dim folder = Path.Combine(Path.GetTempPath(), "client-tests")
        Directory.CreateDirectory(folder)
        Dim paths = names.Select(Function(n) Path.Combine(folder, n)).ToArray()
        For Each p In paths
            ' Each file is 100 bytes: three fixed bytes plus New Byte(96), which holds 97 zeros
            ' because 96 is the upper bound. That count is what the list test sees as "source=100
            ' bytes". notes.txt gets the same bytes until that test rewrites it.
            File.WriteAllBytes(p, New Byte() {&HFF, &HD8, &HFF}.Concat(New Byte(96) {}).ToArray())
        Next
        host.Send("click Insert")
        ' The dialog reads its answer from standard input when Browse is clicked, so the reader
        ' must be set before that click. The answer is one line of full paths joined by "|".
        Console.SetIn(New StringReader(String.Join("|", paths) & vbLf))
        host.Send("click Browse")
        Return paths
    End Function

    <Fact>
    Public Sub StartShowsThePage()
        Assert.IsType(Of Page)(host.App.RootVisual)
        Assert.Contains("Button bb ""Insert""", host.Show())
    End Sub

    <Fact>
    Public Sub UnhandledErrorIsReportedToThePageScript()
        Dim picked = OpenPanelWith("gone.jpg")(0)
        host.Send("select myList 0")
        ' The file is deleted after it is selected, so the upload that follows fails when it reads
        ' the picture.
        File.Delete(picked)
        host.Send("click upbutton")
        Assert.Contains("console: throw new Error(""Unhandled Error in Silverlight 2 Application ", output.ToString())
        ' The error must reach the page script as a "console:" line. It must not also be reported
        ' as an "unhandled:" line.
        Assert.DoesNotContain("unhandled:", output.ToString())
    End Sub

    <Fact>
    Public Sub RightClickOpensTheMenuUpLeftOfThePointerAndLeavingHidesIt()
        host.Send("rightclick 100 40")
        Assert.Contains("(browser menu suppressed)", output.ToString())
        ' The pointer at (100, 40) gives a margin of (95, 35), so the menu opens 5 units up and
        ' left of the pointer.
        Assert.Equal(New Thickness(95, 35, 0, 0), DirectCast(host.Find("popup2"), Popup).Margin)
        Dim menu As MControl = host.Find("mcontrol1")
        host.Send("leave stackpanel_uc")
        Assert.Equal(Visibility.Collapsed, menu.Visibility)
    End Sub

    <Fact>
    Public Sub InsertButtonOpensThePanelAndFadesItIn()
        host.Send("click Insert")
        Dim panel As ULControl = host.Find("ulcontrol_t")
        Assert.Equal(New Thickness(60, 60, 20, 20), DirectCast(panel.Parent, Popup).Margin)
        ' Opacity is forced to 0 first. A second Insert click must bring it back to exactly 1.0 by
        ' the time Send returns.
        panel.Opacity = 0
        host.Send("click Insert")
        Assert.Equal(1.0, panel.Opacity)
    End Sub

    <Fact>
    Public Sub MenuInsertOpensANewPanelOnThePageGridAndHidesTheMenu()
        host.Send("rightclick 100 40")
        Dim menu As MControl = host.Find("mcontrol1")
        host.Send("click insert")
        ' The new panel's name is generated as six letters, so it is reached from its child named
        ' Upload, two parents up.
        Dim panel As ULControl = DirectCast(host.Find("Upload"), FrameworkElement).Parent.Parent
        Assert.Matches("^[a-zA-Z]{6}$", panel.Name)
        Assert.True(DirectCast(panel.Parent, Popup).IsOpen)
        Assert.Same(host.Find("LayoutRoot"), panel.Parent.Parent)
        Assert.Equal(1.0, panel.Opacity)
        Assert.Equal(Visibility.Collapsed, menu.Visibility)
    End Sub

    <Fact>
    Public Sub PickedImagesFillTheListAndTheWheelMovesTheSelectionOverIt()
        Dim notes = OpenPanelWith("a.jpg", "b.jpg", "c.jpg", "notes.txt")(3)
        Dim list As ListBox = host.Find("myList")
        Assert.Equal({"a.jpg", "b.jpg", "c.jpg", "notes.txt"}, list.Items.Select(Function(i) DirectCast(i, FileInfo).Name))
        host.Send("select myList 0")
        Assert.Contains("Image myImage source=100 bytes", host.Show())
        host.Send("wheel -120")
        ' The wheel does nothing until the pointer has entered the list, so the selection stays at
        ' 0.
        Assert.Equal(0, list.SelectedIndex)
        host.Send("enter myList")
        host.Send("wheel -120")
        Assert.Equal(1, list.SelectedIndex)
        host.Send("wheel 120")
        Assert.Equal(0, list.SelectedIndex)
        host.Send("scroll 3")
        ' Going from index 1 to 0 to 1 shows that -120 moves down one item, 120 moves up one, and
        ' "scroll 3" moves down one.
        Assert.Equal(1, list.SelectedIndex)
        host.Send("leave myList")
        ' Leaving the list clears the selection to -1.
        Assert.Equal(-1, list.SelectedIndex)
        ' A file that is no image: its error is shown on the panel, and the file is let go.
        File.WriteAllText(notes, "notes")
        host.Send("select myList 3")
        Assert.Equal("The image is not a JPEG or PNG.", DirectCast(host.Find("textBlock_msg"), TextBlock).Text)
        ' This open with FileShare.None throws if the client still holds the file, so it checks
        ' that the file was released.
        File.Open(notes, FileMode.Open, FileAccess.Write, FileShare.None).Close()
        Assert.DoesNotContain("console:", output.ToString())
    End Sub

    <Fact>
    Public Sub WheelAtTheEndOfTheListLeavesTheSelection()
        OpenPanelWith("a.jpg", "b.jpg")
        Dim list As ListBox = host.Find("myList")
        host.Send("select myList 1")
        host.Send("enter myList")
        host.Send("wheel -120")
        ' From the last index, 1 of 2 items, a downward wheel step keeps the selection and must
        ' not raise a script error.
        Assert.Equal(1, list.SelectedIndex)
        Assert.DoesNotContain("console:", output.ToString())
    End Sub

    <Fact>
    Public Sub DraggingThePanelMovesItsMargin()
        host.Send("click Insert")
        host.Send("drag ulcontrol_t/LayoutRoot 5 -7")
        ' The panel's grid starts with a zero margin, so a drag of (5, -7) gives exactly that
        ' margin.
        Assert.Equal(New Thickness(5, -7, 0, 0), DirectCast(host.Find("ulcontrol_t/LayoutRoot"), Grid).Margin)
    End Sub

    <Fact>
    Public Sub UploadSendsThePictureToTheSite()
        host.Send("click Insert")
        ' Uploading with nothing selected must finish without a script error.
        host.Send("click upbutton")
        Assert.DoesNotContain("console:", output.ToString())
        Dim name = UniqueName() & ".jpg"
        Dim local = OpenPanelWith(name)(0)
        host.Send("select myList 0")
        host.Send("click upbutton")
        Dim message As TextBlock = host.Find("textBlock_msg")
        Assert.Equal("上传中......", message.Text)
        ' Before "wait" the message shows the in-progress text; after it the upload reply has been
        ' handled.
        host.Send("wait")
        Assert.Equal("图片上传成功!", message.Text)
        Assert.Contains("MessageBox: " & name, output.ToString())
        ' The copy the site saved under image/ must match the local file byte for byte.
        Assert.Equal(File.ReadAllBytes(local), File.ReadAllBytes(SavedImage(name)))
        ' When the site can't be reached, the error is shown and the picture is let go.
        Dim site = Net.ServicePointManager.FindServicePoint(New Uri(Address))
        site.BindIPEndPointDelegate = Function(point, remote, retries)
                                          Throw New Net.Sockets.SocketException()
                                      End Function
        ' The delegate makes every new connection to the site throw. Kept-alive connections are
        ' closed so that the next request has to connect again and reach the delegate.
        site.CloseConnectionGroup(Nothing)
        Try
            host.Send("click upbutton")
            host.Send("wait")
        Finally
            ' The delegate is reset even on failure, because the service point is shared by later
            ' tests in the process.
            site.BindIPEndPointDelegate = Nothing
        End Try
        Assert.Contains("ConnectFailure", message.Text)
        ' The upload has failed, yet the picture must be closed, or this exclusive open throws.
        File.Open(local, FileMode.Open, FileAccess.Write, FileShare.None).Close()
        Assert.DoesNotContain("console:", output.ToString())
    End Sub

    <Fact>
    Public Sub SaveStoresThePhotoDetailsThroughTheDataService()
        host.Send("click Insert")
        host.Send("click Save")
        ' Saving with no picture selected must not raise a script error.
        Assert.DoesNotContain("console:", output.ToString())
        Dim name = UniqueName()
        OpenPanelWith("a.jpg")
        host.Send("select myList 0")
        host.Send("type TextBoxName " & name)
        host.Send("type TextBoxContent 海边的日落")
        host.Send("type TextBoxType jpg")
        host.Send("type TextBoxTag sea")
        host.Send("click Save")
        Dim message As TextBlock = host.Find("textBlock_msg")
        Assert.Equal("正在保存到数据库...", message.Text)
        host.Send("wait")
        Assert.Equal("完成", message.Text)
        ' A fresh proxy reads the row back from the service rather than from the client's own
        ' context. The name is unique, so Single finds exactly this row.
        Dim saved = New PhotoEntities(New Uri(Address & "WebDataService1.svc")).Photos.ToList().Single(Function(p) p.name = name)
        ' The stored path is "image/" followed by the picked file name.
        Assert.Equal({"image/a.jpg", "海边的日落", "jpg", "sea"}, {saved.path, saved.context, saved.type, saved.Tag})
    End Sub

    <Fact>
    Public Sub CloseHidesThePanel()
        host.Send("click Insert")
        Dim panel As ULControl = host.Find("ulcontrol_t")
        host.Send("click Close")
        Assert.Equal(Visibility.Collapsed, panel.Visibility)
    End Sub
End Class
