''' <summary>
''' Contract for saving a setting and returning a Boolean success flag.
''' </summary>
Public Interface ISettingService
    Function SaveSetting(ByVal setting As Setting) As Boolean
End Interface
