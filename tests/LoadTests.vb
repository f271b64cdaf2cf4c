Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Xunit

''' <summary>
''' Checks reading definitions from files and from text, and the cache that is keyed by file path.
''' </summary>
Public Class LoadTests

    <Fact>
    Public Sub CacheReadsTheFileOnceAndAgainAfterAChangeFlushOrRemove()
        Using folder As New TempFolder()
            Dim path As String = folder.Write("Orders.xml", Text(Comp("OrdersTable", "Table")))
            ' Both cache entry points share one store, so the second call returns the very
            ' instance the first call read.
            Dim first As ComponentDefinition = ComponentDefinitionCache.GetComponentDefinition(path, False)
            Assert.Same(first, CacheUtilsCdf.GetComponentDefinition(path))

            ' Rewriting the file changes its last write time, which expires the cached item. The
            ' next read therefore parses the new content, and that result is then cached again.
            folder.Write("Orders.xml", Text(Comp("CustomersTable", "Table")))
            Dim changed As ComponentDefinition = CacheUtilsCdf.GetComponentDefinition(path)
            Assert.NotSame(first, changed)
            Assert.True(changed.IsCompositorExisting("CustomersTable"))
            Assert.Same(changed, CacheUtilsCdf.GetComponentDefinition(path))

            ' Flush empties the whole cache and RemoveComponentDefinition drops just this path;
            ' each one forces a fresh read.
            CacheUtilsCdf.Flush()
            Dim afterFlush As ComponentDefinition = CacheUtilsCdf.GetComponentDefinition(path)
            Assert.NotSame(changed, afterFlush)

            CacheUtilsCdf.RemoveComponentDefinition(path)
            Assert.NotSame(afterFlush, CacheUtilsCdf.GetComponentDefinition(path))
        End Using
    End Sub

    <Fact>
    Public Sub CacheThrowsForAMissingFileOrOneThatIsNotACdf()
        Using folder As New TempFolder()
            Dim path As String = IO.Path.Combine(folder.Path, "Orders.xml")
            ' A missing file throws FileNotFoundException, and XML with another root throws
            ' InvalidOperationException. Neither failure is cached, since the later valid write
            ' loads normally.
            Assert.Throws(Of FileNotFoundException)(Sub() CacheUtilsCdf.GetComponentDefinition(path))

            folder.Write("Orders.xml", "<html><body/></html>")
            Assert.Throws(Of InvalidOperationException)(Sub() CacheUtilsCdf.GetComponentDefinition(path))

            folder.Write("Orders.xml", Text(Comp("OrdersTable", "Table")))
            Assert.True(CacheUtilsCdf.GetComponentDefinition(path).IsCompositorExisting("OrdersTable"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadsACdfFromAPathAFileAndText()
        Dim xml As String = Text(Comp("OrdersTable", "Table", "<Table>Orders</Table>"))
        Using folder As New TempFolder()
            Dim path As String = folder.Write("Orders.xml", xml)
            Dim fromText As New ComponentDefinition()
            fromText.FromStrXml(xml)
            Dim fromPath As New ComponentDefinition(path)
            ' Loading from a path, through FromFile and from text must all yield the same self and
            ' compositor attributes.
            For Each cd As ComponentDefinition In {fromPath, ComponentDefinition.FromFile(path), fromText}
                Assert.Equal("Orders", cd.GetSelfAttribute("Name"))
                Assert.Equal("Orders", cd.GetCompositorAttribute("OrdersTable", "Table"))
            Next
            ' A definition read from a path reports that same path as its location.
            Assert.Equal(path, fromPath.GetCdfPath())
        End Using
    End Sub

    <Fact>
    Public Sub GetCompDefFromXMLStrKeepsTheFirstOfTwoNamesAndTakesThePageDefinition()
        Dim xml As String = Text(Comp("Dup", "Table") & Comp("Dup", "Record"), tail:="<PageDefinition>&lt;div/&gt;</PageDefinition>")
        ' Of the two components named "Dup", the first one, the Table, is kept, and the escaped
        ' page definition comes back unescaped as "<div/>".
        Dim cd As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(xml)
        Assert.Equal("Table", cd.GetCompositor("Dup").Type)
        Assert.Equal("<div/>", cd.GetPageDefinition())
        ' The plain loader refuses the second name instead.
        Assert.Throws(Of ArgumentException)(Sub() Call New ComponentDefinition().FromStrXml(xml))
    End Sub

    <Fact>
    Public Sub GetSubComponentAttributeGroupsThrowsWhenThereAreNoComponents()
        ' Component groups are keyed by name, and text with no components throws ArgumentException
        ' rather than giving an empty dictionary.
        Dim groups As IDictionary = New ComponentDefinition().GetSubComponentAttributeGroups(Text(Comp("OrdersTable", "Table")))
        Assert.Equal(New String() {"OrdersTable"}, groups.Keys.Cast(Of String)().ToArray())
        Assert.Throws(Of ArgumentException)(Sub() Call New ComponentDefinition().GetSubComponentAttributeGroups(Text("")))
    End Sub

    <Fact>
    Public Sub IsFileOKWantsAnExistingXmlFileWithAComponentDefinitionRoot()
        Using folder As New TempFolder()
            ' Only an existing, well-formed file whose root is ComponentDefinition passes. A
            ' missing file, broken XML or a Page root gives False, while an empty definition
            ' passes.
            Assert.False(ComponentDefinition.IsFileOK(New FileInfo(IO.Path.Combine(folder.Path, "None.xml"))))
            Assert.False(ComponentDefinition.IsFileOK(New FileInfo(folder.Write("Bad.xml", "<ComponentDefinition>"))))
            Assert.False(ComponentDefinition.IsFileOK(New FileInfo(folder.Write("Other.xml", "<Page/>"))))
            Assert.True(ComponentDefinition.IsFileOK(New FileInfo(folder.Write("Orders.xml", Text("")))))
        End Using
    End Sub

End Class
