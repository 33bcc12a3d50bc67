''' <summary>
''' Shared audit fields; the constructor sets both dates to the current local time, but leaves both
''' user keys unset.
''' </summary>
Public Class BaseEntity

    Public Property CreatedUserKey As String
    Public Sub New()
        CreatedDate = Now()
        LastUpdatedDate = Now()
    End Sub
    Public Property CreatedDate As Date
    Public Property LastUpdatedUserKey As String
    Public Property LastUpdatedDate As Date
End Class
