''' <summary>
''' Contract for saving a department; the Boolean result reports whether it persisted.
''' </summary>
Public Interface IDepartmentService
    Function SaveDepartment(ByVal department As Department) As Boolean
End Interface
