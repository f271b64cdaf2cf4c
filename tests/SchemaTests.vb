Imports System.IO
Imports System.Text
Imports GalvaVik.Designer.Cdf
Imports Xunit

Public Class SchemaTests

    ''' <summary>
    ''' The file lives in the caller's folder, so it must be read before that folder is disposed.
    ''' </summary>
    Private Shared Function PrintedOrders(ByVal folder As TempFolder) As String
        Dim path As String = IO.Path.Combine(folder.Path, "Orders.xml")
        Load(Comp("OrdersTable", "Table", "<Table>Orders</Table>")).PrintToFile(path)
        Return path
    End Function

    <Fact>
    Public Sub FromXmlValidatesAndLoadsAPrintedFile()
        Using folder As New TempFolder()
            Dim cd As New ComponentDefinition()
            ' FromXml returns "" when the bytes validate and load.
            Assert.Equal("", cd.FromXml(File.ReadAllBytes(PrintedOrders(folder))))
            Assert.Equal("Orders", cd.GetCompositorAttribute("OrdersTable", "Table"))
        End Using
    End Sub

    <Fact>
    Public Sub FromXmlRefusesBytesThatBreakTheSchemaAndLoadsNothing()
        Using folder As New TempFolder()
            Dim printed As String = File.ReadAllText(PrintedOrders(folder))
            ' One variant adds an element the schema does not know, and the other uses an unknown
            ' component type.
            Dim unknownElement As String = printed.Replace("<Table>Orders</Table>", "<Table>Orders</Table><Colour>Red</Colour>")
            Dim unknownType As String = printed.Replace("<Type>Table</Type>", "<Type>Carousel</Type>")
            For Each bad As String In {unknownElement, unknownType}
                ' This guards against a Replace that found nothing and left valid text.
                Assert.NotEqual(printed, bad)
                Dim cd As New ComponentDefinition()
                Assert.Throws(Of InvalidOperationException)(Function() cd.FromXml(Encoding.UTF8.GetBytes(bad)))
                ' A refused load leaves the definition empty rather than half-filled.
                Assert.Empty(cd.GetCompositors())
            Next
        End Using
    End Sub

End Class
