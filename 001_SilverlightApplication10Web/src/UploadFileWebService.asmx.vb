Imports System.Data.Services
Public Class WebDataService1
    Inherits System.Data.Services.DataService(Of PhotoEntities)

    ' This method is called only once to initialize service-wide policies.
    Public Shared Sub InitializeService(ByVal config As IDataServiceConfiguration)
        ' Reading and adding are what the client uses; nobody signs in, so no one may change or delete.
        config.SetEntitySetAccessRule("*", EntitySetRights.AllRead Or EntitySetRights.WriteAppend)
    End Sub

End Class
