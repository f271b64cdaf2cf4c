Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

Namespace Global.GalvaVik.Designer

''' <summary>
''' Caches the text of files, keyed by full path. Each entry depends on its file, so a file that
''' changes or goes is read again.
''' </summary>
Public NotInheritable Class CacheUtilsCommon

    Private Shared ReadOnly CM As CacheManager = CacheFactory.GetCacheManager("File Contents")

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The file's text. A missing file throws and caches nothing.
    ''' </summary>
    Public Shared Function GetFile(ByVal filePath As String) As String
        Dim key As String = IO.Path.GetFullPath(filePath)
        Dim item As CacheItem = CM.GetItem(key)
        If item IsNot Nothing AndAlso Not item.HasExpired() Then
            Return CStr(item.Value)
        End If
        ' The dependency is taken before the read, so a write during the read expires the entry.
        Dim fileDep As New FileDependency(key)
        Dim contents As String = IO.File.ReadAllText(key)
        CM.Add(key, contents, CacheItemPriority.Normal, Nothing, fileDep)
        Return contents
    End Function

    Public Shared Sub RemoveFile(ByVal filePath As String)
        CM.Remove(IO.Path.GetFullPath(filePath))
    End Sub

End Class

End Namespace
