' Mapping for the Setting table: SettingID is the key, and Name and the audit columns are
' required.
Imports System.Data.Entity.ModelConfiguration

Partial Public Class Setting
    Inherits BaseEntity

End Class

#Region "mapping"

Public Class SettingMap
    ' Primary Key
    Inherits EntityTypeConfiguration(Of LiveSupportEntity.Setting)


    Sub New()

        Me.HasKey(Function(s) s.SettingID)

        ' Properties
        Me.Property(Function(s) s.Name).HasMaxLength(100).IsRequired()
        ' Value is neither required nor length-limited, unlike Name, which is capped at 100
        ' characters.
        Me.Property(Function(s) s.Value).IsMaxLength()

        ' The BaseEntity constructor does not fill these user keys, so the caller must set them
        ' for a save to meet these rules.
        Me.Property(Function(s) s.CreatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.CreatedDate).IsRequired()

        Me.Property(Function(s) s.LastUpdatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.LastUpdatedDate).IsRequired()

        ' Map to the Table
        Me.ToTable("Setting")
    End Sub

End Class
#End Region
