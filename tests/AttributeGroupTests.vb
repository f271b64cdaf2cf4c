Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports Xunit

''' <summary>
''' Checks ComponentAttributeGroup both on its own and as loaded from a definition file, and each
''' test builds fresh groups so no state passes between tests.
''' </summary>
Public Class AttributeGroupTests

    ''' <summary>
    ''' Builds a group named Control of the given type. A display style, when given, goes in as the
    ''' FieldDisplayStyle attribute, and the FieldValue capability checks further down depend on it.
    ''' </summary>
    Private Shared Function Group(ByVal type As String, Optional ByVal displayStyle As String = Nothing) As ComponentAttributeGroup
        Dim g As New ComponentAttributeGroup("Control", type)
        If displayStyle IsNot Nothing Then g.CreateOrUpdateAttribute("FieldDisplayStyle", displayStyle)
        Return g
    End Function

    <Fact>
    Public Sub TheConstructorStoresCanonicalTypeNamesAndRefusesOthers()
        ' Type names are stored in their canonical casing, so "textbox" reads back as "TextBox",
        ' and "Any" maps to "UserControl".
        Dim box As New ComponentAttributeGroup("NameBox", "textbox")
        Assert.Equal("NameBox", box.Name)
        Assert.Equal("TextBox", box.Type)
        Assert.Equal("UserControl", New ComponentAttributeGroup("Widget", "Any").Type)
        ' An unknown type and an empty type are both refused with a plain Exception. Assert.Throws
        ' matches the exact type, so a subclass thrown here would fail the test.
        Assert.Throws(Of Exception)(Function() New ComponentAttributeGroup("Slides", "Carousel"))
        Assert.Throws(Of Exception)(Function() New ComponentAttributeGroup("Blank", ""))
    End Sub

    <Fact>
    Public Sub AttributesAndTheirErrors()
        Using folder As New TempFolder()
            ' The group is loaded through a file path so that the missing-attribute error can be
            ' checked to name both the component and that path.
            Dim path As String = folder.Write("Orders.xml", Text(Comp("OrderIDField", "FieldValue", "<Field>OrderID</Field>")))
            Dim g As ComponentAttributeGroup = New ComponentDefinition(path).GetCompositor("OrderIDField")

            ' A default turns a missing attribute into a value; without a default the same read
            ' throws ArgumentException.
            Assert.Equal("auto", g.GetAttribute("Width", "auto"))
            Dim missing As ArgumentException = Assert.Throws(Of ArgumentException)(Function() g.GetAttribute("Width"))
            Assert.Contains("OrderIDField", missing.Message)
            Assert.Contains(path, missing.Message)
            ' UpdateAttribute only changes an attribute that already exists; otherwise it reports
            ' False and creates nothing.
            Assert.False(g.UpdateAttribute("Width", "10"))
            Assert.False(g.IsAttributePresent("Width"))

            g.CreateOrUpdateAttribute("Width", "10")
            Assert.True(g.UpdateAttribute("Width", "20"))
            Assert.Equal("20", g.GetAttribute("Width"))
            Assert.True(g.RemoveAttribute("Width"))
            ' With the second argument True, removing an absent attribute returns False; without
            ' it the same call throws.
            Assert.False(g.RemoveAttribute("Width", True))
            Assert.Throws(Of ArgumentException)(Function() g.RemoveAttribute("Width"))

            ' Entries are name and value pairs. The names come back joined by ", " in the order
            ' given, and a group with no entries gives "" rather than throwing.
            g.CreateOrUpdateFVEnumerations(New ArrayList From {New DictionaryEntry("A", "1"), New DictionaryEntry("B", "2"), New DictionaryEntry("C", "3")})
            Assert.Equal("2", g.GetAttribute("SpecifiedItems"))
            Assert.Equal("A, B, C", g.GetFVEnumerationsInString())
            Assert.Equal("", Group("FieldValue").GetFVEnumerationsInString())
        End Using
    End Sub

    <Fact>
    Public Sub PassthroughPropertiesIgnoreCaseWhenAskedAndTakeOnlyKnownTypes()
        Dim g As ComponentAttributeGroup = Group("Button")
        g.AddOrModifyProperty("CssClass", "wide")
        ' Pass-through names match by exact case unless the ignore-case flag is passed, so an
        ' exact-case miss makes GetProperty return Nothing.
        Assert.False(g.IsPropertyExists("cssclass"))
        Assert.True(g.IsPropertyExists("cssclass", True))
        Assert.Equal("wide", g.GetProperty("CSSCLASS", True).Value)
        Assert.Null(g.GetProperty("CSSCLASS"))
        Assert.Equal("none", g.GetPropertyString("Missing", False, "none"))

        ' With ignore-case True, the existing "CssClass" is updated in place and keeps its first
        ' spelling, so only one name remains and its type becomes InlineUnencoded.
        g.AddOrModifyProperty("cssclass", "narrow", "InlineUnencoded", True)
        Assert.Equal(New String() {"CssClass"}, g.GetPropertyNames().Cast(Of String)().ToArray())
        Assert.Equal("InlineUnencoded", g.GetProperty("CssClass").Type)
        ' A Nothing type leaves the stored type unchanged, while "" is accepted as a type when
        ' adding.
        g.ModifyProperty("CssClass", "thin", Nothing)
        Assert.Equal("InlineUnencoded", g.GetProperty("CssClass").Type)

        g.AddOrModifyProperty("Alt", "Save", "")
        ' An unknown type such as "Bold" throws ArgumentException before anything is stored, both
        ' when adding and when modifying.
        Assert.Throws(Of ArgumentException)(Sub() g.AddOrModifyProperty("Title", "Save", "Bold"))
        Assert.False(g.IsPropertyExists("Title"))
        Assert.Throws(Of ArgumentException)(Sub() g.ModifyProperty("Alt", "Save", "Bold"))

        ' An empty value given for an existing property removes that property. The same call with
        ' no match adds the property instead, so the second call leaves "ALT" typed
        ' ResourceReference.
        g.AddOrModifyProperty("ALT", "", PassThroughValueType.ResourceReference, True)
        Assert.False(g.IsPropertyExists("Alt", True))
        g.AddOrModifyProperty("ALT", "", PassThroughValueType.ResourceReference, True)
        Assert.Equal("ResourceReference", g.GetProperty("ALT").Type)

        ' Removal is exact-case by default, so "cssclass" leaves "CssClass" in place until the
        ' ignore-case flag is set.
        g.RemoveProperty("cssclass")
        Assert.True(g.IsPropertyExists("CssClass"))
        g.RemoveProperty("cssclass", True)
        Assert.False(g.IsPropertyExists("CssClass"))
    End Sub

    <Fact>
    Public Sub RecordInfoPropertiesAddByExactNameAndFindOrRemoveIgnoringCase()
        Dim g As ComponentAttributeGroup = Group("Table")
        ' Adding matches names by exact case: "caption" becomes a second entry, and the third call
        ' updates "Caption", leaving two names.
        g.AddOrModifyRecordInfoProperty("Caption", "Order")
        g.AddOrModifyRecordInfoProperty("caption", "Other")
        g.AddOrModifyRecordInfoProperty("Caption", "Orders")
        Assert.Equal(2, g.GetRecordInfoPropertyNames().Count)
        Assert.Equal("Orders", g.GetRecordInfoAttribute("Caption"))
        Assert.True(g.IsRecordInfoPropertyExists("CAPTION", True))
        Assert.False(g.IsRecordInfoPropertyExists("CAPTION", False))
        Assert.False(g.ModifyRecordInfoProperty("Missing", "x"))
        ' "CAPTION" matches nothing by exact case and "caption" removes only the lowercase entry.
        ' That leaves "Caption" = "Orders", still found ignoring case, until the flagged removal
        ' clears it.
        g.RemoveRecordInfoProperty("CAPTION")
        g.RemoveRecordInfoProperty("caption")
        Assert.Equal("Orders", g.GetRecordInfoAttribute("CAPTION", True))
        g.RemoveRecordInfoProperty("CAPTION", True)
        Assert.Equal(0, g.GetRecordInfoPropertyNames().Count)
        g.AddOrModifyRecordInfoProperty("Caption", "Order")
        ' The Type setter of a record-info property validates its value as well and throws
        ' ArgumentException for "Bold".
        Assert.Throws(Of ArgumentException)(Sub() g.GetRecordInfoProperty("Caption", False).Type = "Bold")
    End Sub

    <Fact>
    Public Sub TypeDecidesSecurityEventsAndPassthroughs()
        ' Capabilities follow the type, except for FieldValue, where they follow FieldDisplayStyle
        ' instead: DropDownList is securable, while Hyperlink and no style are not.
        Assert.True(Group("Table").IsSecurable())
        Assert.True(Group("Aspx").IsSecurable())
        Assert.False(Group("DateFilter").IsSecurable())
        Assert.False(Group("FieldLabel").IsSecurable())
        Assert.True(Group("FieldValue", "DropDownList").IsSecurable())
        Assert.False(Group("FieldValue", "Hyperlink").IsSecurable())
        Assert.False(Group("FieldValue").IsSecurable())

        Assert.True(Group("ImageButton").IsEventProducer())
        Assert.False(Group("Label").IsEventProducer())
        Assert.False(Group("FieldLabel").IsEventProducer())
        Assert.True(Group("FieldValue", "LinkButton").IsEventProducer())
        Assert.False(Group("FieldValue", "TextBox").IsEventProducer())
        ' DataSource is both an event producer here and, in the lines below, an event consumer.
        Assert.True(Group("DataSource").IsEventProducer())

        Assert.True(Group("Record").IsEventConsumer())
        Assert.False(Group("FieldValue").IsEventConsumer())
        Assert.True(Group("DataSource").IsEventConsumer())

        Assert.False(Group("Text").IsPassthroughAttributesAllowed())
        Assert.True(Group("Button").IsPassthroughAttributesAllowed())
        Assert.True(Group("Button").IsRecordInfoAttributeAllow())
        ' A group made from a definition takes its type from the Type attribute. A Page refuses
        ' pass-through attributes yet is still securable.
        Dim page As New ComponentAttributeGroup(New ComponentDefinition())
        page.CreateOrUpdateAttribute("Type", "Page")
        Assert.False(page.IsPassthroughAttributesAllowed())
        Assert.True(page.IsSecurable())
    End Sub

    <Fact>
    Public Sub PlacementSettersRemoveTheAttributeForNoValue()
        Dim g As ComponentAttributeGroup = Group("Label")
        ' Each placement setter writes its attribute. An empty string, Nothing or False removes
        ' the attribute instead, after which InsideControl reads "".
        g.InsideControl = "OrdersTable"
        g.ParentControlName = "OrdersTable"
        g.InsideItemTemplate = True
        Assert.Equal("True", g.GetAttribute("InsideItemTemplate"))
        Assert.Equal("OrdersTable", g.InsideControl)
        Assert.Equal("OrdersTable", g.ParentControlName)

        g.InsideControl = ""
        g.ParentControlName = Nothing
        g.InsideItemTemplate = False
        Assert.False(g.IsAttributePresent("InsideControl"))
        Assert.False(g.IsAttributePresent("ParentControlName"))
        Assert.False(g.IsAttributePresent("InsideItemTemplate"))
        Assert.Equal("", g.InsideControl)

        ' "TRUE" reads as True, so the flag is not compared against "True" by exact case.
        g.CreateOrUpdateAttribute("InsideItemTemplate", "TRUE")
        Assert.True(g.InsideItemTemplate)
    End Sub

    <Fact>
    Public Sub FieldAndTableNamesComeFromTheAttributeThenThePropertyThenItsInternalForm()
        ' Each name is looked up first in the attribute, then in the lowercase "field" or "table"
        ' property, then in the "InternalUse:" property, and is "" when none exist. Adding them in
        ' reverse order shows each level overriding the one before.
        Dim g As ComponentAttributeGroup = Group("FieldFilter")
        Assert.Equal("", g.FieldName)
        Assert.Equal("", g.TableName)
        g.AddOrModifyProperty("InternalUse:Field", "Internal")
        g.AddOrModifyProperty("InternalUse:Table", "InternalTable")
        Assert.Equal("Internal", g.FieldName)
        Assert.Equal("InternalTable", g.TableName)
        g.AddOrModifyProperty("field", "Property")
        g.AddOrModifyProperty("table", "PropertyTable")
        Assert.Equal("Property", g.FieldName)
        Assert.Equal("PropertyTable", g.TableName)
        g.CreateOrUpdateAttribute("Field", "Attribute")
        g.CreateOrUpdateAttribute("Table", "AttributeTable")
        Assert.Equal("Attribute", g.FieldName)
        Assert.Equal("AttributeTable", g.TableName)
    End Sub

    <Fact>
    Public Sub CloneCopiesAttributesPassthroughsAndWhereClauses()
        Dim g As ComponentAttributeGroup = Group("FieldValue", "Label")
        g.AddOrModifyProperty("CssClass", "wide", "InlineUnencoded")
        g.QueryDefinition = New ComponentDefinitionTypes.QueryDefinition()
        g.QueryDefinition.AddWhereClause(1, New Hashtable From {{"Field", "Status"}})

        ' The copy holds its own property objects and its own where-clause tables, so changing a
        ' field in the copy leaves the original at "Status".
        Dim copy As ComponentAttributeGroup = g.Clone()
        Assert.Equal("Label", copy.GetAttribute("FieldDisplayStyle"))
        Assert.Equal("InlineUnencoded", copy.GetProperty("CssClass").Type)
        Assert.NotSame(g.GetProperty("CssClass"), copy.GetProperty("CssClass"))
        copy.QueryDefinition.GetWhereClause(1)("Field") = "Total"
        Assert.Equal("Status", g.QueryDefinition.GetWhereClause(1)("Field"))
        Dim untyped As New ComponentAttributeGroup(New ComponentDefinition())
        untyped.CreateOrUpdateAttribute("Name", "Untyped")
        ' Cloning a group that has no Type attribute throws a plain Exception.
        Assert.Throws(Of Exception)(Function() untyped.Clone())
    End Sub

    <Fact>
    Public Sub GetAttributeListReadsEachValueAsGetAttributeDoes()
        Dim g As ComponentAttributeGroup = Load(Comp("StatusField", "FieldValue", "<Field>Status</Field>" &
            "<SpecifiedItems><Item><Name>Open</Name><Value>1</Value></Item><Item><Name>Closed</Name><Value>2</Value></Item></SpecifiedItems>")).GetCompositor("StatusField")
        ' GetAttributeList yields NameValuePair items whose values match what GetAttribute gives,
        ' including "1" for the two SpecifiedItems entries.
        Dim pairs As Dictionary(Of String, String) = g.GetAttributeList().Cast(Of ComponentDefinitionTypes.NameValuePair)().ToDictionary(Function(p) p.Name, Function(p) p.Value)
        Assert.Equal("Status", pairs("Field"))
        Assert.Equal("1", pairs("SpecifiedItems"))
    End Sub

    <Fact>
    Public Sub ACloneKeepsTheAliasesAndDescriptionOfItsQueryThroughASave()
        Dim query As New ComponentDefinitionTypes.QueryDefinition With {.Description = "Open orders"}
        query.AddTableAlias("c", "Customers")
        query.AddWhereClause(1, New Hashtable From {{"Field", "Status"}, {"TableAlias", "c"}})
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"))
        ' The query is set on one definition and its compositor's clone is added to another. The
        ' reloaded copy must still carry alias "c" and the description.
        cd.setQueryDefinitionInCompositor("OrdersTable", query)

        Dim page As ComponentDefinition = Load(Comp("GoButton", "Button"))
        page.AddCompositor("OrdersTable", cd.GetCompositor("OrdersTable").Clone())
        Dim saved As ComponentDefinitionTypes.QueryDefinition = Reload(page).GetCompositor("OrdersTable").QueryDefinition
        Assert.Equal("Customers", saved.GetAllTableAliases()("c"))
        Assert.Equal("Open orders", saved.Description)
    End Sub

    ''' <summary>
    ''' Builds a list that joins tableToJoin with one join whose left and right fields are given,
    ''' which is enough for the join-renaming and query-removal helpers.
    ''' </summary>
    Private Shared Function JoinOn(ByVal tableToJoin As String, ByVal leftField As String, ByVal rightField As String) As JoinsListType
        Dim join As New JoinType With {
            .LeftJoinContent = New JoinContentType With {.Field = leftField},
            .RightJoinContent = New JoinContentType With {.Field = rightField}}
        Return New JoinsListType With {.TableToJoin = tableToJoin, .Join = {join}}
    End Function

    <Fact>
    Public Sub QueryHelpersReadAndRenameTheQueriesAndTheirJoins()
        Dim g As ComponentAttributeGroup = Group("FieldFilter")
        ' With no queries, each single-value reader gives "" and the suffix reader gives an empty
        ' list.
        Assert.Equal("", g.GetQueryControlName())
        Assert.Equal("", g.GetQueryFK())
        Assert.Equal("", g.GetQueryLeftPrefix())
        Assert.Empty(g.GetQueryLeftSuffix())

        g.AddQuery("FK_Orders_Customers", "Customers", "CustomerID", "CustomerRecord", "CustomerID")
        g.AddQuery("FK_Orders_Employees", "Employees", "EmployeeID", "EmployeeRecord", "EmployeeID")
        Assert.True(g.HasQuerys())
        ' The control name, key name and left prefix come from the first query added, while the
        ' left suffix list has one entry per query, in the order added.
        Assert.Equal("CustomerRecord", g.GetQueryControlName())
        Assert.Equal("FK_Orders_Customers", g.GetQueryFK())
        Assert.Equal("Customers", g.GetQueryLeftPrefix())
        Assert.Equal({"CustomerID", "EmployeeID"}, g.GetQueryLeftSuffix())

        ' Renaming matches the driver name by exact case, so the second, lowercase call changes
        ' nothing.
        g.RenameDriverInQuery("CustomerRecord", "CustomerPanel")
        g.RenameDriverInQuery("customerpanel", "Ignored")
        Assert.Equal("CustomerPanel", g.GetQueryControlName())
        ' Suffix updates apply to every query; index 1 reads the right suffix of the second query.
        g.UpdateQueryLeftSuffix("ID")
        g.UpdateQueryRightSuffix("Key")
        Assert.Equal({"ID", "ID"}, g.GetQueryLeftSuffix())
        Assert.Equal("Key", CType(CType(g.GetQuerys()(1), Hashtable)("RightQueryContent"), Hashtable)("Suffix"))

        g.Joins = {JoinOn("Customers", "a", "b"), JoinOn("Products", "a", "b"), JoinOn("Employees", "a", "b")}
        ' Removing queries also drops the joins to the tables those queries named, Customers and
        ' Employees, and keeps Products.
        g.RemoveQuerys()
        Assert.False(g.HasQuerys())
        Assert.Equal({"Products"}, g.Joins.Select(Function(j) j.TableToJoin).ToArray())
    End Sub

    <Fact>
    Public Sub RenamesAFieldInJoinsFilterJoinsAndSelects()
        Dim g As ComponentAttributeGroup = Group("Table")
        g.Joins = {JoinOn("Customers", "CustID", "CustID")}
        ' The field and the side are both matched ignoring case. An unknown side such as "middle"
        ' changes nothing, and the right field keeps "CustID".
        g.UpdateJoinField("custid", "CustomerID", "LEFT")
        g.UpdateJoinField("CustID", "Unused", "middle")
        Assert.Equal("CustomerID", g.Joins(0).Join(0).LeftJoinContent.Field)
        Assert.Equal("CustID", g.Joins(0).Join(0).RightJoinContent.Field)

        ' A filter entry with no join list is passed over, and only the named side of the other
        ' entry's join is renamed.
        g.ControlsToFilter = {New ControlToFilterType(), New ControlToFilterType With {.JoinList = {JoinOn("Customers", "CustID", "CustID")}}}
        g.UpdateControlToFilterJoinsField("CUSTID", "CustomerID", "right")
        Assert.Equal("CustID", g.ControlsToFilter(1).JoinList(0).Join(0).LeftJoinContent.Field)
        Assert.Equal("CustomerID", g.ControlsToFilter(1).JoinList(0).Join(0).RightJoinContent.Field)

        g.Selects = {New SelectType With {.Field = "custid"}, New SelectType With {.Field = "Total"}}
        ' Select fields match ignoring case, so "custid" is renamed while "Total" is kept.
        g.UpdateSelectField("CustID", "CustomerID")
        Assert.Equal({"CustomerID", "Total"}, g.Selects.Select(Function(s) s.Field).ToArray())
    End Sub

End Class
