Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions
Imports System.Reflection


<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="VisitorManagementSystem")>  _
Partial Public Class VisitorDBDataContext
	Inherits System.Data.Linq.DataContext
	
	Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New AttributeMappingSource
	
	#Region "Extensibility Method Definitions"
	Partial Private Sub OnCreated()
	End Sub
	#End Region
	
	Public Sub New()
		MyBase.New(Global.System.Configuration.ConfigurationManager.ConnectionStrings("VisitorManagementSystemConnectionString").ConnectionString, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String)
		MyBase.New(New SqlServerConnection(connection), mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public ReadOnly Property Visitor() As System.Data.Linq.Table(Of Visitor)
		Get
			Return Me.GetTable(Of Visitor)
		End Get
	End Property
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.setEndDate")>  _
	Public Function setEndDate(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), sEQ_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.setStartDate")>  _
	Public Function setStartDate(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), sEQ_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertVisitor")>  _
	Public Function InsertVisitor(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_COMPANY", DbType:="VarChar(256)")> ByVal vISITOR_COMPANY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_NAME", DbType:="VarChar(256)")> ByVal vISITOR_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_DATE", DbType:="DateTime")> ByVal vISITOR_DATE As System.Nullable(Of Date), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="COMMENT", DbType:="VarChar(1024)")> ByVal cOMMENT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="REGISTRANT_NAME", DbType:="VarChar(256)")> ByVal rEGISTRANT_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="REGISTRANT_UNIT", DbType:="VarChar(256)")> ByVal rEGISTRANT_UNIT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="CONTACT_NO", DbType:="VarChar(50)")> ByVal cONTACT_NO As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), vISITOR_COMPANY, vISITOR_NAME, vISITOR_DATE, cOMMENT, rEGISTRANT_NAME, rEGISTRANT_UNIT, cONTACT_NO)
		Return CType(result.ReturnValue,Integer)
	End Function
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Visitor")>  _
Partial Public Class Visitor
	Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _SEQ_ID As Integer
	
	Private _VISITOR_COMPANY As String
	
	Private _VISITOR_NAME As String
	
	Private _VISITOR_DATE As Date
	
	Private _START_DATE As System.Nullable(Of Date)
	
	Private _END_DATE As System.Nullable(Of Date)
	
	Private _COMMENT As String
	
	Private _REGISTRANT_NAME As String
	
	Private _REGISTRANT_UNIT As String
	
	Private _CONTACT_NO As String
	
	Private _CREATE_DATE As Date
	
	#Region "Extensibility Method Definitions"
	Partial Private Sub OnCreated()
	End Sub
	#End Region
	
	Public Sub New()
		MyBase.New
		OnCreated
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_SEQ_ID", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property SEQ_ID() As Integer
		Get
			Return Me._SEQ_ID
		End Get
		Set
			If ((Me._SEQ_ID = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._SEQ_ID = value
				Me.SendPropertyChanged("SEQ_ID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_VISITOR_COMPANY", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)>  _
	Public Property VISITOR_COMPANY() As String
		Get
			Return Me._VISITOR_COMPANY
		End Get
		Set
			If (String.Equals(Me._VISITOR_COMPANY, value) = false) Then
				Me.SendPropertyChanging
				Me._VISITOR_COMPANY = value
				Me.SendPropertyChanged("VISITOR_COMPANY")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_VISITOR_NAME", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)>  _
	Public Property VISITOR_NAME() As String
		Get
			Return Me._VISITOR_NAME
		End Get
		Set
			If (String.Equals(Me._VISITOR_NAME, value) = false) Then
				Me.SendPropertyChanging
				Me._VISITOR_NAME = value
				Me.SendPropertyChanged("VISITOR_NAME")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_VISITOR_DATE", DbType:="DateTime NOT NULL")>  _
	Public Property VISITOR_DATE() As Date
		Get
			Return Me._VISITOR_DATE
		End Get
		Set
			If ((Me._VISITOR_DATE = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._VISITOR_DATE = value
				Me.SendPropertyChanged("VISITOR_DATE")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_START_DATE", DbType:="DateTime")>  _
	Public Property START_DATE() As System.Nullable(Of Date)
		Get
			Return Me._START_DATE
		End Get
		Set
			If (Me._START_DATE.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._START_DATE = value
				Me.SendPropertyChanged("START_DATE")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_END_DATE", DbType:="DateTime")>  _
	Public Property END_DATE() As System.Nullable(Of Date)
		Get
			Return Me._END_DATE
		End Get
		Set
			If (Me._END_DATE.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._END_DATE = value
				Me.SendPropertyChanged("END_DATE")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_COMMENT", DbType:="VarChar(1024)")>  _
	Public Property COMMENT() As String
		Get
			Return Me._COMMENT
		End Get
		Set
			If (String.Equals(Me._COMMENT, value) = false) Then
				Me.SendPropertyChanging
				Me._COMMENT = value
				Me.SendPropertyChanged("COMMENT")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_REGISTRANT_NAME", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)>  _
	Public Property REGISTRANT_NAME() As String
		Get
			Return Me._REGISTRANT_NAME
		End Get
		Set
			If (String.Equals(Me._REGISTRANT_NAME, value) = false) Then
				Me.SendPropertyChanging
				Me._REGISTRANT_NAME = value
				Me.SendPropertyChanged("REGISTRANT_NAME")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_REGISTRANT_UNIT", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)>  _
	Public Property REGISTRANT_UNIT() As String
		Get
			Return Me._REGISTRANT_UNIT
		End Get
		Set
			If (String.Equals(Me._REGISTRANT_UNIT, value) = false) Then
				Me.SendPropertyChanging
				Me._REGISTRANT_UNIT = value
				Me.SendPropertyChanged("REGISTRANT_UNIT")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CONTACT_NO", DbType:="VarChar(50) NOT NULL", CanBeNull:=false)>  _
	Public Property CONTACT_NO() As String
		Get
			Return Me._CONTACT_NO
		End Get
		Set
			If (String.Equals(Me._CONTACT_NO, value) = false) Then
				Me.SendPropertyChanging
				Me._CONTACT_NO = value
				Me.SendPropertyChanged("CONTACT_NO")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CREATE_DATE", DbType:="DateTime NOT NULL")>  _
	Public Property CREATE_DATE() As Date
		Get
			Return Me._CREATE_DATE
		End Get
		Set
			If ((Me._CREATE_DATE = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._CREATE_DATE = value
				Me.SendPropertyChanged("CREATE_DATE")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Me.PropertyChangingEvent Is Nothing) _
					= false) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Me.PropertyChangedEvent Is Nothing) _
					= false) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class
