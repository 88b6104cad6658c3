' Stand-in for the server side of System.Data.Services (WCF Data Services), whose Mono build only
' throws NotImplementedException. It serves an Entity Framework ObjectContext as an ASP.NET handler:
' GET /Set answers the rows as an Atom feed; POST /Set with an Atom entry (as System.Data.Services.Client
' sends it) adds the entity, saves it and answers 201 with its Location and the saved entry. A method
' that the set's rights don't allow gets 403; updates and deletes that they allow get 501.
' The service's Shared InitializeService is called once and decides which sets are served.
Imports System.Reflection
Imports System.Web
Imports System.Xml.Linq
Imports <xmlns="http://www.w3.org/2005/Atom">
Imports <xmlns:d="http://schemas.microsoft.com/ado/2007/08/dataservices">
Imports <xmlns:m="http://schemas.microsoft.com/ado/2007/08/dataservices/metadata">

Namespace System.Data.Services
    <Flags>
    Public Enum EntitySetRights
        None = 0
        ReadSingle = 1
        ReadMultiple = 2
        WriteAppend = 4
        WriteReplace = 8
        WriteDelete = 16
        WriteMerge = 32
        AllRead = 3
        AllWrite = 60
        All = 63
    End Enum

    Public Interface IDataServiceConfiguration
        Sub SetEntitySetAccessRule(name As String, rights As EntitySetRights)
    End Interface

    Friend Class DataServiceConfiguration
        Implements IDataServiceConfiguration
        Friend ReadOnly Rules As New Dictionary(Of String, EntitySetRights)
        Public Sub SetEntitySetAccessRule(name As String, rights As EntitySetRights) Implements IDataServiceConfiguration.SetEntitySetAccessRule
            Rules(name) = rights
        End Sub
    End Class

    Public Class DataService(Of T)
        Implements IHttpHandler
        Private Shared configuration As DataServiceConfiguration

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim request = context.Request, response = context.Response
            SyncLock GetType(DataService(Of T))
                If configuration Is Nothing Then
                    Dim config As New DataServiceConfiguration()
                    [GetType]().GetMethod("InitializeService", BindingFlags.Public Or BindingFlags.Static)?.Invoke(Nothing, {config})
                    configuration = config
                End If
            End SyncLock
            ' /Set or /Set(key): the key only matters to the methods that this stand-in doesn't serve.
            Dim setName = request.PathInfo.Trim("/"c).Split("("c)(0)
            Dim rights = EntitySetRights.None
            If Not configuration.Rules.TryGetValue(setName, rights) Then configuration.Rules.TryGetValue("*", rights)
            ' The service document at the root and $metadata find no such property and get 404
            ' here, where the real service answers both.
            Dim setProperty = GetType(T).GetProperty(setName)
            If setProperty Is Nothing OrElse rights = EntitySetRights.None Then
                response.StatusCode = 404
                Return
            End If
            Dim needed = EntitySetRights.None
            Select Case request.HttpMethod
                ' A GET with a key also needs ReadMultiple here and gets the whole set; the real
                ' service needs ReadSingle for it and answers one entry.
                Case "GET" : needed = EntitySetRights.ReadMultiple
                Case "POST" : needed = EntitySetRights.WriteAppend
                Case "PUT" : needed = EntitySetRights.WriteReplace
                Case "MERGE" : needed = EntitySetRights.WriteMerge
                Case "DELETE" : needed = EntitySetRights.WriteDelete
            End Select
            If (rights And needed) <> needed Then
                response.StatusCode = 403
                Return
            End If
            If needed <> EntitySetRights.ReadMultiple AndAlso needed <> EntitySetRights.WriteAppend Then
                response.StatusCode = 501
                Return
            End If
            Dim serviceRoot = request.Url.GetLeftPart(UriPartial.Path)
            serviceRoot = serviceRoot.Substring(0, serviceRoot.Length - request.PathInfo.Length) & "/"
            Dim entityType = setProperty.PropertyType.GetGenericArguments()(0)
            ' The data source always comes from T's parameterless constructor; the real
            ' DataService(Of T) gets it from its overridable CreateDataSource.
            Dim source As Object = Activator.CreateInstance(GetType(T))
            Dim answer As XElement
            If needed = EntitySetRights.ReadMultiple Then
                ' Query options such as $filter, $orderby, $top and $skip are ignored and every
                ' row is listed; the real service applies them.
                answer = <feed><title type="text"><%= setName %></title><id><%= serviceRoot & setName %></id>
                             <updated><%= Date.UtcNow.ToString("o") %></updated><link rel="self" title=<%= setName %> href=<%= setName %>/>
                             <%= From entity In CType(setProperty.GetValue(source), IEnumerable).Cast(Of Object)() Select Entry(entity, setName, serviceRoot) %>
                         </feed>
            Else
                Dim entity = Activator.CreateInstance(entityType)
                For Each value In XElement.Load(request.InputStream).<content>.<m:properties>.Elements()
                    Dim prop = entityType.GetProperty(value.Name.LocalName)
                    If value.@m:null = "true" Then
                        prop.SetValue(entity, Nothing)
                    Else
                        prop.SetValue(entity, Convert.ChangeType(value.Value, prop.PropertyType, Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
                source.AddObject(setName, entity)
                source.SaveChanges()
                answer = Entry(entity, setName, serviceRoot)
                response.StatusCode = 201
                response.AddHeader("Location", answer.<id>.Value)
            End If
            response.AddHeader("DataServiceVersion", "1.0;")
            response.ContentType = "application/atom+xml"
            response.Write(answer.ToString())
        End Sub

        ' The entity's Atom entry: its key from the property marked EntityKeyProperty, its type name
        ' from the EdmEntityType attribute, and each of its own properties.
        Private Shared Function Entry(entity As Object, setName As String, serviceRoot As String) As XElement
            Dim properties = entity.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            Dim key = properties.First(Function(p) p.GetCustomAttributes(True).Any(Function(a) a.GetType().GetProperty("EntityKeyProperty")?.GetValue(a)))
            Dim edmType As Object = entity.GetType().GetCustomAttributes(True).First(Function(a) a.GetType().GetProperty("NamespaceName") IsNot Nothing)
            Dim link = setName & "(" & key.GetValue(entity) & ")"
            Return <entry xml:base=<%= serviceRoot %>>
                       <id><%= serviceRoot & link %></id><title type="text"/><updated><%= Date.UtcNow.ToString("o") %></updated>
                       <author><name/></author><link rel="edit" title=<%= setName %> href=<%= link %>/>
                       <category term=<%= edmType.NamespaceName & "." & edmType.Name %> scheme="http://schemas.microsoft.com/ado/2007/08/dataservices/scheme"/>
                       <content type="application/xml"><m:properties>
                           <%= From p In properties Let v = p.GetValue(entity) Select New XElement(GetXmlNamespace(d) + p.Name,
                               If(v Is Nothing, New XAttribute(GetXmlNamespace(m) + "null", "true"), Nothing),
                               If(p.PropertyType Is GetType(String), Nothing, New XAttribute(GetXmlNamespace(m) + "type", "Edm." & p.PropertyType.Name)), v) %>
                       </m:properties></content>
                   </entry>
        End Function
    End Class
End Namespace
