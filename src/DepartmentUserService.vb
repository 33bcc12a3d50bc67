''' <summary>
''' Persists a department user with one context per call; zero ID adds a row, nonzero ID marks all
''' properties modified for update, and True means SaveChanges wrote rows.
''' </summary>
Public Class DepartmentUserService
    Implements IDepartmentUserService


    Public Function SaveDepartmentUser(ByVal departmentUser As DepartmentUser) As Boolean Implements IDepartmentUserService.SaveDepartmentUser
        Using _db As New LiveSupportEntities
            If departmentUser.DepartmentUserID = 0 Then
                _db.DepartmentUsers.Add(departmentUser)
            Else
                _db.Entry(departmentUser).State = Data.Entity.EntityState.Modified
            End If
            Return (_db.SaveChanges() <> 0)
        End Using
    End Function
End Class
