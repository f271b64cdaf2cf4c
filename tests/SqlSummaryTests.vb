Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports Xunit

Public Class SqlSummaryTests

    ''' <summary>
    ''' Builds a SelectType with only the given members set. Omitted arguments leave Table,
    ''' TableAlias and SelectAs as Nothing and the operation as None, and the cases below rely on
    ''' those unset members to reach each rendering branch.
    ''' </summary>
    Private Shared Function Sel(ByVal field As String, Optional ByVal table As String = Nothing, Optional ByVal operation As SQLOperationType = SQLOperationType.None,
                                Optional ByVal tableAlias As String = Nothing, Optional ByVal selectAs As String = Nothing, Optional ByVal distinct As Boolean = False) As SelectType
        Return New SelectType With {.Field = field, .Table = table, .SQLOperation = operation, .TableAlias = tableAlias, .SelectAs = selectAs, .SetDistinct = distinct}
    End Function

    ''' <summary>
    ''' The rendered join condition puts LeftJoinContent before the equals sign and RightJoinContent
    ''' after it.
    ''' </summary>
    Private Shared Function Join(ByVal tableToJoin As String, ByVal left As JoinContentType, ByVal right As JoinContentType) As JoinType
        Return New JoinType With {.TableToJoin = tableToJoin, .LeftJoinContent = left, .RightJoinContent = right}
    End Function

    Private Shared Function Side(ByVal table As String, ByVal field As String, Optional ByVal tableAlias As String = Nothing) As JoinContentType
        Return New JoinContentType With {.Table = table, .Field = field, .TableAlias = tableAlias}
    End Function

    <Fact>
    Public Sub SummarisesSelectFromJoinAndGroupBy()
        ' The SUM select has a SelectAs with a space, so it comes out bracketed as [Order Total].
        ' It is left out of GROUP BY, so only Orders.OrderID reaches the check below. Items are
        ' separated by a comma, then CRLF and a tab.
        Dim selects As SelectType() = {Sel("Total", "Orders", SQLOperationType.SUM, selectAs:="Order Total"), Sel("OrderID", "Orders")}
        ' Both selects are qualified with Orders because the last argument, Customers, names a
        ' different table.
        Assert.Equal("SELECT:" & vbCrLf & vbTab & "Sum(Orders.Total) AS [Order Total]," & vbCrLf & vbTab & "Orders.OrderID",
                     ComponentDefinitionRoutines.GetSelectString(False, selects, Nothing, "Customers"))
        Assert.Equal("FROM:" & vbCrLf & vbTab & "Orders", ComponentDefinitionRoutines.GetFromString(False, "Orders"))
        ' The right side's alias o2 appears twice: after the joined table as "Orders AS o2", and
        ' as the qualifier in the condition. The unaliased left side keeps its table name.
        Dim joins As JoinsListType() = {New JoinsListType With {.Join = {Join("Orders", Side("Customers", "CustomerID"), Side("Orders", "CustomerID", "o2"))}}}
        Assert.Equal("INNER JOIN:" & vbCrLf & vbTab & "Orders AS o2 ON Customers.CustomerID = o2.CustomerID",
                     ComponentDefinitionRoutines.GetJoinString(joins))
        Assert.Equal("GROUP BY" & vbTab & "Orders.OrderID", ComponentDefinitionRoutines.GetGroupByString(selects))
    End Sub

    <Fact>
    Public Sub EncodeEntityBracketsSpacesAndReservedWordsAndShowsUniqueTableNames()
        ' A part containing a space gets brackets, and only that part.
        Assert.Equal("dbo.[Order Details]", ComponentDefinitionRoutines.EncodeEntity("dbo.Order Details"))
        ' Spaces around each part are trimmed before the check, and the part order also comes out
        ' bracketed.
        Assert.Equal("Sales.[order]", ComponentDefinitionRoutines.EncodeEntity("Sales. order "))
        Assert.Equal("dbo.[Order Details]", ComponentDefinitionRoutines.EncodeEntity("dbo.[Order Details]"))
        Assert.Equal("[Orders]", ComponentDefinitionRoutines.EncodeEntity("[Orders]"))
        ' Brackets that are not needed are removed, while the bracketed single name [Orders] above
        ' is kept as is.
        Assert.Equal("dbo.Orders", ComponentDefinitionRoutines.EncodeEntity("[dbo].[Orders]"))
        Assert.Equal("dbo.[Order Details]", ComponentDefinitionRoutines.EncodeEntity("[dbo].[Order Details]"))
        ' With True the brackets are dropped entirely, even around a name with a space.
        Assert.Equal("FROM:" & vbCrLf & vbTab & "dbo.Order Details", ComponentDefinitionRoutines.GetFromString(True, "[dbo].[Order Details]"))
    End Sub

    <Fact>
    Public Sub GetSelectStringCoversTopStarAliasesDistinctAndEachOperation()
        ' TOP goes on its own line before *, and a Nothing select list yields *, as an empty array
        ' does below.
        Assert.Equal("SELECT:" & vbCrLf & vbTab & "TOP 10" & vbCrLf & vbTab & "*", ComponentDefinitionRoutines.GetSelectString(True, Nothing, "10", "Orders"))
        Assert.Equal("SELECT:" & vbCrLf & vbTab & "*", ComponentDefinitionRoutines.GetSelectString(True, New SelectType() {}, Nothing, "Orders"))
        ' The last argument to GetSelectString is Orders, so Discount and Tax come out
        ' unqualified. Their table or alias matches Orders, while o.Total is qualified by its
        ' alias o. A field that already contains a dot is kept as written. An empty field under
        ' COUNT becomes *, a Nothing field under MAX shows only the table, and DISTINCT goes
        ' inside the brackets.
        Dim cases As New Dictionary(Of String, SelectType) From {
            {"Count(*)", Sel("", operation:=SQLOperationType.COUNT)},
            {"Max(Orders)", Sel(Nothing, "Orders", SQLOperationType.MAX)},
            {"o.Total", Sel("Total", "Orders", tableAlias:="o")},
            {"o.Amount", Sel("o.Amount", tableAlias:="o")},
            {"Tax", Sel("Tax", tableAlias:="Orders")},
            {"Discount", Sel("Discount", "Orders")},
            {"Count(DISTINCT Customers.CustomerID)", Sel("CustomerID", "Customers", SQLOperationType.COUNT, distinct:=True)},
            {"Avg(Price)", Sel("Price", operation:=SQLOperationType.AVG)},
            {"Min(Price) AS Lowest", Sel("Price", operation:=SQLOperationType.MIN, selectAs:="Lowest")},
            {"[Order].Quantity", Sel("Quantity", "Order")}}
        For Each expected As KeyValuePair(Of String, SelectType) In cases
            Assert.Equal(expected.Key, ComponentDefinitionRoutines.GetSelectString(expected.Value, "Orders"))
        Next
        ' A Nothing select renders as an empty string, not as *.
        Assert.Equal("", ComponentDefinitionRoutines.GetSelectString(Nothing, "Orders"))
    End Sub

    <Fact>
    Public Sub GetJoinStringUsesAliasesAndKeepsDottedFields()
        ' An alias replaces the table name on whichever side it is given.
        Assert.Equal("Orders ON c.CustomerID = Orders.CustomerID",
                     ComponentDefinitionRoutines.GetJoinString(Join("Orders", Side("Customers", "CustomerID", "c"), Side("Orders", "CustomerID"))))
        Assert.Equal("Orders ON Orders.CustomerID = cu.ID",
                     ComponentDefinitionRoutines.GetJoinString(Join("Orders", Side("Orders", "CustomerID"), Side("Customers", "ID", "cu"))))
        ' Fields that are already dotted are kept as written, and their table names are ignored.
        Assert.Equal("Orders ON c.CustomerID = o.CustomerID",
                     ComponentDefinitionRoutines.GetJoinString(Join("Orders", Side("Customers", "c.CustomerID"), Side("Orders", "o.CustomerID"))))
        Assert.Equal("", ComponentDefinitionRoutines.GetJoinString(CType(Nothing, JoinType)))

        ' The Nothing list, the list with no Join array and the Nothing join inside the array are
        ' all skipped. The two remaining joins share one INNER JOIN: header, each on its own
        ' tab-indented line.
        Dim lists As JoinsListType() = {Nothing, New JoinsListType(), New JoinsListType With {.Join = {Nothing,
            Join("Orders", Side("Customers", "ID"), Side("Orders", "CustomerID")), Join("Lines", Side("Orders", "ID"), Side("Lines", "OrderID"))}}}
        Assert.Equal("INNER JOIN:" & vbCrLf & vbTab & "Orders ON Customers.ID = Orders.CustomerID" & vbCrLf & vbTab & "Lines ON Orders.ID = Lines.OrderID",
                     ComponentDefinitionRoutines.GetJoinString(lists))
        ' With no joins to show, no header is written either.
        Assert.Equal("", ComponentDefinitionRoutines.GetJoinString(New JoinsListType() {}))
        Assert.Equal("", ComponentDefinitionRoutines.GetJoinString({New JoinsListType()}))
    End Sub

    <Fact>
    Public Sub GetGroupByStringListsOnlySelectsWithoutAnAggregate()
        ' If every select is an aggregate, the result is empty and carries no GROUP BY header.
        Assert.Equal("", ComponentDefinitionRoutines.GetGroupByString({Sel("Total", "Orders", SQLOperationType.SUM)}))
        Assert.Equal("", ComponentDefinitionRoutines.GetGroupByString(Nothing))
        ' Each non-aggregate select is listed. An alias is preferred over the table name, SelectAs
        ' over the qualified field, and a dotted field is kept as written. Entries are joined by "
        ' AND", then CRLF and a tab, and the header is followed by a tab with no colon.
        Dim selects As SelectType() = {Sel("Region", "Orders"), Sel("Total", "Orders", SQLOperationType.SUM), Sel("City", "Customers", tableAlias:="c"),
                                       Sel("Zone", "Areas", selectAs:="Area"), Sel("o.Status", "Orders")}
        Assert.Equal("GROUP BY" & vbTab & "Orders.Region AND" & vbCrLf & vbTab & "c.City AND" & vbCrLf & vbTab & "Area AND" & vbCrLf & vbTab & "o.Status",
                     ComponentDefinitionRoutines.GetGroupByString(selects))
    End Sub

End Class
