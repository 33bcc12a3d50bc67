Imports System.Data.Entity.ModelConfiguration

''' <summary>
''' Operator belonging to one department.
''' </summary>
Partial Public Class DepartmentUser
    Inherits BaseEntity

End Class

#Region "mapping"

''' <summary>
''' Entity Framework mapping for operators: key, 100-character limits, required audit fields, and a
''' required department whose deletion cascades to its operators.
''' </summary>
Public Class DepartmentUserMap
    ' Primary Key
    Inherits EntityTypeConfiguration(Of LiveSupportEntity.DepartmentUser)


    Sub New()

        Me.HasKey(Function(d) d.DepartmentUserID)


        ' Properties
        Me.Property(Function(d) d.UserKey).HasMaxLength(100).IsRequired()

        ' UserKey and DisplayName are both required, so an operator missing either fails
        ' validation when saved.
        Me.Property(Function(d) d.DisplayName).HasMaxLength(100).IsRequired()

        ' Relationships
        Me.HasRequired(Function(d) d.Department).WithMany(Function(d) d.DepartmentUsers).HasForeignKey(Function(d) d.DepartmentID).WillCascadeOnDelete(True)


        Me.Property(Function(s) s.CreatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.CreatedDate).IsRequired()

        ' ChatSessions carries no constraint; it is the count the repository uses to pick the
        ' least busy operator.
        Me.Property(Function(s) s.ChatSessions)

        Me.Property(Function(s) s.LastUpdatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.LastUpdatedDate).IsRequired()

        ' Map to the Table
        Me.ToTable("DepartmentUser")
    End Sub

End Class
#End Region
