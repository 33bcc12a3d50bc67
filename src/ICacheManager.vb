''' <summary>
''' Cache manager interface; MemoryCacheManager implements it and CacheExtensions.Get works through it.
''' </summary>
Public Interface ICacheManager
    Function [Get](Of T)(key As String) As T
    Sub [Set](key As String, data As Object, cacheTime As Integer)
    Function IsSet(key As String) As Boolean
    Sub Remove(key As String)
    Sub RemoveByPattern(pattern As String)
    Sub Clear()
End Interface
