''' <summary>
''' Contract for saving a chat session and reporting success as a Boolean.
''' </summary>
Public Interface IChatSessionsService
    Function SaveChatSession(ByVal chatSession As ChatSessions) As Boolean

End Interface
