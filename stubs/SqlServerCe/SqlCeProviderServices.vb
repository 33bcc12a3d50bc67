' Stand-in for the SQL Server Compact 4.0 provider services of Entity Framework 6, which is a
' Windows-only engine with no EF 6 provider served here. Registered for the invariant name
' "System.Data.SqlServerCe.4.0" beside Effort's provider factory, it passes every call on to the
' in-memory Effort provider and gives it Effort's own manifest token in place of "4.0".
Imports System.Data.Common
Imports System.Data.Entity.Core.Common
Imports System.Data.Entity.Core.Common.CommandTrees
Imports System.Data.Entity.Core.Metadata.Edm
Imports Effort.Provider

Public Class SqlCeProviderServices
    Inherits DbProviderServices

    Public Shared ReadOnly Instance As New SqlCeProviderServices

    Private ReadOnly Property Effort As DbProviderServices
        Get
            Return EffortProviderServices.Instance
        End Get
    End Property

    Protected Overrides Function CreateDbCommandDefinition(providerManifest As DbProviderManifest, commandTree As DbCommandTree) As DbCommandDefinition
        Return Effort.CreateCommandDefinition(providerManifest, commandTree)
    End Function

    Protected Overrides Function GetDbProviderManifestToken(connection As DbConnection) As String
        Return EffortProviderManifestTokens.Version1
    End Function

    Protected Overrides Function GetDbProviderManifest(manifestToken As String) As DbProviderManifest
        Return Effort.GetProviderManifest(EffortProviderManifestTokens.Version1)
    End Function

    Protected Overrides Function DbDatabaseExists(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection) As Boolean
        Return Effort.DatabaseExists(connection, commandTimeout, storeItemCollection)
    End Function

    Protected Overrides Sub DbCreateDatabase(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection)
        Effort.CreateDatabase(connection, commandTimeout, storeItemCollection)
    End Sub

    Protected Overrides Function DbCreateDatabaseScript(providerManifestToken As String, storeItemCollection As StoreItemCollection) As String
        Return Effort.CreateDatabaseScript(EffortProviderManifestTokens.Version1, storeItemCollection)
    End Function

    Protected Overrides Sub DbDeleteDatabase(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection)
        Effort.DeleteDatabase(connection, commandTimeout, storeItemCollection)
    End Sub
End Class

''' <summary>
''' The host's registration of the stand-in with Entity Framework, as a site's configuration holds it:
''' Effort's provider factory and SqlCeProviderServices for "System.Data.SqlServerCe.4.0", which is
''' also the default connection factory for contexts that connect by name.
''' </summary>
Public Class SqlCeConfiguration
    Inherits System.Data.Entity.DbConfiguration

    Public Sub New()
        SetProviderFactory("System.Data.SqlServerCe.4.0", EffortProviderFactory.Instance)
        SetProviderServices("System.Data.SqlServerCe.4.0", SqlCeProviderServices.Instance)
        SetDefaultConnectionFactory(New System.Data.Entity.Infrastructure.SqlCeConnectionFactory("System.Data.SqlServerCe.4.0"))
    End Sub
End Class
