''' <summary>
''' Declares the storage contract for departments, department users, settings and chat sessions,
''' grouped into save, existence-check, delete and retrieve operations. Writes, checks and deletes
''' report their outcome as a Boolean, while lookups return an entity or a list; the contract fixes
''' no call order or shared state.
''' </summary>
Public Interface ILiveSupportRepository

#Region " InsertUpdate "
    Function SaveDepartment(ByVal department As Department) As Boolean
    Function SaveDepartmentUser(ByVal departmentUser As DepartmentUser) As Boolean
    Function SaveSetting(ByVal setting As Setting) As Boolean
    Function SaveChatSession(ByVal chatSession As ChatSessions) As Boolean

    ''' <summary>
    ''' The user is addressed by the same string key that FindDepartmentUser takes.
    ''' </summary>
    Function UpdateDepartmentUserChatSession(ByVal userkey As String, ByVal incSessionCount As Boolean) As Boolean

#End Region

#Region " Check "
    ''' <summary>
    ''' Both the ID and the name are passed; how they combine in the match is left to the
    ''' implementation.
    ''' </summary>
    Function IsDepartmentAlreayExist(ByVal departmentID As Integer, ByVal name As String) As Boolean
#End Region

#Region " Delete "
    Function DeleteUsers(ByVal departmentID As Integer) As Boolean

    Function DeleteDepartment(ByVal departmentID As Integer) As Boolean

    ''' <summary>
    ''' Overloads are picked by argument type. A numeric string still calls the customerKey version.
    ''' </summary>
    Function DeleteChatSession(ByVal departmentID As Integer) As Boolean
    Function DeleteChatSession(ByVal customerKey As String) As Boolean
#End Region

#Region " Retrieve "
    ''' <summary>
    ''' With no As clause these three return Object, so callers must cast the result.
    ''' </summary>
    Function GetDepartment(ByVal departmentID As Integer)
    Function GetAllDepartments()
    ''' <summary>
    ''' Typed alternative to GetAllDepartments, which returns Object.
    ''' </summary>
    Function GetDepartmentList() As List(Of Department)

    Function GetAllSettings()
    Function GetSetting(ByVal name As String) As Setting

    Function GetChatSessionList(ByVal customerKey As String) As List(Of ChatSessions)

    Function FindDepartment(ByVal departmentID As Integer) As Department
    Function FindDepartmentUser(ByVal userkey As String) As DepartmentUser
    ''' <summary>
    ''' Needs customer, operator and department together, whereas GetChatSessionList and the string
    ''' DeleteChatSession take only the customer key.
    ''' </summary>
    Function FindChatSession(ByVal customerKey As String, ByVal operatorKey As String, ByVal departmentID As Integer) As ChatSessions

#End Region

End Interface
