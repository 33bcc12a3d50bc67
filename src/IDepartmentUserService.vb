''' <summary>
''' Contract for saving a department user and reporting success as a Boolean.
''' </summary>
Public Interface IDepartmentUserService
    Function SaveDepartmentUser(ByVal departmentUser As DepartmentUser) As Boolean
End Interface
