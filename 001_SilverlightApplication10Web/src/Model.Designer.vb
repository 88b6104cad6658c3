Option Strict On
Option Explicit On

Imports System
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Data.Entity.Core.EntityClient
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

Public Class PhotoEntities
	Inherits ObjectContext
	#Region "Context Initialization"
	''' <summary>
	''' Initialize a new PhotoEntities object.
	''' </summary>
	Public Sub New()
		MyBase.New("name=PhotoEntities", "PhotoEntities")
	End Sub

	''' <summary>
	''' Initialize a new PhotoEntities object.
	''' </summary>
	Public Sub New(connectionString As String)
		MyBase.New(connectionString, "PhotoEntities")
	End Sub

	''' <summary>
	''' Initialize a new PhotoEntities object.
	''' </summary>
	Public Sub New(connection As EntityConnection)
		MyBase.New(connection, "PhotoEntities")
	End Sub

	#End Region

	#Region "ObjectSet Properties"

	Public ReadOnly Property Photos() As ObjectQuery(Of Photos)
		Get
			If Me._Photos Is Nothing Then
				Me._Photos = MyBase.CreateQuery(Of Photos)("[Photos]")
			End If
			Return Me._Photos
		End Get
	End Property
	Private _Photos As ObjectQuery(Of Photos)

	#End Region
	#Region "AddTo Methods"

	''' <summary>
	''' Adds a new object to the Photos EntitySet.
	''' </summary>
	Public Sub AddToPhotos(photos As Photos)
		MyBase.AddObject("Photos", photos)
	End Sub
	#End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="PhotoModel", Name:="Photos")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class Photos
	Inherits EntityObject
	#Region "Factory Method"

	''' <summary>
	''' Create a new Photos object.
	''' </summary>
	''' <param name="id">Initial value of the Id property.</param>
	Public Shared Function CreatePhotos(id As Integer) As Photos
		Dim newPhoto As New Photos()
		newPhoto.Id = id
		Return newPhoto
	End Function

	#End Region
	#Region "Primitive Properties"

	''' <summary>
	''' There are no comments for Id in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
	<DataMemberAttribute()>
	Public Property Id() As Integer
		Get
			Return Me._Id
		End Get
		Set
			Me.ReportPropertyChanging("Id")
			Me._Id = StructuralObject.SetValidValue(value)
			Me.ReportPropertyChanged("Id")
		End Set
	End Property
	Private _Id As Integer
	''' <summary>
	''' There are no comments for name in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute()>
	<DataMemberAttribute()>
	Public Property name() As String
		Get
			Return Me._name
		End Get
		Set
			Me.ReportPropertyChanging("name")
			Me._name = StructuralObject.SetValidValue(value, True)
			Me.ReportPropertyChanged("name")
		End Set
	End Property
	Private _name As String
	''' <summary>
	''' There are no comments for path in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute()>
	<DataMemberAttribute()>
	Public Property path() As String
		Get
			Return Me._path
		End Get
		Set
			Me.ReportPropertyChanging("path")
			Me._path = StructuralObject.SetValidValue(value, True)
			Me.ReportPropertyChanged("path")
		End Set
	End Property
	Private _path As String
	''' <summary>
	''' There are no comments for context in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute(), _
		DataMemberAttribute()> _
	Public Property context() As String
		Get
			Return Me._context
		End Get
		Set
			Me.ReportPropertyChanging("context")
			Me._context = StructuralObject.SetValidValue(value, True)
			Me.ReportPropertyChanged("context")
		End Set
	End Property
	Private _context As String
	''' <summary>
	''' There are no comments for type in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute(), _
		DataMemberAttribute()> _
	Public Property type() As String
		Get
			Return Me._type
		End Get
		Set
			Me.ReportPropertyChanging("type")
			Me._type = StructuralObject.SetValidValue(value, True)
			Me.ReportPropertyChanged("type")
		End Set
	End Property
	Private _type As String
	''' <summary>
	''' There are no comments for Tag in the schema.
	''' </summary>
	<EdmScalarPropertyAttribute(), _
		DataMemberAttribute()> _
	Public Property Tag() As String
		Get
			Return Me._Tag
		End Get
		Set
			Me.ReportPropertyChanging("Tag")
			Me._Tag = StructuralObject.SetValidValue(value, True)
			Me.ReportPropertyChanged("Tag")
		End Set
	End Property
	Private _Tag As String
	#End Region

End Class
