' Supplies the connection and compiled model that LiveSupportEntities passes to its base context.
' Each connection points to a SQL Server Compact 4.0 file. The model is built from four entity
' maps on the first call, kept in a module field, and reused by later contexts.
Imports System.Data.Common
Imports System.Data.Entity.Infrastructure
Imports System.Data.SqlClient
Imports System.Data.Entity
Imports System.Web
Imports System.IO
Imports System.Data.Entity.ModelConfiguration

Public Module ModCommon
    Private _DBModel As DbCompiledModel = Nothing
    Function CreateDbConnection() As DbConnection
        Return CreateSqlCeconnection()
    End Function
    Private Function CreateSqlCeconnection() As DbConnection
        Dim factory = New SqlCeConnectionFactory("System.Data.SqlServerCe.4.0")
        ' The database file is located under the application's root folder, and
        ' HttpContext.Current must be set, so this only works while an ASP.NET request is being
        ' handled.
        Return factory.CreateConnection(String.Format("Data Source={0};Persist Security Info=False", Path.Combine(HttpContext.Current.Server.MapPath("~"), "App_Data\LiveSupport.sdf")))
    End Function
    Function CreateDbModelBuilder() As DbCompiledModel
        If _DBModel Is Nothing Then
            ' The provider name and "4.0" manifest token match the factory in
            ' CreateSqlCeconnection, so the model fits the connections it is used with.
            _DBModel = GetBuilder().Build(New DbProviderInfo("System.Data.SqlServerCe.4.0", "4.0")).Compile()
        End If
        Return _DBModel
    End Function
    Function GetBuilder() As DbModelBuilder
        Dim result As New DbModelBuilder
        result.Configurations.Add(New SettingMap())
        result.Configurations.Add(New DepartmentMap())
        result.Configurations.Add(New DepartmentUserMap())
        result.Configurations.Add(New ChatSessionMap())
        ' Removing this convention keeps Entity Framework from adding and checking its EdmMetadata
        ' table.
        result.Conventions.Remove(Of IncludeMetadataConvention)()
        Return result
    End Function
End Module
