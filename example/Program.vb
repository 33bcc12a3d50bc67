Imports System.Data.Entity
Imports System.IO
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Plays the web site's part: the host's configuration and request, then the calls a site's pages make.
''' </summary>
Module Program
    ''' <summary>
    ''' The configuration is set before any context is created, and the site paths and HttpContext
    ''' before Initialize or the repository touch the database.
    ''' </summary>
    Function Main() As Integer
        ' The host: the stand-in registered with Entity Framework, a request over a site folder.
        DbConfiguration.SetConfiguration(New SqlCeConfiguration)
        Dim site = Path.Combine(Path.GetTempPath(), "LiveSupportExample")
        ' App_Data comes first, since the connection string DataTests checks points into App_Data
        ' under the site's folder; CreateDirectory does nothing if it already exists.
        Directory.CreateDirectory(Path.Combine(site, "App_Data"))
        ' SimpleWorkerRequest's three-argument constructor reads the app's physical and virtual
        ' paths from these two entries.
        AppDomain.CurrentDomain.SetData(".appPath", site)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", New StringWriter()))
        ' Call lets a method run on a New expression; per DataTests, Initialize creates the
        ' database or keeps an existing one.
        Call New InstallService().Initialize()

        Dim repository As New LiveSupportRepository
        Dim sales As New Department With {.DepartmentName = "Sales", .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        Dim support As New Department With {.DepartmentName = "Support", .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        ' Arguments run left to right, so the printed ID is the one Save just assigned.
        Console.WriteLine("Save Sales: {0} (ID {1})", sales.Save(), sales.DepartmentID)
        Console.WriteLine("Save Support: {0} (ID {1})", repository.SaveDepartment(support), support.DepartmentID)
        ' Alice starts at one chat and Bob at none, so FindFreeDepartmentUser(Sales) picks Bob.
        For Each op In {New DepartmentUser With {.DepartmentID = sales.DepartmentID, .UserKey = "alice", .DisplayName = "Alice", .ChatSessions = 1},
                        New DepartmentUser With {.DepartmentID = sales.DepartmentID, .UserKey = "bob", .DisplayName = "Bob"},
                        New DepartmentUser With {.DepartmentID = support.DepartmentID, .UserKey = "carol", .DisplayName = "Carol"}}
            ' The mapping requires both user keys; DataTests shows a department saved without its
            ' creator key throws.
            op.CreatedUserKey = "admin"
            op.LastUpdatedUserKey = "admin"
            Console.WriteLine("Save operator {0}: {1}", op.DisplayName, op.Save())
        Next
        Dim greeting As New Setting With {.Name = "Greeting", .Value = "Hello, how can we help?", .CreatedUserKey = "admin", .LastUpdatedUserKey = "admin"}
        Console.WriteLine("Save setting Greeting: {0}", greeting.Save())
        ' The first argument is the ID to leave out; 0 leaves out none, so the saved Sales gives
        ' True.
        Console.WriteLine("A second ""Sales"" refused, IsDepartmentAlreayExist(0, ""Sales""): {0}", repository.IsDepartmentAlreayExist(0, "Sales"))

        Dim free = repository.FindFreeDepartmentUser(sales.DepartmentID)
        Console.WriteLine("FindFreeDepartmentUser(Sales): {0}", free.DisplayName)
        ' Bob's count goes from 0 to 1, as the session listing shows.
        Console.WriteLine("UpdateDepartmentUserChatSession({0}, True): {1}", free.UserKey, repository.UpdateDepartmentUserChatSession(free.UserKey, True))
        Dim chat As New ChatSessions With {.CustomerKey = "customer-1", .OperatorKey = free.UserKey, .DepartmentID = sales.DepartmentID, .LastMessage = Now}
        Console.WriteLine("Save chat session: {0} (ID {1})", chat.Save(), chat.ChatSessionID)

        Console.WriteLine("GetAllDepartments:")
        For Each d In repository.GetAllDepartments()
            ' Rows are late-bound: Users is cast to IEnumerable and DisplayName resolved at run
            ' time, which needs Option Strict Off.
            Console.WriteLine("  {0}: {1}", d.DepartmentName, String.Join(", ", CType(d.Users, IEnumerable).Cast(Of Object).Select(Function(u) u.DisplayName)))
        Next
        Console.WriteLine("GetAllSettings:")
        For Each s In repository.GetAllSettings()
            Console.WriteLine("  {0} = {1}", s.Name, s.Value)
        Next
        Console.WriteLine("GetChatSessionList(customer-1):")
        For Each c In repository.GetChatSessionList("customer-1")
            Console.WriteLine("  session {0}: operator {1}, department {2}, operator's chats {3}", c.ChatSessionID, c.OperatorKey, c.DepartmentID, repository.FindDepartmentUser(c.OperatorKey).ChatSessions)
        Next

        Dim cache As ICacheManager = New MemoryCacheManager
        Dim load = Function()
                       Console.WriteLine("  (loaded from the database)")
                       Return repository.GetSetting("Greeting").Value
                   End Function
        ' Only the first pass misses and runs load, so the database line prints once.
        For i = 1 To 2
            Console.WriteLine("CacheExtensions.Get(setting.greeting): {0}", CacheExtensions.Get(cache, "setting.greeting", load))
        Next

        ' A new context finds the row SaveDepartment wrote, so both reach one database.
        Using db As New LiveSupportDbContext
            Console.WriteLine("LiveSupportDbContext, department {0}: {1}", support.DepartmentID, db.Set(Of Department).Find(support.DepartmentID).DepartmentName)
        End Using
        Return 0
    End Function
End Module
