' Describes a user's membership in a department and inherits the shared audit fields from
' BaseEntity. Each property is a plain field-backed accessor with no validation. The fields hold
' an integer key, the department's ID together with an optional Department object, a user key, a
' display name, and an integer count named ChatSessions. DepartmentID and the Department reference
' are set separately, so nothing here keeps them in agreement. Save passes the instance to the
' service returned by DepartmentUserservice. That getter creates a DepartmentUserService on first
' access and keeps it, unless another IDepartmentUserService was assigned through the setter
' beforehand.
Partial Public Class DepartmentUser
    Inherits BaseEntity

#Region " Properties "
    Private _DepartmentUserID As Integer
    Public Property DepartmentUserID() As Integer
        Get
            Return _DepartmentUserID
        End Get
        Set(ByVal value As Integer)
            _DepartmentUserID = value
        End Set
    End Property

    Private _DepartmentID As Integer
    Public Property DepartmentID() As Integer
        Get
            Return _DepartmentID
        End Get
        Set(ByVal value As Integer)
            _DepartmentID = value
        End Set
    End Property
    Private _UserKey As String
    Public Property UserKey() As String
        Get
            Return _UserKey
        End Get
        Set(ByVal value As String)
            _UserKey = value
        End Set
    End Property

    Private _DisplayName As String
    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal value As String)
            _DisplayName = value
        End Set
    End Property

    Private _Department As Department
    Public Property Department() As Department
        Get
            Return _Department
        End Get
        Set(ByVal value As Department)
            _Department = value
        End Set
    End Property

    Private _ChatSessions As Integer
    Public Property ChatSessions() As Integer
        Get
            Return _ChatSessions
        End Get
        Set(ByVal value As Integer)
            _ChatSessions = value
        End Set
    End Property

#End Region

#Region " Service "
    Private _DepartmentUserService As IDepartmentUserService
    Public Property DepartmentUserservice() As IDepartmentUserService
        Get
            If _DepartmentUserService Is Nothing Then
                _DepartmentUserService = New DepartmentUserService
            End If
            Return _DepartmentUserService
        End Get
        Set(ByVal value As IDepartmentUserService)
            _DepartmentUserService = value
        End Set
    End Property
#End Region

#Region " Methods "

    Public Function Save() As Boolean
        Return Me.DepartmentUserservice.SaveDepartmentUser(Me)
    End Function

#End Region

End Class
