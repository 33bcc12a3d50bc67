' Exposes four entity sets over a DbContext built from a supplied connection and precompiled
' model. LiveSupportEntities takes both from ModCommon, so callers can create it with New alone.
Imports System.Data.Entity
Imports System.Data.Common
Imports System.Data.Entity.Infrastructure
Public Class LiveSupportContext
    Inherits DbContext
    Public Sub New(ByVal connection As DbConnection, ByVal model As DbCompiledModel)
        ' Passing True means disposing the context also disposes the connection.
        MyBase.New(connection, model, True)
    End Sub
    Public Property Settings() As DbSet(Of Setting)
    Public Property Departments() As DbSet(Of Department)
    Public Property DepartmentUsers() As DbSet(Of DepartmentUser)
    Public Property ChatSessions() As DbSet(Of ChatSessions)
End Class
Public Class LiveSupportEntities
    Inherits LiveSupportContext
    Sub New()
        ' The compiled model is cached by ModCommon, while each instance gets a new connection.
        MyBase.New(LiveSupportEntity.ModCommon.CreateDbConnection, LiveSupportEntity.ModCommon.CreateDbModelBuilder)
    End Sub
End Class
