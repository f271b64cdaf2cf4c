Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' CDF texts for the tests: a page named Orders holding the components given.
''' </summary>
Friend Module TestCdf

    Public Function Text(ByVal components As String, Optional ByVal self As String = "<Name>Orders</Name><Type>Page</Type>",
                         Optional ByVal version As String = "3.1", Optional ByVal tail As String = "") As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><ComponentDefinition xmlns=""http://www.galvavik.com/designer"">" &
            "<Version>" & version & "</Version><Self>" & self & "</Self><ComposedOf>" & components & "</ComposedOf>" & tail &
            "</ComponentDefinition>"
    End Function

    Public Function Comp(ByVal name As String, ByVal type As String, Optional ByVal inner As String = "") As String
        Return "<ContainedComponent><Name>" & name & "</Name><Type>" & type & "</Type>" & inner & "</ContainedComponent>"
    End Function

    ''' <summary>
    ''' The PassthroughAttributes element of name and value pairs.
    ''' </summary>
    Public Function Passthrough(ByVal ParamArray namesAndValues As String()) As String
        Dim xml As String = ""
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            xml &= "<Attribute><Name>" & namesAndValues(i) & "</Name><Value>" & namesAndValues(i + 1) & "</Value></Attribute>"
        Next
        Return "<PassthroughAttributes>" & xml & "</PassthroughAttributes>"
    End Function

    Public Function Load(ByVal components As String, Optional ByVal self As String = "<Name>Orders</Name><Type>Page</Type>",
                         Optional ByVal version As String = "3.1", Optional ByVal tail As String = "") As ComponentDefinition
        Dim cd As New ComponentDefinition()
        cd.FromStrXml(Text(components, self, version, tail))
        Return cd
    End Function

    ''' <summary>
    ''' Saves the definition and reads the text back as a new definition.
    ''' </summary>
    Public Function Reload(ByVal cd As ComponentDefinition) As ComponentDefinition
        Dim again As New ComponentDefinition()
        again.FromStrXml(cd.ToStrXml())
        Return again
    End Function

End Module

''' <summary>
''' A new folder under the temporary folder, deleted with its files on Dispose.
''' </summary>
Friend Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "cdf-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    ''' <summary>
    ''' Writes the file and moves its write time on a minute from any earlier one, so that a cache
    ''' that depends on it sees the change.
    ''' </summary>
    Public Function Write(ByVal name As String, ByVal contents As String) As String
        Dim file As String = IO.Path.Combine(Path, name)
        Dim before As Date = If(IO.File.Exists(file), IO.File.GetLastWriteTimeUtc(file), Date.UtcNow)
        IO.File.WriteAllText(file, contents)
        IO.File.SetLastWriteTimeUtc(file, before.AddMinutes(1))
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path, True)
    End Sub

End Class
