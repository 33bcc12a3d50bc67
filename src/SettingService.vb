''' <summary>
''' Saves a setting in a new context per call: ID zero inserts, else all fields overwrite the stored
''' row; returns True when any row changed.
''' </summary>
Public Class SettingService
    Implements ISettingService

    Public Function SaveSetting(ByVal setting As Setting) As Boolean Implements ISettingService.SaveSetting
        Using _db As New LiveSupportEntities
            If setting.SettingID = 0 Then
                _db.Settings.Add(setting)
            Else
                _db.Entry(setting).State = Data.Entity.EntityState.Modified
            End If
            Return (_db.SaveChanges() <> 0)
        End Using
    End Function
End Class
