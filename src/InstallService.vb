' Registers an initializer that creates the LiveSupportEntities database only when it is absent.
Imports System.Data.Entity

Public Class InstallService

    Public Sub Initialize()
        Database.SetInitializer(Of LiveSupportEntities)(New CreateDatabaseIfNotExists(Of LiveSupportEntities))
    End Sub
End Class
