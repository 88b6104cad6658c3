Option Strict On
Option Explicit On

Imports System
Imports System.Data.Services.Client
Imports System.Data.Services.Common
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Browser

Namespace ServiceReference1
    
    ''' <summary>
    ''' There are no comments for PhotoEntities in the schema.
    ''' </summary>
    Public Class PhotoEntities
        Inherits DataServiceContext
        
        ''' <summary>
        ''' Cuts the namespace at "ServiceReference1". For example,
        ''' "SilverlightApplication10.ServiceReference1" gives "SilverlightApplication10.".
        ''' Appending "ServiceReference1" later rebuilds the client namespace.
        ''' </summary>
        Private Shared ROOTNAMESPACE As String = GetType(PhotoEntities).Namespace.Remove(GetType(PhotoEntities).Namespace.LastIndexOf("ServiceReference1"))
        
        ''' <summary>
        ''' Initialize a new PhotoEntities object.
        ''' </summary>
        Public Sub New(ByVal serviceRoot As Uri)
            MyBase.New(serviceRoot)
            ' Both resolvers are set together so that server names like "PhotoModel.Photos" and
            ' the client types here map to each other.
            Me.ResolveName = AddressOf Me.ResolveNameFromType
            Me.ResolveType = AddressOf Me.ResolveTypeFromName
        End Sub
        
        Protected Function ResolveTypeFromName(ByVal typeName As String) As System.Type
            If typeName.StartsWith("PhotoModel", StringComparison.OrdinalIgnoreCase) Then
                ' Substring(10) drops the ten characters of "PhotoModel" but keeps the dot. So
                ' "PhotoModel.Photos" becomes the root namespace + "ServiceReference1.Photos".
                ' Passing True makes GetType throw if that type is missing.
                Return Me.GetType().Assembly.GetType(String.Concat(PhotoEntities.ROOTNAMESPACE + "ServiceReference1", typeName.Substring(10)), True)
            End If
            Return Nothing
        End Function
        
        Protected Function ResolveNameFromType(ByVal clientType As System.Type) As String
            ' The namespace match ignores case. Types from any other namespace yield Nothing.
            If clientType.Namespace.Equals(PhotoEntities.ROOTNAMESPACE + "ServiceReference1", StringComparison.OrdinalIgnoreCase) Then
                Return String.Concat("PhotoModel.", clientType.Name)
            End If
            Return Nothing
        End Function
        
        ''' <summary>
        ''' There are no comments for Photos in the schema.
        ''' </summary>
        Public ReadOnly Property Photos() As DataServiceQuery(Of Photos)
            Get
                ' The query is created on first access, and the same instance is returned
                ' afterwards.
                If (Me._Photos Is Nothing) Then
                    Me._Photos = MyBase.CreateQuery(Of Photos)("Photos")
                End If
                Return Me._Photos
            End Get
        End Property
        Private _Photos As DataServiceQuery(Of Photos)
        
        ''' <summary>
        ''' There are no comments for Photos in the schema.
        ''' </summary>
        Public Sub AddToPhotos(ByVal photos As Photos)
            ' "Photos" must match the entity set name used by the Photos query.
            MyBase.AddObject("Photos", photos)
        End Sub
    End Class
    
    ''' <summary>
    ''' There are no comments for Photos in the schema.
    ''' </summary>
    <DataServiceKeyAttribute("Id")>  _
    Public Class Photos
        
        ''' <summary>
        ''' Create a new Photos object.
        ''' </summary>
        ''' <param name="ID">Initial value of Id.</param>
        Public Shared Function CreatePhotos(ByVal ID As Integer) As Photos
            ' Only the key is set. All string properties stay Nothing.
            Dim photos As Photos = New Photos()
            photos.Id = ID
            Return photos
        End Function
        
        ''' <summary>
        ''' There are no comments for Property Id in the schema.
        ''' </summary>
        Public Property Id() As Integer
            Get
                ' Id is the key named by DataServiceKeyAttribute. Property names go to the service
                ' as written, so spellings like "name" and "Tag" must stay as they are.
                Return Me._Id
            End Get
            Set
                Me._Id = value
            End Set
        End Property
        Private _Id As Integer
        
        ''' <summary>
        ''' There are no comments for Property name in the schema.
        ''' </summary>
        Public Property name() As String
            Get
                Return Me._name
            End Get
            Set
                Me._name = value
            End Set
        End Property
        Private _name As String
        
        ''' <summary>
        ''' There are no comments for Property path in the schema.
        ''' </summary>
        Public Property path() As String
            Get
                Return Me._path
            End Get
            Set
                Me._path = value
            End Set
        End Property
        Private _path As String
        
        ''' <summary>
        ''' There are no comments for Property context in the schema.
        ''' </summary>
        Public Property context() As String
            Get
                Return Me._context
            End Get
            Set
                Me._context = value
            End Set
        End Property
        Private _context As String
        
        ''' <summary>
        ''' There are no comments for Property type in the schema.
        ''' </summary>
        Public Property type() As String
            Get
                Return Me._type
            End Get
            Set
                Me._type = value
            End Set
        End Property
        Private _type As String
        
        ''' <summary>
        ''' There are no comments for Property Tag in the schema.
        ''' </summary>
        Public Property Tag() As String
            Get
                Return Me._Tag
            End Get
            Set
                Me._Tag = value
            End Set
        End Property
        Private _Tag As String
    End Class
End Namespace
