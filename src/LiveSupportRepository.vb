''' <summary>
''' Stores and retrieves live-support departments, department users, settings and chat sessions.
''' Each read or delete opens its own short-lived LiveSupportEntities context, which is disposed
''' before the method returns. The Save methods hand persistence to the entity's own Save member.
''' Deletes remove rows through the context and report whether SaveChanges wrote any row. Query
''' results are materialized inside the Using block with ToList, FirstOrDefault or Include.
''' UpdateDepartmentUserChatSession and FindFreeDepartmentUser share each user's ChatSessions count:
''' one adjusts it, and the other picks the user with the lowest value.
''' </summary>
Public Class LiveSupportRepository
    Implements ILiveSupportRepository

    ''' <summary>
    ''' This and the next three Save methods pass straight through to the entity's Save member and
    ''' return its result unchanged.
    ''' </summary>
    Public Function SaveDepartment(department As Department) As Boolean Implements ILiveSupportRepository.SaveDepartment
        Return department.Save
    End Function

    Public Function SaveDepartmentUser(departmentUser As DepartmentUser) As Boolean Implements ILiveSupportRepository.SaveDepartmentUser
        Return departmentUser.Save
    End Function

    Public Function SaveSetting(setting As Setting) As Boolean Implements ILiveSupportRepository.SaveSetting
        Return setting.Save
    End Function

    Public Function SaveChatSession(chatSession As ChatSessions) As Boolean Implements ILiveSupportRepository.SaveChatSession
        Return chatSession.Save
    End Function

    Public Function UpdateDepartmentUserChatSession(userkey As String, incSessionCount As Boolean) As Boolean Implements ILiveSupportRepository.UpdateDepartmentUserChatSession
        ' When the key matches no user, this returns False and saves nothing; otherwise the count
        ' is changed on the loaded copy and written back through SaveDepartmentUser.
        Dim user As DepartmentUser = FindDepartmentUser(userkey)
        If user Is Nothing Then Return False

        If incSessionCount Then
            user.ChatSessions += 1
        Else
            user.ChatSessions -= 1
            ' The decrement is clamped, so an extra release cannot go negative: a user at 0 stays
            ' at 0, which keeps the ordering in FindFreeDepartmentUser meaningful.
            If user.ChatSessions < 0 Then user.ChatSessions = 0
        End If
        Return SaveDepartmentUser(user)

    End Function

    Public Function GetSetting(name As String) As Setting Implements ILiveSupportRepository.GetSetting
        Using db As New LiveSupportEntities
            ' Returns Nothing when no setting has this name; if names repeat, which row comes
            ' first is not fixed because there is no ordering.
            Return db.Settings.Where(Function(s) s.Name = name).FirstOrDefault
        End Using
    End Function

    Public Function FindDepartment(departmentID As Integer) As Department Implements ILiveSupportRepository.FindDepartment
        Using db As New LiveSupportEntities
            Return db.Departments.Where(Function(d) d.DepartmentID = departmentID).FirstOrDefault
        End Using
    End Function

    Public Function FindDepartmentUser(userkey As String) As DepartmentUser Implements ILiveSupportRepository.FindDepartmentUser
        Using db As New LiveSupportEntities
            Return db.DepartmentUsers.Where(Function(u) u.UserKey = userkey).FirstOrDefault
        End Using
    End Function

    Public Function FindFreeDepartmentUser(departmentID As Integer) As DepartmentUser
        Using db As New LiveSupportEntities
            ' Picks the least-loaded user in the department, with ties broken by the lowest
            ' DepartmentUserID. For example, counts 2 (ID 5), 0 (ID 9) and 0 (ID 3) give ID 3.
            ' Returns Nothing when the department has no users, and is not part of
            ' ILiveSupportRepository.
            Return (From d As DepartmentUser In db.DepartmentUsers Where d.DepartmentID = departmentID Order By d.ChatSessions, d.DepartmentUserID).FirstOrDefault
        End Using
    End Function

    Public Function FindChatSession(customerKey As String, operatorKey As String, departmentID As Integer) As ChatSessions Implements ILiveSupportRepository.FindChatSession
        Using db As New LiveSupportEntities
            Return db.ChatSessions.Where(Function(c) c.CustomerKey = customerKey And c.OperatorKey = operatorKey And c.DepartmentID = departmentID).FirstOrDefault
        End Using
    End Function

    Public Function IsDepartmentAlreayExist(departmentID As Integer, departmentName As String) As Boolean Implements ILiveSupportRepository.IsDepartmentAlreayExist
        Using db As New LiveSupportEntities
            ' True when a different department already uses this name. Excluding departmentID lets
            ' a department being renamed keep its own name without flagging itself.
            Return (From d As Department In db.Departments Where d.DepartmentName = departmentName And d.DepartmentID <> departmentID Select dn = d.DepartmentName).FirstOrDefault IsNot Nothing
        End Using
    End Function

    Public Function GetAllDepartments As Object Implements ILiveSupportRepository.GetAllDepartments
        Using db As New LiveSupportEntities
            ' ToList runs the query, including the nested user lists, before the context is
            ' disposed. Callers get a list of anonymous objects typed as Object, each with
            ' DepartmentName, DepartmentID and Users.
            Return (From d As Department In db.Departments Order By d.DepartmentName Select New With {.DepartmentName = d.DepartmentName, .DepartmentID = d.DepartmentID, .Users = (From u As DepartmentUser In d.DepartmentUsers Select New With {.UserKey = u.UserKey, .DisplayName = u.DisplayName})}).ToList
        End Using
    End Function

    Public Function GetAllSettings As Object Implements ILiveSupportRepository.GetAllSettings
        Using db As New LiveSupportEntities
            Return (From s In db.Settings Select New With {.Name = s.Name, .Value = s.Value}).ToList
        End Using
    End Function

    Public Function DeleteUsers(departmentID As Integer) As Boolean Implements ILiveSupportRepository.DeleteUsers
        Using db As New LiveSupportEntities
            ' The users are marked for removal in this context but are not written until
            ' SaveChanges at the end.
            Dim users = (From d As DepartmentUser In db.DepartmentUsers Where d.DepartmentID = departmentID Select d).ToList
            For Each user As DepartmentUser In users
                db.DepartmentUsers.Remove(user)
            Next
            ' DeleteChatSession uses its own context and commits at once, so sessions are gone
            ' before the user removals are saved. The result counts only this context: a
            ' department with no users returns False even if sessions were deleted.
            DeleteChatSession(departmentID)
            Return db.SaveChanges <> 0
        End Using
    End Function

    Public Function DeleteDepartment(departmentID As Integer) As Boolean Implements ILiveSupportRepository.DeleteDepartment
        Using db As New LiveSupportEntities
            Dim department = db.Departments.Where(Function(d) d.DepartmentID = departmentID).FirstOrDefault
            If department Is Nothing Then Return False
            db.Departments.Remove(department)
            ' As in DeleteUsers, sessions are committed through a separate context first, and the
            ' returned value reflects only the department removal.
            DeleteChatSession(departmentID)
            Return db.SaveChanges <> 0

        End Using
    End Function

    Public Function DeleteChatSession(departmentID As Integer) As Boolean Implements ILiveSupportRepository.DeleteChatSession
        Using db As New LiveSupportEntities
            Dim sessions = (From c As ChatSessions In db.ChatSessions Where c.DepartmentID = departmentID Select c).ToList
            For Each session As ChatSessions In sessions
                db.ChatSessions.Remove(session)
            Next
            ' Returns False when the department had no sessions to remove.
            Return db.SaveChanges <> 0

        End Using
    End Function
    Public Function DeleteChatSession(customerKey As String) As Boolean Implements ILiveSupportRepository.DeleteChatSession
        Using db As New LiveSupportEntities
            ' Removes only the first session found for this customer, although GetChatSessionList
            ' returns a list for one customer key.
            Dim chatSession = db.ChatSessions.Where(Function(c) c.CustomerKey = customerKey).FirstOrDefault
            If chatSession Is Nothing Then Return False
            db.ChatSessions.Remove(chatSession)
            Return db.SaveChanges <> 0

        End Using
    End Function

    Public Function GetDepartment(departmentID As Integer) As Object Implements ILiveSupportRepository.GetDepartment
        Using db As New LiveSupportEntities
            ' Has the same shape as GetAllDepartments but for one department. Returns Nothing when
            ' the ID matches none, and the Order By has no effect on a single match.
            Return (From d As Department In db.Departments Order By d.DepartmentName Where d.DepartmentID = departmentID Select New With {.DepartmentName = d.DepartmentName, .DepartmentID = d.DepartmentID, .Users = (From u As DepartmentUser In d.DepartmentUsers Select New With {.UserKey = u.UserKey, .DisplayName = u.DisplayName})}).FirstOrDefault
        End Using
    End Function

    Public Function GetDepartmentList() As List(Of Department) Implements ILiveSupportRepository.GetDepartmentList
        Using db As New LiveSupportEntities
            ' Include eager-loads DepartmentUsers, so each returned Department already carries its
            ' users when the context is disposed.
            Return db.Departments.Include("DepartmentUsers").ToList
        End Using
    End Function

    Public Function GetChatSessionList(customerKey As String) As List(Of ChatSessions) Implements ILiveSupportRepository.GetChatSessionList
        Using db As New LiveSupportEntities
            Return db.ChatSessions.Where(Function(c) c.CustomerKey = customerKey).ToList

        End Using
    End Function

End Class
