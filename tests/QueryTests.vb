Imports GalvaVik.Designer.Cdf
Imports Xunit

''' <summary>
''' Queries over one page: an Orders table panel with its fields, labels, buttons and filters, a
''' Customers record panel, a joined Products table and a data source.
''' </summary>
Public Class QueryTests

    ''' <summary>
    ''' Appending this fragment places a component inside the OrdersTable panel.
    ''' </summary>
    Private Const InOrders As String = "<InsideControl>OrdersTable</InsideControl>"

    ''' <summary>
    ''' Every test in the class shares this single instance, so tests only query it; an edit here
    ''' would carry into other tests. Results come back in name order, not declaration order: the
    ''' field values are declared OrderID, Photo, File and Name but are expected as File, Name,
    ''' OrderID and Photo.
    ''' </summary>
    Private Shared ReadOnly Page As ComponentDefinition = Load(
        Comp("OrdersTable", "Table", "<Table>Orders</Table><PanelStyle>Grid</PanelStyle>") &
        Comp("ProductsTable", "Table", "<Table>Products</Table><PanelStyle>ShowManyToMany_EditRecord</PanelStyle>") &
        Comp("CustomerRecord", "Record", "<Table>Customers</Table>") &
        Comp("OrdersSource", "DataSource", "<Table>Orders</Table>") &
        Comp("OrderIDField", "FieldValue", "<Field>OrderID</Field><FieldValueStyle>Label</FieldValueStyle>" & InOrders) &
        Comp("PhotoField", "FieldValue", "<Field>Photo</Field><FieldValueStyle>Image</FieldValueStyle>" & InOrders) &
        Comp("FileField", "FieldValue", "<Field>FileData</Field><FieldValueStyle>FileUpload</FieldValueStyle>" & Passthrough("FilenameField", "FileName") & InOrders) &
        Comp("NameField", "FieldValue", "<Field>Name</Field><InsideControl>CustomerRecord</InsideControl>") &
        Comp("AddOrderButton", "ImageButton", Passthrough("ControlToUpdate", "OrderIDField") & InOrders) &
        Comp("EditRowButton", "ImageButton", InOrders & "<InsideItemTemplate>true</InsideItemTemplate>") &
        Comp("ExportButton", "ImageButton", Passthrough("CssClass", "export") & InOrders) &
        Comp("OrderIDLabel", "Literal", "<Field>OrderID</Field>" & InOrders) &
        Comp("OrderDateSort", "FieldSort", InOrders) &
        Comp("GoButton", "Button") &
        Comp("FindLink", "LinkButton", Passthrough("Button-CommandName", "Search") & InOrders) &
        Comp("FindText", "SearchFilter", InOrders) &
        Comp("StatusFilter", "FieldFilter", "<FieldValueStyle>DropDownList</FieldValueStyle>" &
             Passthrough("InternalUse:Table", "Orders", "Field", "Status", "FilterOperator", "=") & InOrders) &
        Comp("ShippedFilter", "DateFilter", Passthrough("InternalUse:Table", "Orders", "Field", "Shipped") & InOrders) &
        Comp("ShowSelected", "Selection", "<FieldValueStyle>CheckBox</FieldValueStyle>" & InOrders),
        self:="<Name>Orders</Name><Type>Page</Type><Description>Orders Gallery</Description>")

    ''' <summary>
    ''' Every element must be a ComponentAttributeGroup, or the cast throws.
    ''' </summary>
    Private Shared Function Names(ByVal groups As IEnumerable) As String()
        Return groups.Cast(Of ComponentAttributeGroup)().Select(Function(g) g.Name).ToArray()
    End Function

    <Fact>
    Public Sub FindsTheComponentsOfAPage()
        Assert.Equal({"FileField", "NameField", "OrderIDField", "PhotoField"}, Names(Page.GetCompositors("FieldValue")))
        Assert.Equal("Customers", Page.GetCompositor("CustomerRecord").TableName)
        ' Only the Table and Record components count as panels; OrdersSource, a DataSource on the
        ' same table, does not.
        Assert.Equal({"CustomerRecord", "OrdersTable", "ProductsTable"}, Names(Page.GetPanels()))
        Assert.Equal({"CustomerRecord", "OrdersTable", "ProductsTable"}, Page.GetPanelNames().ToArray())
        ' NameField sits inside CustomerRecord, so it is excluded here.
        Assert.Equal({"FileField", "OrderIDField", "PhotoField"}, Names(Page.GetFieldValues("OrdersTable")))
    End Sub

    <Fact>
    Public Sub SelectCompositorsMatchesAttributesThenPassthroughs()
        ' Both Nothing and an empty list select every component.
        Assert.Equal(Page.GetCompositors().Length, Page.SelectCompositors(Nothing).Count)
        Assert.Equal(Page.GetCompositors().Length, Page.SelectCompositors(New ArrayList()).Count)
        ' Plain attributes are matched first: both the DataSource and the Table have Table =
        ' Orders.
        Assert.Equal({"OrdersSource", "OrdersTable"},
                     Names(Page.SelectCompositors(New ArrayList From {New ComponentDefinitionTypes.NameValuePair("Table", "Orders")})))
        ' A name that is not an attribute is looked up among passthroughs; only ExportButton has
        ' CssClass = export.
        Assert.Equal({"ExportButton"},
                     Names(Page.SelectCompositors(New ArrayList From {New ComponentDefinitionTypes.NameValuePair("CssClass", "export")})))
        ' Every pair must hold on the same component, and none has both, so nothing is selected.
        Assert.Empty(Page.SelectCompositors(New ArrayList From {
            New ComponentDefinitionTypes.NameValuePair("Table", "Orders"), New ComponentDefinitionTypes.NameValuePair("CssClass", "export")}))
    End Sub

    <Fact>
    Public Sub FindsFieldsByDisplayStyleAndTheControlsThatServeAField()
        ' Only the Image and FileUpload styles are kept, so OrderIDField, styled as a Label, drops
        ' out.
        Assert.Equal({"FileField", "PhotoField"}, Names(Page.GetFieldValues("OrdersTable", "Image", "FileUpload")))
        Assert.Empty(Page.GetFieldValues(""))
        Assert.Equal("OrderIDField", Page.GetFieldValue("OrdersTable", "OrderID").Name)
        Assert.Null(Page.GetFieldValue("OrdersTable", "Name"))
        Assert.Equal("AddOrderButton", Page.GetQuickAddButton("OrdersTable", "OrderID").Name)
        Assert.Null(Page.GetQuickAddButton("OrdersTable", "Photo"))
        Assert.Equal("PhotoField", Page.GetImageField("OrdersTable", "Photo").Name)
        Assert.Null(Page.GetImageField("OrdersTable", "Name"))
        Assert.Equal("FileField", Page.GetFileUploadField("OrdersTable", "FileData").Name)
        ' Name lies in CustomerRecord but is not a FileUpload field, so the answer is Nothing.
        Assert.Null(Page.GetFileUploadField("CustomerRecord", "Name"))
        Assert.Equal({"FileField"}, Names(Page.GetFileUploadFields()))
    End Sub

    <Fact>
    Public Sub SplitsButtonsLabelsAndSearchControlsOfAPanel()
        ' AddOrderButton (ControlToUpdate), EditRowButton (inside the item template) and FindLink
        ' (a LinkButton) are all left out of the panel buttons.
        Assert.Equal({"ExportButton"}, Names(Page.GetPanelButtons("OrdersTable")))
        ' Row buttons are the ones marked InsideItemTemplate true.
        Assert.Equal({"EditRowButton"}, Names(Page.GetRowButtons("OrdersTable")))
        ' Both the FieldSort and the Literal count as labels.
        Assert.Equal({"OrderDateSort", "OrderIDLabel"}, Names(Page.GetFieldLabels("OrdersTable")))
        Assert.Equal("OrderIDLabel", Page.GetFieldLabel("OrdersTable", "OrderID").Name)
        Assert.Null(Page.GetFieldLabel("OrdersTable", "Photo"))
        ' FindLink qualifies through its Button-CommandName passthrough, Search.
        Assert.Equal({"FindLink"}, Names(Page.GetSearchButtons("OrdersTable")))
        Assert.Empty(Page.GetSearchButtons(""))
        Assert.Equal({"FindText"}, Names(Page.GetSearchFilters("OrdersTable")))
        Assert.Empty(Page.GetSearchFilters("CustomerRecord"))
    End Sub

    <Fact>
    Public Sub PanelQueriesKeepToThePanelAndFieldNamedAndPassOverControlsOutsideAnyPanel()
        Dim cd As ComponentDefinition = Load(
            Comp("OrdersTable", "Table", "<Table>Orders</Table>") &
            Comp("ExportButton", "ImageButton", InOrders) &
            Comp("OrderIDLabel", "Literal", "<Field>OrderID</Field>" & InOrders) &
            Comp("OrdersSearch", "Button", InOrders) &
            Comp("CustomerRecord", "Record", "<Table>Customers</Table>") &
            Comp("LogoField", "FieldValue", "<Field>Logo</Field><FieldValueStyle>Image</FieldValueStyle><InsideControl>CustomerRecord</InsideControl>") &
            Comp("PhotoField", "FieldValue", "<Field>Photo</Field><FieldValueStyle>Image</FieldValueStyle><InsideControl>CustomerRecord</InsideControl>") &
            Comp("CountryField", "FieldValue", "<Field>Country</Field><FieldValueStyle>DropDownList</FieldValueStyle><InsideControl>CustomerRecord</InsideControl>") &
            Comp("ContractField", "FieldValue", "<Field>Contract</Field><FieldValueStyle>FileUpload</FieldValueStyle><InsideControl>CustomerRecord</InsideControl>") &
            Comp("BackButton", "ImageButton") &
            Comp("PageTitle", "Literal"))

        Assert.Equal({"ExportButton"}, Names(cd.GetPanelButtons("OrdersTable")))
        Assert.Equal({"OrderIDLabel"}, Names(cd.GetFieldLabels("OrdersTable")))
        ' CustomerRecord holds two image fields, and the field name picks Photo rather than Logo.
        Assert.Equal("PhotoField", cd.GetImageField("CustomerRecord", "Photo").Name)
        ' Country exists but is styled DropDownList, so it is not an image field.
        Assert.Null(cd.GetImageField("CustomerRecord", "Country"))
        ' Logo is styled Image, not FileUpload, so it does not count as an upload field.
        Assert.Null(cd.GetFileUploadField("CustomerRecord", "Logo"))
        ' Here a plain Button inside the panel, with no CommandName, is also returned as a search
        ' button.
        Assert.Equal({"OrdersSearch"}, Names(cd.GetSearchButtons("OrdersTable")))
        Assert.Empty(cd.GetSearchButtons("CustomerRecord"))
    End Sub

    <Fact>
    Public Sub FindsFiltersByPanelFieldAndOperator()
        ' Panel, field and FilterOperator must all match.
        Assert.Equal("StatusFilter", Page.GetFilter("OrdersTable", "Status", "=").Name)
        Assert.Null(Page.GetFilter("OrdersTable", "Status", "<"))
        ' ShippedFilter has no FilterOperator, and a Nothing operator does not match it.
        Assert.Null(Page.GetFilter("OrdersTable", "Shipped", Nothing))
        ' The panel query returns only the FieldFilter, while GetAllFilters below also returns the
        ' DateFilter.
        Assert.Equal({"StatusFilter"}, Names(Page.GetFilters("OrdersTable")))
        Assert.Equal({"ShippedFilter", "StatusFilter"}, Names(Page.GetAllFilters()))
        Assert.Equal("ShowSelected", Page.GetShowSelectedFilter("OrdersTable").Name)
        Assert.Null(Page.GetShowSelectedFilter("CustomerRecord"))
    End Sub

    <Fact>
    Public Sub FindsPanelsSourcesAndInsideControls()
        ' Only ProductsTable, with panel style ShowManyToMany_EditRecord, is returned;
        ' OrdersTable, styled Grid, is not.
        Assert.Equal({"ProductsTable"}, Names(Page.GetAllTablesWithJoins()))
        Assert.Equal({"OrdersSource"}, Names(Page.GetAllDataSources()))
        Assert.Equal({"NameField"}, Names(Page.GetInsideControls("CustomerRecord")))
        ' Nothing asks for components outside any panel, such as GoButton.
        Assert.Contains("GoButton", Names(Page.GetInsideControls(Nothing)))
        ' True narrows the result to controls inside the item template.
        Assert.Equal({"EditRowButton"}, Names(Page.GetInsideControls("OrdersTable", True)))
        Assert.Empty(Page.GetInsideControls("", False))
        Assert.True(Page.HasTableControl())
        Assert.True(Page.HasRecordControl())
        Assert.False(Load(Comp("GoButton", "Button")).HasTableControl())
        Assert.False(Load(Comp("GoButton", "Button")).HasRecordControl())
        Assert.Equal("Grid", Page.GetAttributValueFromAttributeGroup("PanelStyle"))
        ' ATable has no PanelStyle, so the value comes from BTable; components lacking the
        ' attribute are passed over.
        Assert.Equal("Wide", Load(Comp("ATable", "Table") & Comp("BTable", "Table", "<PanelStyle>Wide</PanelStyle>")).GetAttributValueFromAttributeGroup("PanelStyle"))
        ' An attribute that no component has yields "" rather than Nothing.
        Assert.Equal("", Page.GetAttributValueFromAttributeGroup("RecordSource"))
        Assert.Equal("CustomerRecord", Page.GetFirstRecordPanel().Name)
        Assert.Equal("OrdersTable", Page.GetFirstTablePanel1().Name)
        Assert.Null(Load(Comp("GoButton", "Button")).GetFirstTablePanel1())
    End Sub

    <Fact>
    Public Sub ReadsOneComponentAndRefusesAnUnknownName()
        Assert.Equal("OrderID", Page.GetCompositorAttribute("OrderIDField", "Field"))
        ' The third argument is returned when the component lacks the attribute.
        Assert.Equal("none", Page.GetCompositorAttribute("OrderIDField", "Width", "none"))
        Assert.Equal("export", Page.GetCompositorPassthroughAttribute("ExportButton", "CssClass"))
        ' A field with no specified items yields Nothing, not an empty list.
        Assert.Null(Page.GetFVEnumerations("OrderIDField"))
        Assert.True(Page.IsGallery())
        Assert.Throws(Of ArgumentException)(Sub() Page.GetCompositor("Missing"))
        ' Passing True turns the missing-name error into a Nothing result; every other lookup here
        ' throws ArgumentException.
        Assert.Null(Page.GetCompositor("Missing", True))
        Assert.Throws(Of ArgumentException)(Sub() Page.GetCompositorAttribute("Missing", "Field"))
        Assert.Throws(Of ArgumentException)(Sub() Page.GetCompositorPassthroughAttribute("Missing", "CssClass"))
        Assert.Throws(Of ArgumentException)(Sub() Page.GetFVEnumerations("Missing"))
        Assert.Throws(Of ArgumentException)(Sub() Page.IsCompositorAttributeExisting("Missing", "Field"))
    End Sub

End Class
