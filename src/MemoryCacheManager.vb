Imports System.Runtime.Caching
Imports System.Text.RegularExpressions

''' <summary>
''' Represents a manager for caching between HTTP requests (long term caching)
''' </summary>
Public Class MemoryCacheManager
    Implements ICacheManager

    ''' <summary>
    ''' Gets the value associated with the specified key.
    ''' </summary>
    ''' <typeparam name="T">Type</typeparam>
    ''' <param name="key">The key of the value to get.</param>
    ''' <returns>The value associated with the specified key.</returns>
    Public Function [Get](Of T)(key As String) As T Implements ICacheManager.Get
        ' DirectCast throws if the stored item is not a T. A missing or expired key returns
        ' the default of T.
        Return DirectCast(Cache(key), T)
    End Function

    ''' <summary>
    ''' Adds the specified key and object to the cache.
    ''' </summary>
    ''' <param name="key">key</param>
    ''' <param name="data">Data</param>
    ''' <param name="cacheTime">Cache time</param>
    Public Sub [Set](key As String, data As Object, cacheTime As Integer) Implements ICacheManager.Set
        ' Nothing is never stored, so a loader that returns Nothing runs again on every
        ' lookup.
        If data Is Nothing Then
            Return
        End If

        Dim policy = New CacheItemPolicy()
        ' cacheTime is in minutes. With 60, the item expires one hour after this call, however
        ' often it is read.
        policy.AbsoluteExpiration = (DateTime.Now + TimeSpan.FromMinutes(cacheTime))
        ' Add does not overwrite. If the key is already cached, the old item and its expiry
        ' stay.
        Cache.Add(New CacheItem(key, data), policy)
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the value associated with the specified key is cached
    ''' </summary>
    ''' <param name="key">key</param>
    ''' <returns>Result</returns>
    Public Function IsSet(key As String) As Boolean Implements ICacheManager.IsSet
        ' Expired items count as absent.
        Return Cache.Contains(key)
    End Function

    ''' <summary>
    ''' Removes the value with the specified key from the cache
    ''' </summary>
    ''' <param name="key">/key</param>
    Public Sub Remove(key As String) Implements ICacheManager.Remove
        Cache.Remove(key)
    End Sub

    ''' <summary>
    ''' Removes items by pattern
    ''' </summary>
    ''' <param name="pattern">pattern</param>
    Public Sub RemoveByPattern(pattern As String) Implements ICacheManager.RemoveByPattern
        ' The pattern is a regular expression matched case-insensitively anywhere in the key.
        ' For example, "dept" also removes "DEPT.1" and "mydept".
        Dim regex = New Regex(pattern, RegexOptions.Singleline Or RegexOptions.Compiled Or RegexOptions.IgnoreCase)
        ' Keys are collected first so the cache is not changed while it is being enumerated.
        Dim keysToRemove = New List(Of String)()

        For Each item As KeyValuePair(Of String, Object) In Cache
            If regex.IsMatch(item.Key) Then
                keysToRemove.Add(item.Key)
            End If
        Next

        For Each key As String In keysToRemove
            Remove(key)
        Next
    End Sub

    ''' <summary>
    ''' Clear all cache data
    ''' </summary>
    Public Sub Clear() Implements ICacheManager.Clear
        For Each item As KeyValuePair(Of String, Object) In Cache
            Remove(item.Key)
        Next
    End Sub

    ''' <summary>
    ''' Gets the underlying memory cache.
    ''' </summary>
    ''' <returns>The default memory cache.</returns>
    Protected ReadOnly Property Cache() As ObjectCache
        Get
            ' Every instance shares the process-wide default cache. Keys from all instances
            ' therefore collide, and Clear empties the cache for all of them.
            Return MemoryCache.[Default]
        End Get
    End Property

End Class

Public Module CacheExtensions

    ''' <summary>
    ''' Get a cached item. If it's not in the cache yet, then load and cache it
    ''' </summary>
    ''' <typeparam name="T">Type</typeparam>
    ''' <param name="cacheManager">Cache manager</param>
    ''' <param name="key">Cache key</param>
    ''' <param name="acquire">Function to load item if it's not in the cache yet</param>
    ''' <returns>Cached item</returns>
    Public Function [Get](Of T)(cacheManager As ICacheManager, key As String, acquire As Func(Of T)) As T
        ' Items cached through this overload expire after 60 minutes.
        Return [Get](Of T)(cacheManager, key, 60, acquire)
    End Function

    ''' <summary>
    ''' Get a cached item. If it's not in the cache yet, then load and cache it
    ''' </summary>
    ''' <typeparam name="T">Type</typeparam>
    ''' <param name="cacheManager">Cache manager</param>
    ''' <param name="key">Cache key</param>
    ''' <param name="cacheTime">Cache time in minutes</param>
    ''' <param name="acquire">Function to load item if it's not in the cache yet</param>
    ''' <returns>Cached item</returns>
    Public Function [Get](Of T)(cacheManager As ICacheManager, key As String, cacheTime As Integer, acquire As Func(Of T)) As T
        ' The check and the load are separate steps with no lock. Two concurrent callers can
        ' both run acquire, and only the first value added stays cached.
        If cacheManager.IsSet(key) Then
            Return cacheManager.[Get](Of T)(key)
        Else
            Dim result = acquire()
            cacheManager.[Set](key, result, cacheTime)
            Return result
        End If
    End Function
End Module
