''' <summary>
''' Saves a department in its own short-lived context: ID zero means insert, any other ID overwrites
''' every column of the stored row; True means rows changed.
''' </summary>
Public Class DepartmentService
    Implements IDepartmentService


    Public Function SaveDepartment(ByVal department As Department) As Boolean Implements IDepartmentService.SaveDepartment
        Using _db As New LiveSupportEntities
            If department.DepartmentID = 0 Then
                _db.Departments.Add(department)
            Else
                _db.Entry(department).State = Data.Entity.EntityState.Modified
            End If
            Return (_db.SaveChanges() <> 0)
        End Using
    End Function
End Class
