Imports System.Data.Entity.ModelConfiguration

''' <summary>
''' Operator belonging to one department. It has no Save method or service of its own.
''' </summary>
Public Class DepartmentUser
    Inherits BaseEntity

    Public Property DepartmentUserID As Integer

    ''' <summary>
    ''' This is an Integer column, not a link to ChatSessions records. Its mapping below adds no
    ''' constraint.
    ''' </summary>
    Public Property ChatSessions As Integer

    Public Property UserKey As String

    Public Property DisplayName As String

    Public Property Department As Department

    Public Property DepartmentID As Integer

End Class

#Region "mapping"

Public Class DepartmentUserMap
    ' Primary Key
    Inherits EntityTypeConfiguration(Of LiveSupportEntity.DepartmentUser)


    Sub New()

        Me.HasKey(Function(d) d.DepartmentUserID)


        ' Properties
        Me.Property(Function(d) d.UserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(d) d.DisplayName).HasMaxLength(100).IsRequired()

        ' Relationships
        Me.HasRequired(Function(d) d.Department).WithMany(Function(d) d.DepartmentUsers).HasForeignKey(Function(d) d.DepartmentID).WillCascadeOnDelete(True)


        Me.Property(Function(s) s.CreatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.CreatedDate).IsRequired()

        Me.Property(Function(s) s.ChatSessions)

        Me.Property(Function(s) s.LastUpdatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.LastUpdatedDate).IsRequired()

        ' Map to the Table
        Me.ToTable("DepartmentUser")
    End Sub

End Class
#End Region
