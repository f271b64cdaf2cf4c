Imports GalvaVik.Designer.Cdf
Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

Namespace Global.GalvaVik.Designer
    ''' --------------------------------------------------------------------------------
    ''' CacheUtils
    ''' 
    ''' <summary>
    ''' Assists in utilizing the Enterprise Library Caching classes
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public NotInheritable Class CacheUtilsCdf
        ''' <summary>
        ''' Created on first use by the CM property, not by a shared constructor, so the
        ''' configuration is only read when a definition is first requested.
        ''' </summary>
        Private Shared _CM As CacheManager  'The cache manager object
        Private Shared ReadOnly Lock As New Object  'For locking during changes to the cache collection

        Private Sub New()
            'Deliberately empty
        End Sub
        ''' --------------------------------------------------------------------------------
        ''' CM
        ''' 
        ''' <summary>
        ''' Creates the caching object.
        ''' </summary>
        ''' <value>CacheManager object from the Ent. Library</value>
        ''' --------------------------------------------------------------------------------
        Private Shared ReadOnly Property CM() As CacheManager
            Get
                ' CacheFactory looks the manager up by name in the application configuration, so
                ' this name must match a configured cache manager entry.
                If IsNothing(_CM) Then
                    _CM = CacheFactory.GetCacheManager("Component Definition Object")
                End If
                Return _CM
            End Get
        End Property
        ''' --------------------------------------------------------------------------------
        ''' GetItem
        ''' 
        ''' <summary>
        ''' Retrieves a cache item
        ''' </summary>
        ''' <param name="bCheckExpirations">If CheckExpiration is true and the item is expired, returns nothing</param>
        ''' <returns>A cache item</returns>
        ''' --------------------------------------------------------------------------------
        Private Shared Function GetItem(ByVal key As String, ByVal bCheckExpirations As Boolean) As CacheItem
            ' The cache returns Nothing for an unknown key. When bCheckExpirations is False an
            ' expired item is still returned, and RemoveItem relies on that.
            Dim citem As CacheItem = CM.GetItem(key)
            If bCheckExpirations AndAlso IsHasExpired(citem) Then
                Return Nothing
            End If
            Return citem
        End Function
        ''' --------------------------------------------------------------------------------
        ''' GetData
        ''' 
        ''' <summary>
        ''' Retrieves just the data portion of a cache item.
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Private Shared Function GetData(ByVal key As String, ByVal bCheckExpirations As Boolean) As Object
            Dim citem As CacheItem
            Dim obj As Object

            ' An expired entry is removed here so the next call misses cleanly and rebuilds from
            ' the file. A failing Remove is ignored because the caller gets Nothing and reloads
            ' either way.
            citem = CM.GetItem(key)

            If bCheckExpirations AndAlso IsHasExpired(citem) Then
                Try
                    CM.Remove(key)
                Catch ex As Exception
                    'Do nothing
                End Try
                Return Nothing
            Else
                If IsNothing(citem) Then
                    obj = Nothing
                Else
                    obj = citem.Value
                End If
                Return obj
            End If
        End Function
        ''' --------------------------------------------------------------------------------
        ''' RemoveItem
        ''' 
        ''' <summary>
        ''' Does a remove of a given cache item if it exists
        ''' </summary>
        ''' <returns>True if cache item existed, false if it didn't exist.</returns>
        ''' --------------------------------------------------------------------------------
        Private Shared Function RemoveItem(ByVal key As String) As Boolean
            ' Expirations are not checked here, so an entry whose file has changed still counts as
            ' present and is removed.
            If Not IsNothing(GetItem(key, False)) Then
                CM.Remove(key)
                Return True
            Else
                Return False
            End If
        End Function
        ''' --------------------------------------------------------------------------------
        ''' IsHasExpired
        ''' 
        ''' <summary>
        ''' Does not check the file dependency helper. If that exists, there's no more to
        ''' be done except to check the returned item to see if it's null and if parts
        ''' like the static xml file are expired. If the parts are expired, removes the
        ''' entire cache item for a consistent view.
        ''' </summary>
        ''' <param name="citem">A cache item to check. Will work off the ExpirationPollingDate</param>
        ''' <returns>True if expired. False for anything such as nothing, not expired, etc.</returns>
        ''' --------------------------------------------------------------------------------
        Private Shared Function IsHasExpired(ByVal citem As CacheItem) As Boolean
            ' Nothing reports as not expired, so callers must test for Nothing themselves to tell
            ' a miss from a live entry.
            If IsNothing(citem) Then
                Return False
            End If
            ' HasExpired evaluates the expirations the item was added with. For component
            ' definitions that is only the FileDependency from AddCacheItem.
            If citem.HasExpired() Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Creates a unique key indexed on each file. 
        ''' 
        ''' Since the FileDependency class cannot distinquish two different files with 
        ''' the same name, we need to specify a unique key for each to be cached.
        ''' 
        ''' To process unique keys when there is variance in case depending upon the OS 
        ''' (for example different drives in windows having different case).
        ''' </summary>
        ''' <param name="filePath">Full path to file to be used in key. Should be resolved</param>
        ''' <returns>Returns a unique key for cache indexing</returns>
        Private Shared Function CreateKeyForComponentDefinition(ByVal filePath As String) As String
            ' Lowercasing makes paths that differ only in case share one entry, e.g.
            ' "C:\Cdf\Orders.xml" becomes "ComponentDefinition:c:\cdf\orders.xml". The path is not
            ' resolved here, so a relative path and its full form give two different keys.
            Return "ComponentDefinition:" & BaseClasses.Utils.StringUtils.InvariantLCase(filePath)
        End Function
        ''' <summary>
        ''' Returns the component definition
        ''' </summary>
        ''' <param name="key">Key index to the cache</param>
        ''' <returns>A component definition. Nothing indicates a not cached component definition.</returns>
        Private Shared Function GetCachedComponentDefinition(ByVal key As String) As Cdf.ComponentDefinition
            ' A miss and an expired entry both arrive as Nothing and pass through the cast
            ' unchanged.
            Return CType(GetData(key, True), Cdf.ComponentDefinition)
        End Function
        ''' <summary>
        ''' Adds the items into the cache
        ''' </summary>
        ''' <param name="key">Unique cache key path to the file</param>
        ''' <param name="item">A component definition object to be added into the cache</param>
        ''' <param name="filePath">Full physical path to the file. Does NOT handle absolute or relative urls currently</param>
        ''' <remarks>Currently cache partially. The file item / virtual path can be moved into a separate cache area.</remarks>
        Private Shared Sub AddCacheItem(ByVal key As String, ByVal item As Cdf.ComponentDefinition, ByVal filePath As String)
            ' The dependency is given an absolute path. A relative one is resolved against the
            ' process's current directory.
            filePath = IO.Path.GetFullPath(filePath)
            'resolves the path to the file

            Dim fileDep As FileDependency
            fileDep = New FileDependency(filePath)
            ' The file dependency is the only expiration. An entry lives until its file changes,
            ' it is flushed or removed, or the manager scavenges it. Adding under an existing key
            ' replaces the old entry.
            Dim expirations() As ICacheItemExpiration = {fileDep}
            'these are expired based upon whether the source file has changed (we have a dependency)
            CM.Add(key, item, CacheItemPriority.Normal, Nothing, expirations)
            'add in the file and the cdf object
        End Sub
        ''' <summary>
        ''' Creates the ComponentDefinition object.
        ''' </summary>
        ''' <returns>A newly created ComponentDefinition. Throws an exception
        ''' if we cannot create the ComponentDefinition, say if the file is not found,
        ''' a schema could not correctly validate the XML, etc.</returns>
        Private Shared Function CreateComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
            Return New Cdf.ComponentDefinition(filePath)
        End Function
        ''' --------------------------------------------------------------------------------
        ''' GetComponentDefinition
        ''' 
        ''' <summary>
        ''' Returns a component definition file, dealing with a cache if available. If we
        ''' cannot get the component definition, throws an exception.
        ''' </summary>
        ''' <param name="filePath">Path to the component definition file. Only uses the XML portion currently</param>
        ''' <returns>A Component Definition from the cache or from the file</returns>
        ''' --------------------------------------------------------------------------------
        Public Shared Function GetComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
            ' The lookup, parse and add are not locked. Two callers missing on the same path may
            ' both parse it. The second Add replaces the first entry, and each caller keeps the
            ' object it built.
            Dim key As String = CreateKeyForComponentDefinition(filePath)
            Dim compDef As Cdf.ComponentDefinition = GetCachedComponentDefinition(key)

            If IsNothing(compDef) Then
                ' If construction throws, nothing is cached and the exception reaches the caller,
                ' so the next call reads the file again.
                compDef = CreateComponentDefinition(filePath)
                AddCacheItem(key, compDef, filePath)
            End If

            Return compDef
        End Function
        ''' --------------------------------------------------------------------------------
        ''' Flush
        ''' 
        ''' <summary>
        ''' Flushes the whole cache
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Shared Sub Flush()
            ' Empties every entry in this cache manager, not just one definition, and does not
            ' call CacheUtilsCommon.
            CM.Flush()
        End Sub
        ''' --------------------------------------------------------------------------------
        ''' RemoveComponentDefinition
        ''' 
        ''' <summary>
        ''' Removes a component definition, including both the XML and layout files.
        ''' </summary>
        ''' <param name="filePath">Path to the component definition</param>
        ''' <remarks>Since the cache also includes a static XML representation, removes also links
        ''' to that.</remarks>
        ''' --------------------------------------------------------------------------------
        Public Shared Sub RemoveComponentDefinition(ByVal filePath As String)
            Dim key As String = CreateKeyForComponentDefinition(filePath)
            ' Does nothing when no entry exists for the key, expired or not.
            RemoveItem(key)
            ' Runs whether or not a cached definition was found.
            CacheUtilsCommon.RemoveFile(filePath)
        End Sub
    End Class
End Namespace
