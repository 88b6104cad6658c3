Imports System
Imports System.Web
Imports System.IO
''' <summary>
''' Saves the raw request body as an image file under image/ and answers with fixed plain text.
''' </summary>
Public Class Handler1
    Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim str_image As Stream = context.Request.InputStream 'str_image- 获取文件
        '产生随机文件名
        Dim str_rmd As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ" '存储字符
        Dim rmd As New System.Random() '产生随机数
        Dim fn As String = "" '随机文件名
        For i As Integer = 1 To 32
            fn += str_rmd.Substring(rmd.Next(str_rmd.Length), 1)
        Next
        '上传文件
        Dim byte_image(4096) As Byte
        Dim int_image As Integer = 0 'int_image输入文件长度
        ' GetFileName drops any folder part of the filenamevar value, so "a/b/x.png" becomes
        ' "x.png" and the file lands directly in image/.
        Dim filename As String = Path.GetFileName(context.Request("filenamevar")) 'aspx页面标记 filenamevar获取文件的名称
        ' image/ is served by the site, so only image files are kept there; a script would run.
        If Not {".jpg", ".jpeg", ".png", ".gif", ".bmp"}.Contains(LCase(Path.GetExtension(filename))) Then
            ' A rejected upload stops here with status 415, before any file is created on disk.
            context.Response.StatusCode = 415
            Exit Sub
        End If
        ' File.Create replaces an existing file of the same name, so two uploads called "x.png"
        ' leave only the later one.
        Dim outstream As FileStream = File.Create(context.Server.MapPath("image/" & filename), 4096) '创建文件以存储输入流
        Try
            While True
                ' byte_image has 4097 slots because VB array bounds are inclusive; Read may fill
                ' fewer than that, so only int_image bytes are written, and a zero count ends the
                ' loop.
                int_image = str_image.Read(byte_image, 0, byte_image.Length)
                If int_image <= 0 Then
                    Exit While
                Else
                    outstream.Write(byte_image, 0, int_image)
                End If
            End While
        Finally
            ' Runs even if a read or write throws, so the file handle is released in every case.
            outstream.Close()
        End Try
        str_image.Close()
        context.Response.ContentType = "text/plain"
        context.Response.Write("Hello World!")
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
