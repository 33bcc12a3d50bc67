' A named configuration value that inherits the audit fields and the constructor-set dates from
' BaseEntity. SettingID, Name and Value are plain field-backed properties with no checks. Save
' passes the setting to the service returned by Settingservice. That getter creates a
' SettingService the first time it is read and keeps it, unless another ISettingService was
' assigned earlier.
Partial Public Class Setting
    Inherits BaseEntity

#Region " Properties "
    Private _SettingID As Integer
    Public Property SettingID() As Integer
        Get
            Return _SettingID
        End Get
        Set(ByVal value As Integer)
            _SettingID = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
#End Region

#Region " Service "
    Private _SettingService As ISettingService
    Public Property Settingservice() As ISettingService
        Get
            If _SettingService Is Nothing Then
                _SettingService = New SettingService
            End If
            Return _SettingService
        End Get
        Set(ByVal value As ISettingService)
            _SettingService = value
        End Set
    End Property
#End Region

#Region " Methods "
    Public Function Save() As Boolean
        Return Me.Settingservice.SaveSetting(Me)
    End Function
#End Region

End Class
