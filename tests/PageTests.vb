Imports System.IO
Imports System.Xml
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Xunit

''' <summary>
''' Checks the page-level parts of a definition: page and layout text, version, self attributes and
''' file locations.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' The Layout path decides where the definition file and its layout are looked for.
    ''' </summary>
    Private Const OrdersSelf As String = "<Name>Orders</Name><Type>Page</Type><Layout>Pages/Orders.html</Layout>" &
        "<DeviceSize>Small</DeviceSize><MasterLayout>Main.master</MasterLayout>"

    <Fact>
    Public Sub KeepsPageAndLayoutDefinitionsVersionAndSelf()
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"), self:=OrdersSelf)
        ' The flag stores the page definition inside CDATA, which appears escaped in the XML text,
        ' and both definitions survive a save and reload.
        cd.SetPageDefinition("<div/>", True)
        cd.SetLayoutDefinition("<table/>", False)
        Dim saved As ComponentDefinition = Reload(cd)
        Assert.Equal("<div/>", saved.GetPageDefinition())
        Assert.Equal("<table/>", saved.GetLayoutDefinition())
        Assert.Contains("&lt;![CDATA[&lt;div/&gt;]]&gt;", cd.ToStrXml())

        ' The loaded version text reads "3.1" yet parses with build 0. SetVersion writes major,
        ' minor and build and drops the revision, giving "4.2.7".
        Assert.Equal(New Version(3, 1, 0), cd.GetVersion())
        Assert.Equal("3.1", cd.GetVersionInString())
        cd.SetVersion(New Version(4, 2, 7, 9))
        Assert.Equal("4.2.7", cd.GetVersionInString())

        Assert.Equal("Orders", cd.GetSelfAttribute("Name"))
        Assert.Equal("none", cd.GetSelfAttribute("DisplayName", "none"))
        Assert.Equal("Small", cd.GetDeviceSize())
        Assert.Equal("Main.master", cd.GetMasterLayout())
    End Sub

    <Fact>
    Public Sub SetVersionWritesAMissingBuildAsZero()
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"))
        ' A version with no build is written with build 0, so the text reads "6.1.0" and reloads
        ' as 6.1.0.
        cd.SetVersion(New Version(6, 1))
        Assert.Equal("6.1.0", cd.GetVersionInString())
        Assert.Equal(New Version(6, 1, 0), Reload(cd).GetVersion())
    End Sub

    <Fact>
    Public Sub GetVersionRefusesAnUnreadableVersion()
        ' One part, a part that is not a number, or no text at all each make GetVersion throw
        ' ArgumentException.
        For Each version As String In {"3", "3.x", ""}
            Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"), version:=version)
            Assert.Throws(Of ArgumentException)(Function() cd.GetVersion())
        Next
    End Sub

    <Fact>
    Public Sub FindsTheCdfAndItsLayoutUnderTheApplicationFolder()
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"), self:=OrdersSelf)
        ' Without settings, the definition path is the Layout with an .xml extension under the
        ' current directory; once settings are loaded, it moves under the settings file's folder.
        Assert.Equal(Path.Combine(Directory.GetCurrentDirectory(), "Pages/Orders.xml"), cd.GetCdfPath())
        Using folder As New TempFolder()
            AppInfoSettings.Current = New AppInfoSettings(folder.Write("Settings.xml", "<Settings/>"))
            Try
                Dim pages As String = Path.Combine(folder.Path, "Pages")
                Assert.Equal(Path.Combine(pages, "Orders.xml"), cd.GetCdfPath())
                ' The layout readers give Nothing until a layout file exists. An .htm file is
                ' found when it is the only one, and .html wins once both exist.
                Assert.Null(cd.GetLayoutPath())
                Assert.Null(cd.GetLayoutPathWithoutExt())

                Directory.CreateDirectory(pages)
                folder.Write("Pages/Orders.htm", "<p/>")
                Assert.Equal(Path.Combine(pages, "Orders.htm"), cd.GetLayoutPath())
                Assert.Equal(Path.Combine(pages, "Orders"), cd.GetLayoutPathWithoutExt())
                folder.Write("Pages/Orders.html", "<p/>")
                Assert.Equal(Path.Combine(pages, "Orders.html"), cd.GetLayoutPath())
                Assert.Equal(Path.Combine(pages, "Orders"), cd.GetLayoutPathWithoutExt())
            Finally
                AppInfoSettings.Current = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ACdfReadFromAPathKeepsItAndReadsItAgainAsAnXPathDocument()
        Using folder As New TempFolder()
            Dim cdfPath As String = folder.Write("Orders.xml", Text(Comp("OrdersTable", "Table"), self:=OrdersSelf))
            folder.Write("Orders.html", "<p/>")
            Dim cd As New ComponentDefinition(cdfPath)
            ' A definition read from a file keeps that path and looks for its layout beside it.
            Assert.Equal(cdfPath, cd.GetCdfPath())
            Assert.Equal(Path.Combine(folder.Path, "Orders.html"), cd.GetLayoutPath())
            ' Using local-name() lets the query match the elements whatever namespace they are in.
            Dim self As XPath.XPathNavigator = cd.ToXPathDocument().CreateNavigator().SelectSingleNode("//*[local-name()='Self']/*[local-name()='Name']")
            Assert.Equal("Orders", self.Value)
        End Using
    End Sub

End Class
