Imports System.Data.Entity.Validation

''' <summary>
''' Each test saves its own rows with a GUID suffix on names and keys, so leftovers from other tests
''' or earlier runs in the same database cannot match its queries.
''' </summary>
Public Class DataTests
    Private ReadOnly _repository As New LiveSupportRepository

    ''' <summary>
    ''' xUnit builds a new instance per test, so Site.Open sets the site paths and HttpContext on
    ''' the thread each test starts on.
    ''' </summary>
    Public Sub New()
        Site.Open()
    End Sub

    ''' <summary>
    ''' The three helpers save through the entity's own Save, assert it succeeded, and return the
    ''' entity with its generated ID filled in.
    ''' </summary>
    Private Shared Function NewDepartment(name As String) As Department
        ' The "N" format gives 32 hex digits without hyphens, so "Sales" becomes a 37-character
        ' name.
        Dim department As New Department With {.DepartmentName = name & Guid.NewGuid().ToString("N"), .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        Assert.True(department.Save())
        Return department
    End Function

    ''' <summary>
    ''' chatSessions seeds the operator's load, which the routing test uses to decide who is least
    ''' busy.
    ''' </summary>
    Private Shared Function NewOperator(department As Department, name As String, Optional chatSessions As Integer = 0) As DepartmentUser
        Dim user As New DepartmentUser With {.DepartmentID = department.DepartmentID, .UserKey = name & Guid.NewGuid().ToString("N"), .DisplayName = name,
            .ChatSessions = chatSessions, .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        Assert.True(user.Save())
        Return user
    End Function

    Private Shared Function NewChat(department As Department, customerKey As String, operatorKey As String) As ChatSessions
        Dim chat As New ChatSessions With {.CustomerKey = customerKey, .OperatorKey = operatorKey, .DepartmentID = department.DepartmentID, .LastMessage = Now}
        Assert.True(chat.Save())
        Return chat
    End Function

    <Fact>
    Public Sub InitializeCreatesTheDatabaseAndKeepsAnExistingOne()
        Dim install As New InstallService
        install.Initialize()
        Dim department = NewDepartment("Install")

        ' A second Initialize must leave existing rows in place, which the lookup below confirms.
        install.Initialize()

        Assert.Equal(department.DepartmentName, _repository.FindDepartment(department.DepartmentID).DepartmentName)

        ' Moving the request into a subfolder shows the connection string still names the file in
        ' the site's App_Data; the = and ; around it make the path a whole value in the string.
        System.Web.HttpContext.Current.RewritePath("~/Pages/Chat.aspx")
        Assert.Contains("=" & IO.Path.Combine(Site.Folder, "App_Data\LiveSupport.sdf") & ";", ModCommon.CreateDbConnection().ConnectionString)
    End Sub

    <Fact>
    Public Sub DepartmentsAreInsertedUpdatedAndCheckedForDuplicateNames()
        Dim department = NewDepartment("Sales")
        Dim other = NewDepartment("Support")
        Assert.NotEqual(0, department.DepartmentID)

        department.DepartmentName = "Renamed" & department.DepartmentID
        Assert.True(_repository.SaveDepartment(department))

        Assert.Equal(department.DepartmentName, _repository.FindDepartment(department.DepartmentID).DepartmentName)
        ' The first argument is the department to leave out: another department's ID finds the
        ' name, and the department's own ID does not.
        Assert.True(_repository.IsDepartmentAlreayExist(other.DepartmentID, department.DepartmentName))
        Assert.False(_repository.IsDepartmentAlreayExist(department.DepartmentID, department.DepartmentName))
    End Sub

    <Fact>
    Public Sub DepartmentsAreReadWithTheirOperators()
        ' ReadB is saved first and gets the lower ID, yet ReadA must come first, so
        ' GetAllDepartments orders by name, decided at the fifth letter.
        Dim second = NewDepartment("ReadB")
        Dim first = NewDepartment("ReadA")
        Dim user = NewOperator(first, "Ann")

        Dim found = _repository.GetDepartment(first.DepartmentID)
        Assert.Equal(first.DepartmentName, found.DepartmentName)
        ' Users is read late-bound; Single fails unless Ann is the only operator.
        Assert.Equal(user.UserKey, CType(found.Users, IEnumerable).Cast(Of Object).Single().UserKey)

        Dim rows = CType(_repository.GetAllDepartments(), IEnumerable).Cast(Of Object).ToList
        Dim names = rows.Select(Function(r) CStr(r.DepartmentName)).ToList
        Assert.True(names.IndexOf(first.DepartmentName) < names.IndexOf(second.DepartmentName))
        Assert.Equal("Ann", CType(rows.Single(Function(r) r.DepartmentID = first.DepartmentID).Users, IEnumerable).Cast(Of Object).Single().DisplayName)

        ' GetDepartmentList returns typed departments whose DepartmentUsers hold the saved
        ' operator.
        Dim loaded = _repository.GetDepartmentList().Single(Function(d) d.DepartmentID = first.DepartmentID)
        Assert.Equal(user.DepartmentUserID, loaded.DepartmentUsers.Single().DepartmentUserID)
    End Sub

    <Fact>
    Public Sub DeletingADepartmentOrItsOperatorsTakesTheirChatSessions()
        Dim department = NewDepartment("Delete")
        Dim user = NewOperator(department, "Bob")
        NewChat(department, "deleted-customer", user.UserKey)
        Dim kept = NewDepartment("Keep")
        Dim keptUser = NewOperator(kept, "Cid")
        NewChat(kept, "kept-customer", keptUser.UserKey)

        ' DeleteUsers removes the department's operators and their chat sessions but keeps the
        ' department itself.
        Assert.True(_repository.DeleteUsers(kept.DepartmentID))
        Assert.NotNull(_repository.FindDepartment(kept.DepartmentID))
        Assert.Null(_repository.FindDepartmentUser(keptUser.UserKey))
        Assert.Null(_repository.FindChatSession("kept-customer", keptUser.UserKey, kept.DepartmentID))

        ' Deleting the department takes its operators and chats as well; a second delete finds
        ' nothing and returns False.
        Assert.True(_repository.DeleteDepartment(department.DepartmentID))
        Assert.Null(_repository.FindDepartment(department.DepartmentID))
        Assert.Null(_repository.FindDepartmentUser(user.UserKey))
        Assert.Null(_repository.FindChatSession("deleted-customer", user.UserKey, department.DepartmentID))
        Assert.False(_repository.DeleteDepartment(department.DepartmentID))
    End Sub

    <Fact>
    Public Sub OperatorsAreSavedAndFoundByKey()
        Dim department = NewDepartment("Operators")
        Dim user = NewOperator(department, "Dee")

        user.DisplayName = "Dee Dee"
        ' The save updates the existing row: the lookup by key returns the same ID with the new
        ' name.
        Assert.True(_repository.SaveDepartmentUser(user))

        Dim found = _repository.FindDepartmentUser(user.UserKey)
        Assert.Equal(user.DepartmentUserID, found.DepartmentUserID)
        Assert.Equal("Dee Dee", found.DisplayName)
    End Sub

    <Fact>
    Public Sub ChatsGoToTheLeastBusyOperatorAndAreCounted()
        Dim department = NewDepartment("Routing")
        ' With no operators the search returns Nothing.
        Assert.Null(_repository.FindFreeDepartmentUser(department.DepartmentID))
        Dim busy = NewOperator(department, "Busy", 2)
        Dim first = NewOperator(department, "First", 1)
        Dim second = NewOperator(department, "Second", 1)

        ' Busy has 2 and First and Second 1 each; the tie goes to First, saved earlier. Raising
        ' First to 2 then leaves Second least busy.
        Assert.Equal(first.DepartmentUserID, _repository.FindFreeDepartmentUser(department.DepartmentID).DepartmentUserID)

        Assert.True(_repository.UpdateDepartmentUserChatSession(first.UserKey, True))
        Assert.Equal(second.DepartmentUserID, _repository.FindFreeDepartmentUser(department.DepartmentID).DepartmentUserID)
        Assert.Equal(2, _repository.FindDepartmentUser(first.UserKey).ChatSessions)

        ' Second starts at 1: the first decrement gives 0, the second still leaves 0 and returns
        ' True, so the count does not go negative.
        Assert.True(_repository.UpdateDepartmentUserChatSession(second.UserKey, False))
        Assert.True(_repository.UpdateDepartmentUserChatSession(second.UserKey, False))
        Assert.Equal(0, _repository.FindDepartmentUser(second.UserKey).ChatSessions)
        ' An unknown key changes nothing and returns False.
        Assert.False(_repository.UpdateDepartmentUserChatSession("no-such-operator", True))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndRead()
        Dim name = "Greeting" & Guid.NewGuid().ToString("N")
        Dim setting As New Setting With {.Name = name, .Value = "Hello", .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        Assert.True(setting.Save())
        setting.Value = "Welcome"
        ' Setting.Save inserts and SaveSetting updates the same row, so both reads see Welcome.
        Assert.True(_repository.SaveSetting(setting))

        Assert.Equal("Welcome", _repository.GetSetting(name).Value)
        Assert.Equal("Welcome", CType(_repository.GetAllSettings(), IEnumerable).Cast(Of Object).Single(Function(s) s.Name = name).Value)
    End Sub

    <Fact>
    Public Sub ChatSessionsAreSavedFoundAndDeleted()
        Dim department = NewDepartment("Chats")
        Dim customer = "customer" & Guid.NewGuid().ToString("N")
        Dim chat = NewChat(department, customer, "op1")
        chat.OperatorKey = "op2"
        Assert.True(_repository.SaveChatSession(chat))

        ' A session matches only when customer, operator and department all agree, so the old
        ' operator or the next department ID finds nothing.
        Assert.Equal(chat.ChatSessionID, _repository.FindChatSession(customer, "op2", department.DepartmentID).ChatSessionID)
        Assert.Null(_repository.FindChatSession(customer, "op1", department.DepartmentID))
        Assert.Null(_repository.FindChatSession(customer, "op2", department.DepartmentID + 1))
        Assert.Equal(chat.ChatSessionID, _repository.GetChatSessionList(customer).Single().ChatSessionID)

        ' DeleteChatSession is called with a customer key here and with a department ID below;
        ' each returns True when it removed a session and False when none was left.
        Assert.True(_repository.DeleteChatSession(customer))
        Assert.Empty(_repository.GetChatSessionList(customer))
        Assert.False(_repository.DeleteChatSession(customer))

        NewChat(department, customer, "op3")
        Assert.True(_repository.DeleteChatSession(department.DepartmentID))
        Assert.Empty(_repository.GetChatSessionList(customer))
        Assert.False(_repository.DeleteChatSession(department.DepartmentID))
    End Sub

    <Fact>
    Public Sub ADepartmentWithoutItsCreatorIsRefused()
        Dim name = "NoCreator" & Guid.NewGuid().ToString("N")
        Dim department As New Department With {.DepartmentName = name, .LastUpdatedUserKey = "admin"}

        ' Without CreatedUserKey the save throws a validation exception, and no row is left to
        ' find by name.
        Assert.Throws(Of DbEntityValidationException)(Function() department.Save())

        Assert.False(_repository.IsDepartmentAlreayExist(0, name))
    End Sub

    <Fact>
    Public Sub TheNamedContextReadsBackWhatItWrote()
        Dim name = "Named" & Guid.NewGuid().ToString("N")
        ' Two separate contexts: the second reads what the first committed, so the rows outlive a
        ' single context.
        Using db As New LiveSupportDbContext
            db.Set(Of Department).Add(New Department With {.DepartmentName = name, .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"})
            Assert.Equal(1, db.SaveChanges())
        End Using
        Using db As New LiveSupportDbContext
            Assert.Equal(name, db.Set(Of Department).Single(Function(d) d.DepartmentName = name).DepartmentName)
        End Using
    End Sub
End Class
