Partial Public Class _default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both handlers are bound through Handles clauses but have empty bodies, so neither does
    ''' anything.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

    End Sub

End Class
