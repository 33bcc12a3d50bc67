' Defines a chat session record and its Entity Framework mapping to the ChatSessions table. The
' entity saves itself by passing itself to a chat session service. ChatSessionMap sets
' ChatSessionID as the key and makes the two user keys, DepartmentID and LastMessage required.
' Unlike the other entities, ChatSessions has no audit fields because it does not inherit
' BaseEntity.
Imports System.Data.Entity.ModelConfiguration

Public Class ChatSessions

    Public Property ChatSessionID As Integer

    Public Property CustomerKey As String

    Public Property OperatorKey As String

    Public Property LastMessage As Date

    Public Property DepartmentID As Integer

#Region "services"

    Private _ChatSessionsService As IChatSessionsService

    Public Property ChatSessionsService() As IChatSessionsService
        Get
            ' If no service was assigned through the setter, the first read creates a
            ' ChatSessionsService and keeps it. Save reads the service the same way, so it uses
            ' whichever service was assigned before that first read.
            If _ChatSessionsService Is Nothing Then
                _ChatSessionsService = New ChatSessionsService
            End If
            Return _ChatSessionsService
        End Get
        Set(value As IChatSessionsService)
            _ChatSessionsService = value
        End Set
    End Property

    Public Function Save() As Boolean
        Return ChatSessionsService.SaveChatSession(Me)
    End Function
#End Region

End Class




#Region "mapping"

Public Class ChatSessionMap
    ' Primary Key
    Inherits EntityTypeConfiguration(Of LiveSupportEntity.ChatSessions)
    Sub New()

        Me.HasKey(Function(d) d.ChatSessionID)

        ' Properties
        Me.Property(Function(d) d.CustomerKey).HasMaxLength(100).IsRequired()

        ' CustomerKey and OperatorKey are both capped at 100 characters and required, so a session
        ' needs both keys before it can be stored.
        Me.Property(Function(d) d.OperatorKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(d) d.DepartmentID).IsRequired()

        Me.Property(Function(s) s.LastMessage).IsRequired()

        ' Map to the Table
        Me.ToTable("ChatSessions")
    End Sub

End Class
#End Region
