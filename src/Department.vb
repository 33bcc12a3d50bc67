' Defines a department record with audit fields and its Entity Framework mapping to the Department
' table. A department saves itself through a department service, which is created on first use.
' DepartmentMap caps every string at 100 characters and makes all columns required, including the
' inherited audit columns.
Imports System.Data.Entity.ModelConfiguration

Public Class Department
    Inherits BaseEntity

    Public Property DepartmentID As Integer

    Public Property DepartmentName As String

#Region "references"
    ''' <summary>
    ''' This navigation collection links a department to its memberships; no mapping for it is
    ''' configured here.
    ''' </summary>
    Public Property DepartmentUsers As ICollection(Of DepartmentUser)
#End Region

#Region "services"

    Private _DepartmentService As IDepartmentService

    Public Property Departmentservice() As IDepartmentService
        Get
            ' If a different IDepartmentService is assigned before the first read, it replaces the
            ' default; otherwise the first read, including the one inside Save, creates a
            ' DepartmentService and reuses it afterwards.
            If _DepartmentService Is Nothing Then
                _DepartmentService = New DepartmentService
            End If
            Return _DepartmentService
        End Get
        Set(value As IDepartmentService)
            _DepartmentService = value
        End Set
    End Property


    Public Function Save() As Boolean
        Return Departmentservice.SaveDepartment(Me)
    End Function
#End Region

End Class


#Region "mapping"

Public Class DepartmentMap
    ' Primary Key
    Inherits EntityTypeConfiguration(Of LiveSupportEntity.Department)


    Sub New()

        Me.HasKey(Function(s) s.DepartmentID)

        ' Properties
        Me.Property(Function(s) s.DepartmentName).HasMaxLength(100).IsRequired()

        ' The BaseEntity constructor fills both dates but not the user keys, so CreatedUserKey and
        ' LastUpdatedUserKey must be set before saving to meet these required rules.
        Me.Property(Function(s) s.CreatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.CreatedDate).IsRequired()

        Me.Property(Function(s) s.LastUpdatedUserKey).HasMaxLength(100).IsRequired()

        Me.Property(Function(s) s.LastUpdatedDate).IsRequired()

        ' Map to the Table
        Me.ToTable("Department")
    End Sub

End Class
#End Region
