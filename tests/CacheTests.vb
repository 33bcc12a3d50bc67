''' <summary>
''' Checks the cache contract through ICacheManager with a MemoryCacheManager behind it, and the
''' loader helper CacheExtensions.Get. Values set with a cache time are read back, and Remove,
''' RemoveByPattern and Clear make IsSet false for what they drop while other keys stay. Get calls
''' its loader only on a miss and keeps a result that is not Nothing.
''' </summary>
Public Class CacheTests
    Private ReadOnly _cache As ICacheManager = New MemoryCacheManager

    <Fact>
    Public Sub SetValueIsGotBackUntilRemovedOrCleared()
        _cache.Set("cache.a", "one", 60)
        _cache.Set("cache.b", 2, 60)
        Assert.Equal("one", _cache.Get(Of String)("cache.a"))
        Assert.Equal(2, _cache.Get(Of Integer)("cache.b"))

        _cache.Remove("cache.a")
        Assert.False(_cache.IsSet("cache.a"))
        Assert.True(_cache.IsSet("cache.b"))

        _cache.Clear()
        Assert.False(_cache.IsSet("cache.b"))
    End Sub

    <Fact>
    Public Sub RemoveByPatternDropsMatchingKeysWhateverTheirCase()
        _cache.Set("DEPT.1", 1, 60)
        _cache.Set("mydept", 2, 60)
        _cache.Set("setting.1", 3, 60)

        ' The pattern is found anywhere in a key and case is ignored: "DEPT.1" and "mydept" go,
        ' "setting.1" stays.
        _cache.RemoveByPattern("dept")

        Assert.False(_cache.IsSet("DEPT.1"))
        Assert.False(_cache.IsSet("mydept"))
        Assert.True(_cache.IsSet("setting.1"))
    End Sub

    <Fact>
    Public Sub GetRunsTheLoaderOnceAndDoesNotCacheNothing()
        Dim calls = 0
        Dim load = Function()
                       calls += 1
                       Return "loaded"
                   End Function
        Assert.Equal("loaded", CacheExtensions.Get(_cache, "cache.load", load))
        Assert.Equal("loaded", CacheExtensions.Get(_cache, "cache.load", load))
        Assert.Equal(1, calls)

        Dim nothingCalls = 0
        Dim loadNothing = Function() As String
                              nothingCalls += 1
                              Return Nothing
                          End Function
        ' A Nothing result is not stored, so each of the two Gets calls the loader, giving 2.
        Assert.Null(CacheExtensions.Get(_cache, "cache.nothing", loadNothing))
        Assert.Null(CacheExtensions.Get(_cache, "cache.nothing", loadNothing))
        Assert.Equal(2, nothingCalls)
    End Sub
End Class
