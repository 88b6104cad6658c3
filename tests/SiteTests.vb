Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports SilverlightApplication10.ServiceReference1
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The site, as started by run.sh on the address that the client uses.
Public Module Site
    Public Const Address As String = "http://localhost:2386/"

    Public Function SavedImage(name As String) As String
        ' The image folder of the site's sources, found four levels above the test binaries'
        ' folder.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "001_SilverlightApplication10Web", "src", "image", name)
    End Function

    Public Function UniqueName() As String
        ' The "N" format gives 32 hex digits with no hyphens, so file names and photo names never
        ' meet ones left by earlier runs.
        Return Guid.NewGuid().ToString("N")
    End Function
End Module

Public Class SiteTests
    <Fact>
    Public Sub DefaultPageRendersButton1AndPostsBack()
        Dim web As New WebClient()
        Dim page = web.DownloadString(Address & "Default.aspx")
        Assert.Matches("<form [^>]*id=""form1""", page)
        Dim fields As New Specialized.NameValueCollection()
        ' Copies every hidden field whose name starts with two underscores. Posting them back with
        ' Button1 makes the request a postback of that button, as a browser would send it.
        For Each hidden As Match In Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            fields(hidden.Groups(1).Value) = hidden.Groups(2).Value
        Next
        fields("Button1") = "Button"
        Dim answer = Encoding.UTF8.GetString(web.UploadValues(Address & "Default.aspx", fields))
        Assert.Contains("id=""Button1""", answer)
    End Sub

    <Fact>
    Public Sub HandlerSavesThePostedBytesUnderTheFileNameOnly()
        Dim name = UniqueName() & ".jpg", body = Encoding.UTF8.GetBytes(New String("x"c, 10000))
        ' The file name is escaped together with its "../" prefix. The check below expects the
        ' file directly in image/ under the bare name, so the handler must drop the path part.
        Dim answer = New WebClient().UploadData(Address & "Handler1.ashx?filenamevar=" & Uri.EscapeDataString("../" & name), body)
        Assert.Equal("Hello World!", Encoding.UTF8.GetString(answer))
        Assert.Equal(body, File.ReadAllBytes(SavedImage(name)))
        ' image/ is served by the site: a page kept there would run.
        Dim refused = Assert.Throws(Of WebException)(Sub() Call New WebClient().UploadData(Address & "Handler1.ashx?filenamevar=" & name & ".aspx", body))
        ' A name ending in .aspx must be refused with 415 and never written.
        Assert.Equal(415, CInt(DirectCast(refused.Response, HttpWebResponse).StatusCode))
        Assert.False(File.Exists(SavedImage(name & ".aspx")))
    End Sub

    <Fact>
    Public Sub DataServiceSavesAPhotoAndListsItThroughTheClientProxy()
        Dim name = UniqueName()
        Dim proxy As New PhotoEntities(New Uri(Address & "WebDataService1.svc"))
        Dim photo As New Photos With {.name = name, .path = "image/a.jpg", .context = "海边的日落", .Tag = "sea"}
        proxy.AddToPhotos(photo)
        proxy.SaveChanges()
        ' SaveChanges writes the server-assigned key back into the entity, so a positive Id shows
        ' the insert happened.
        Assert.True(photo.Id > 0)
        Dim saved = New PhotoEntities(New Uri(Address & "WebDataService1.svc")).Photos.ToList().Single(Function(p) p.Id = photo.Id)
        ' The type property was never set, so it comes back as Nothing.
        Assert.Equal({name, "image/a.jpg", "海边的日落", Nothing, "sea"}, {saved.name, saved.path, saved.context, saved.type, saved.Tag})
    End Sub

    <Theory>
    <InlineData("GET", "Albums", 404)>
    <InlineData("DELETE", "Photos(1)", 403)>
    Public Sub DataServiceRefusesWhatItDoesNotServe(method As String, path As String, status As Integer)
        Dim request = WebRequest.Create(Address & "WebDataService1.svc/" & path)
        request.Method = method
        ' An unknown entity set gives 404, and a delete of Photos(1) gives 403.
        Dim refused = Assert.Throws(Of WebException)(Sub() request.GetResponse())
        Assert.Equal(status, CInt(DirectCast(refused.Response, HttpWebResponse).StatusCode))
    End Sub
End Class
