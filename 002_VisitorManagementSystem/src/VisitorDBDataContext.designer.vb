Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions
Imports System.Reflection


<System.Data.Linq.Mapping.DatabaseAttribute(Name:="VisitorManagementSystem")>  _
Public Class VisitorDBDataContext
	Inherits System.Data.Linq.DataContext
	
	Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New AttributeMappingSource
	
	Public Sub New()
		MyBase.New(Global.System.Configuration.ConfigurationManager.ConnectionStrings("VisitorManagementSystemConnectionString").ConnectionString, mappingSource)
	End Sub
	
	Public Sub New(ByVal connection As String)
		MyBase.New(connection, mappingSource)
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection)
		MyBase.New(connection, mappingSource)
	End Sub
	
	Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
	End Sub
	
	Public ReadOnly Property Visitor() As System.Data.Linq.Table(Of Visitor)
		Get
			Return Me.GetTable(Of Visitor)
		End Get
	End Property
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.setEndDate")>  _
	Public Function setEndDate(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod, MethodInfo), sEQ_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.setStartDate")>  _
	Public Function setStartDate(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod, MethodInfo), sEQ_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertVisitor")>  _
	Public Function InsertVisitor(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_COMPANY", DbType:="VarChar(256)")> ByVal vISITOR_COMPANY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_NAME", DbType:="VarChar(256)")> ByVal vISITOR_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="VISITOR_DATE", DbType:="DateTime")> ByVal vISITOR_DATE As System.Nullable(Of Date), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="COMMENT", DbType:="VarChar(1024)")> ByVal cOMMENT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="REGISTRANT_NAME", DbType:="VarChar(256)")> ByVal rEGISTRANT_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="REGISTRANT_UNIT", DbType:="VarChar(256)")> ByVal rEGISTRANT_UNIT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="CONTACT_NO", DbType:="VarChar(50)")> ByVal cONTACT_NO As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod, MethodInfo), vISITOR_COMPANY, vISITOR_NAME, vISITOR_DATE, cOMMENT, rEGISTRANT_NAME, rEGISTRANT_UNIT, cONTACT_NO)
		Return CType(result.ReturnValue,Integer)
	End Function
End Class
