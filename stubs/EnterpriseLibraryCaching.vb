' Stand-in for the Microsoft Enterprise Library Caching block, which no package registry serves.
' It holds only the members that CacheUtilsCdf and CacheUtilsCommon call: named in-memory cache
' managers whose items expire through the expirations they were added with.

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Caching

    Public Enum CacheItemPriority
        Normal
    End Enum

    ''' <summary>
    ''' Hands out one cache manager per name for the life of the process.
    ''' </summary>
    Public NotInheritable Class CacheFactory
        Private Shared ReadOnly Managers As New Dictionary(Of String, CacheManager)

        Private Sub New()
        End Sub

        Public Shared Function GetCacheManager(ByVal cacheManagerName As String) As CacheManager
            SyncLock Managers
                Dim manager As CacheManager = Nothing
                If Not Managers.TryGetValue(cacheManagerName, manager) Then
                    manager = New CacheManager()
                    Managers.Add(cacheManagerName, manager)
                End If
                Return manager
            End SyncLock
        End Function
    End Class

    Public Class CacheItem
        Private ReadOnly _value As Object
        Private ReadOnly _expirations As Expirations.ICacheItemExpiration()

        Public Sub New(ByVal value As Object, ByVal expirations As Expirations.ICacheItemExpiration())
            _value = value
            _expirations = If(expirations, New Expirations.ICacheItemExpiration() {})
        End Sub

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' True when any expiration the item was added with has expired.
        ''' </summary>
        Public Function HasExpired() As Boolean
            For Each expiration As Expirations.ICacheItemExpiration In _expirations
                If expiration IsNot Nothing AndAlso expiration.HasExpired() Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Public Class CacheManager
        Private ReadOnly _items As New Dictionary(Of String, CacheItem)

        ''' <summary>
        ''' The stored item, expired or not; Nothing for a key never added or removed since.
        ''' </summary>
        Public Function GetItem(ByVal key As String) As CacheItem
            SyncLock _items
                Dim item As CacheItem = Nothing
                _items.TryGetValue(key, item)
                Return item
            End SyncLock
        End Function

        ''' <summary>
        ''' Stores the value under the key, replacing any entry already there.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByVal value As Object, ByVal scavengingPriority As CacheItemPriority,
                       ByVal refreshAction As Object, ByVal ParamArray expirations As Expirations.ICacheItemExpiration())
            SyncLock _items
                _items(key) = New CacheItem(value, expirations)
            End SyncLock
        End Sub

        Public Sub Remove(ByVal key As String)
            SyncLock _items
                _items.Remove(key)
            End SyncLock
        End Sub

        Public Sub Flush()
            SyncLock _items
                _items.Clear()
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

    Public Interface ICacheItemExpiration
        Function HasExpired() As Boolean
    End Interface

    ''' <summary>
    ''' Expires once the file's last write time differs from the one seen when this was made, or
    ''' the file is gone.
    ''' </summary>
    Public Class FileDependency
        Implements ICacheItemExpiration

        Private ReadOnly _path As String
        Private ReadOnly _lastWriteTime As Date

        Public Sub New(ByVal fullFileName As String)
            _path = IO.Path.GetFullPath(fullFileName)
            _lastWriteTime = IO.File.GetLastWriteTimeUtc(_path)
        End Sub

        Public Function HasExpired() As Boolean Implements ICacheItemExpiration.HasExpired
            Return Not IO.File.Exists(_path) OrElse IO.File.GetLastWriteTimeUtc(_path) <> _lastWriteTime
        End Function
    End Class

End Namespace
