''' <summary>
''' Inserts a chat session when its ID is zero, else attaches it as fully modified; a fresh context
''' saves it, returning True if any row changed.
''' </summary>
Public Class ChatSessionsService
    Implements IChatSessionsService


    Public Function SaveChatSession(ByVal chatSession As ChatSessions) As Boolean Implements IChatSessionsService.SaveChatSession
        Using _db As New LiveSupportEntities
            If chatSession.ChatSessionID = 0 Then
                _db.ChatSessions.Add(chatSession)
            Else
                _db.Entry(chatSession).State = Data.Entity.EntityState.Modified
            End If
            Return (_db.SaveChanges() <> 0)
        End Using
    End Function
End Class
