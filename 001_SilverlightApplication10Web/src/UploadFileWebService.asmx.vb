Imports System.Data.Services
Public Class WebDataService1
    Inherits System.Data.Services.DataService(Of PhotoEntities)

    ' This method is called only once to initialize service-wide policies.
    Public Shared Sub InitializeService(ByVal config As IDataServiceConfiguration)
        config.SetEntitySetAccessRule("*", EntitySetRights.All)
    End Sub

End Class
