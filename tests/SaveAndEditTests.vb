Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.Cdf.Generated
Imports Xunit

Public Class SaveAndEditTests

    ''' <summary>
    ''' This smallest page, a table plus one field inside it, is shared text, so each test loads its
    ''' own copy.
    ''' </summary>
    Private Shared ReadOnly OrdersPage As String =
        Comp("OrdersTable", "Table", "<Table>Orders</Table>") &
        Comp("OrderIDField", "FieldValue", "<Field>OrderID</Field><InsideControl>OrdersTable</InsideControl>")

    <Fact>
    Public Sub SavesAsTextAsChosenGroupsToAFileAndAsAClone()
        Dim cd As ComponentDefinition = Load(OrdersPage)
        ' Without an argument every component is written.
        Assert.Contains("<Name>OrderIDField</Name>", cd.ToStrXml())

        ' Only the groups passed in are written, so the field inside the table is left out.
        Dim tableOnly As String = cd.ToStrXml({cd.GetCompositor("OrdersTable")})
        Assert.Contains("<Table>Orders</Table>", tableOnly)
        Assert.DoesNotContain("OrderIDField", tableOnly)

        ' The Using block disposes the folder once the file has been read back.
        Using folder As New TempFolder()
            Dim path As String = IO.Path.Combine(folder.Path, "Orders.xml")
            cd.PrintToFile(path)
            Assert.StartsWith("<?xml version=""1.0"" encoding=""UTF-8""", File.ReadAllText(path))
            ' The path constructor reads the printed file back in.
            Assert.Equal("OrderID", New ComponentDefinition(path).GetCompositorAttribute("OrderIDField", "Field"))
        End Using

        Dim copy As ComponentDefinition = cd.Clone()
        ' The clone holds its own group objects, yet keeps their attributes.
        Assert.NotSame(cd.GetCompositor("OrdersTable"), copy.GetCompositor("OrdersTable"))
        Assert.Equal("OrdersTable", copy.GetCompositorAttribute("OrderIDField", "InsideControl"))
    End Sub

    <Fact>
    Public Sub PrintToFileRefusesAnUnreadableVersionBeforeTouchingTheFile()
        Using folder As New TempFolder()
            Dim path As String = IO.Path.Combine(folder.Path, "Orders.xml")
            ' The definition is loaded with version "3", which PrintToFile refuses. The next line
            ' checks that no file was created.
            Assert.Throws(Of ArgumentException)(Sub() Load(OrdersPage, version:="3").PrintToFile(path))
            Assert.False(File.Exists(path))
        End Using
    End Sub

    <Fact>
    Public Sub EachEditShowsInTheSavedText()
        Dim cd As ComponentDefinition = Load(OrdersPage & Comp("OldButton", "Button") & Comp("Spare", "Label"))

        cd.AddCompositor("SaveButton", New ComponentAttributeGroup("SaveButton", "Button"))
        ' AddOrUpdate replaces the existing group, so OrdersTable reads back as a Record.
        cd.AddOrUpdateCompositor("OrdersTable", New ComponentAttributeGroup("OrdersTable", "Record"))
        cd.RemoveCompositor("Spare")
        cd.RenameCompositor("OldButton", "CancelButton")
        cd.CreateOrUpdateCompositorAttribute("OrderIDField", "Width", "120")
        cd.RemoveCompositorAttribute("OrderIDField", "Field")
        cd.CreateOrUpdateCompositorPassthroughAttribute("SaveButton", "Text", "Save")
        ' The type may be given as text or, two lines down, as a PassThroughValueType; each reads
        ' back under its name.
        cd.CreateOrUpdateCompositorPassthroughAttribute("SaveButton", "ToolTip", "Saves", "InlineUnencoded")
        cd.CreateOrUpdateCompositorPassthroughAttribute("SaveButton", "Key", "SaveKey", PassThroughValueType.ResourceReference)
        cd.CreateOrUpdateCompositorPassthroughAttribute("CancelButton", "Text", "Cancel")
        cd.CreateOrUpdateCompositorPassthroughAttribute("CancelButton", "CssClass", "button")
        cd.RemoveCompositorPassthroughAttribute("CancelButton", "text", True)
        cd.CreateOrUpdateCompositorPassthroughAttribute("OrderIDField", "CssClass", "id")
        ' This removes every passthrough on the field, including the CssClass just set.
        cd.RemoveCompositorPassthroughAttributes("OrderIDField")
        cd.CreateOrUpdateFVEnumerations("OrderIDField", New ArrayList From {New DictionaryEntry("Open", "1")})
        cd.CreateOrUpdateSelfAttribute("DisplayName", "All orders")
        cd.UpdateSelfAttribute("Name", "OrderList")
        ' The attribute is created and then removed, so the saved self must not have it.
        cd.CreateOrUpdateSelfAttribute("Description", "Gone")
        cd.RemoveSelfAttribute("Description")
        cd.setEventBindingsInSelf(New ArrayList From {New ProducerConsumerPair("SaveButton", "OrdersTable")})
        cd.setEventBindingsInCompositor("CancelButton", New ProducerConsumerPair() {New ProducerConsumerPair("CancelButton", "Page")})
        Dim query As New QueryDefinition()
        query.AddWhereClause(1, New Hashtable From {{"Field", "Status"}, {"Operator", "="}})
        cd.setQueryDefinitionInCompositor("OrdersTable", query)

        ' Every edit is checked on the reloaded copy rather than on cd.
        Dim saved As ComponentDefinition = Reload(cd)
        ' Spare and OldButton are gone, and the new names sort among the rest.
        Assert.Equal(New String() {"CancelButton", "OrderIDField", "OrdersTable", "SaveButton"}, saved.GetCompositors().Select(Function(g) g.Name).ToArray())
        Assert.Equal("Record", saved.GetCompositor("OrdersTable").Type)
        Assert.Equal("120", saved.GetCompositorAttribute("OrderIDField", "Width"))
        Assert.False(saved.IsCompositorAttributeExisting("OrderIDField", "Field"))
        Dim save As ComponentAttributeGroup = saved.GetCompositor("SaveButton")
        Assert.Equal("Save", save.GetPropertyString("Text"))
        Assert.Equal("InlineUnencoded", save.GetProperty("ToolTip").Type)
        Assert.Equal("ResourceReference", save.GetProperty("Key").Type)
        Assert.Equal(New String() {"CssClass"}, saved.GetCompositor("CancelButton").GetPropertyNames().Cast(Of String)().ToArray())
        Assert.Empty(saved.GetCompositor("OrderIDField").GetPropertyNames())
        Assert.Equal("Open", CType(saved.GetFVEnumerations("OrderIDField")(0), DictionaryEntry).Key)
        Assert.Equal("All orders", saved.GetSelfAttribute("DisplayName"))
        Assert.Equal("OrderList", saved.GetSelfAttribute("Name"))
        Assert.False(saved.IsSelfAttributeExisting("Description"))
        Assert.Equal("SaveButton", CType(saved.GetEventBindingsForSelf()(0), ProducerConsumerPair).Producer)
        Assert.Single(ComponentDefinitionRoutines.ConvertToXmlEventBindings(saved.GetEventBindingsForSelf()))
        Assert.Equal("Page", CType(saved.GetCompositor("CancelButton").eventBindings(0), ProducerConsumerPair).Consumer)
        Assert.Equal("Status", saved.GetCompositor("OrdersTable").QueryDefinition.GetWhereClause(1)("Field"))
    End Sub

    <Fact>
    Public Sub AddCompositorRefusesAPageAndATakenName()
        Dim cd As ComponentDefinition = Load(OrdersPage)
        Dim page As New ComponentAttributeGroup(cd)
        page.CreateOrUpdateAttribute("Name", "Inner")
        page.CreateOrUpdateAttribute("Type", "Page")
        ' A group typed Page is refused as a compositor, and so is a second group under a taken
        ' name.
        Assert.Throws(Of ArgumentException)(Sub() cd.AddCompositor("Inner", page))
        Assert.Throws(Of ArgumentException)(Sub() cd.AddCompositor("OrdersTable", New ComponentAttributeGroup("OrdersTable", "Table")))
        ' The refused add leaves the original Table group in place.
        Assert.Equal("Table", cd.GetCompositor("OrdersTable").Type)
        Assert.False(cd.IsCompositorExisting("Inner"))
    End Sub

    <Fact>
    Public Sub RenamingToATakenNameIsRefusedAndTheComponentStays()
        Dim cd As ComponentDefinition = Load(OrdersPage & Comp("Total", "FieldValue") & Comp("Freight", "FieldValue"))
        ' The refused rename leaves both components; the saved names still list Total and Freight.
        Assert.Throws(Of ArgumentException)(Function() cd.RenameCompositor("Total", "Freight"))
        Assert.Equal(New String() {"Freight", "OrderIDField", "OrdersTable", "Total"}, Reload(cd).GetCompositors().Select(Function(g) g.Name).ToArray())
        Assert.Equal("Total", cd.GetCompositor("Total").Name)
    End Sub

    <Fact>
    Public Sub SelfRefusesAnAttributeItDoesNotSupport()
        Dim cd As ComponentDefinition = Load(OrdersPage)
        Dim self As New ComponentAttributeGroup(cd)
        self.CreateOrUpdateAttribute("Colour", "Red")
        ' RenewSelf refuses an unsupported attribute at once.
        Assert.Throws(Of ArgumentException)(Sub() cd.RenewSelf(self))

        cd = Load(OrdersPage)
        ' CreateOrUpdateSelfAttribute accepts the same attribute; the refusal comes only when
        ' ToStrXml writes it.
        cd.CreateOrUpdateSelfAttribute("Colour", "Red")
        Assert.Throws(Of ArgumentException)(Function() cd.ToStrXml())
    End Sub

    <Fact>
    Public Sub EveryTypeTheLoaderAcceptsWritesBackItsValues()
        Dim cd As ComponentDefinition = Load(
            Comp("NameLabel", "FieldLabel", "<FieldValueStyle>Literal</FieldValueStyle>") &
            Comp("OrderRecord", "Record", "<Table>Orders</Table><RecordSource>OrdersView</RecordSource>") &
            Comp("DateRange", "RangeFilter", "<Layout>Range.html</Layout>") &
            Comp("SortBy", "OrderSort", "<SpecifiedItems><Item><Name>Date</Name><Value>OrderDate</Value></Item></SpecifiedItems><ControlClass>SortList</ControlClass>") &
            Comp("StatusField", "FieldValue", "<SpecifiedItems><Item><Name>Open</Name><Value>1</Value></Item><Item><Name>Closed</Name><Value>2</Value></Item></SpecifiedItems>"))

        ' Two rounds check that values written once load and write again unchanged.
        Dim saved As ComponentDefinition = Reload(Reload(cd))
        ' FieldValueStyle given on a FieldLabel reads back as FieldDisplayStyle.
        Assert.Equal("Literal", saved.GetCompositorAttribute("NameLabel", "FieldDisplayStyle"))
        Assert.Equal("OrdersView", saved.GetCompositorAttribute("OrderRecord", "RecordSource"))
        Assert.Equal("Range.html", saved.GetCompositorAttribute("DateRange", "Layout"))
        Assert.Equal("SortList", saved.GetCompositorAttribute("SortBy", "ControlClass"))
        ' Each SpecifiedItems item becomes an enumeration entry keyed by its Name.
        Assert.Equal("Date", CType(saved.GetFVEnumerations("SortBy")(0), DictionaryEntry).Key)

        Dim clone As ComponentAttributeGroup = saved.GetCompositor("StatusField").Clone()
        ' The enumeration names are joined with ", " in item order.
        Assert.Equal("Open, Closed", clone.GetFVEnumerationsInString())
        ' The clone holds its own enumeration list, not the original's.
        Assert.NotSame(saved.GetFVEnumerations("StatusField"), clone.GetFVEnumerations())
    End Sub

    <Fact>
    Public Sub DescriptionsOfARecordAndAFieldValueSurviveALoadAndSave()
        Dim saved As ComponentDefinition = Reload(Load(
            Comp("OrderRecord", "Record", "<Description>One order</Description><Table>Orders</Table>") &
            Comp("OrderIDField", "FieldValue", "<Field>OrderID</Field><Description>Order number</Description>")))
        Assert.Equal("One order", saved.GetCompositorAttribute("OrderRecord", "Description"))
        Assert.Equal("Order number", saved.GetCompositorAttribute("OrderIDField", "Description"))
    End Sub

    <Fact>
    Public Sub RecordInfoIsSavedAndTheSavedTextPassesTheSchema()
        Dim text As String = Load(Comp("TotalField", "FieldValue",
            "<RecordInfoAttributes><Attribute><Name>Caption</Name><Value>Order total</Value></Attribute></RecordInfoAttributes>")).ToStrXml()
        Dim saved As New ComponentDefinition()
        ' The text is handed to FromXml as UTF-16 bytes, the encoding Encoding.Unicode produces.
        saved.FromXml(System.Text.Encoding.Unicode.GetBytes(text))
        Assert.Equal("Order total", saved.GetCompositor("TotalField").GetRecordInfoAttribute("Caption"))
    End Sub

End Class
