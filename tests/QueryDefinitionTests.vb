Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports Xunit

Public Class QueryDefinitionTests

    ''' <summary>
    ''' Builds a clause from alternating key and value arguments, so the count must be even. For
    ''' example, Clause("Field", "Status", "TableAlias", "o") gives two entries. A later duplicate
    ''' key overwrites the earlier one. Values may be Nothing, as the Operand.Value test below uses,
    ''' but keys may not.
    ''' </summary>
    Private Shared Function Clause(ByVal ParamArray keysAndValues As String()) As Hashtable
        Dim attributes As New Hashtable
        For i As Integer = 0 To keysAndValues.Length - 1 Step 2
            attributes(keysAndValues(i)) = keysAndValues(i + 1)
        Next
        Return attributes
    End Function

    ''' <summary>
    ''' Reads clauses 1 to Count through GetWhereClause and joins each stored Position with its
    ''' Field, so one assertion checks both the slot order and the renumbered Position. For example,
    ''' a clause added at slot 1 without a Position reads "1:Status".
    ''' </summary>
    Private Shared Function Fields(ByVal query As QueryDefinition) As String()
        Return Enumerable.Range(1, query.whereClauses.Count).Select(Function(i) CStr(query.GetWhereClause(i)("Position")) & ":" & CStr(query.GetWhereClause(i)("Field"))).ToArray()
    End Function

    <Fact>
    Public Sub WhereClausesAreAddedUpdatedAndRemovedWithoutGaps()
        Dim query As New QueryDefinition()
        query.AddWhereClause(1, Clause("Field", "Status"))
        query.AddWhereClause(2, Clause("Field", "Total"))
        query.AddWhereClause(3, Clause("Field", "Region"))
        Assert.Throws(Of ArgumentException)(Sub() query.AddWhereClause(1, Clause("Field", "City")))

        ' The supplied Position "9" does not survive: the final assertion reads this clause as
        ' "1:Amount" once slot 1 is removed.
        query.UpdateWhereClause(2, Clause("Field", "Amount", "Position", "9"))
        Assert.Throws(Of ArgumentException)(Sub() query.UpdateWhereClause(4, Clause("Field", "City")))
        query.RemoveWhereClause(1)
        ' After one removal only two clauses remain, so slot 3 no longer exists.
        Assert.Throws(Of ArgumentException)(Sub() query.RemoveWhereClause(3))
        Assert.Equal({"1:Amount", "2:Region"}, Fields(query))
        ' A Function lambda is used because GetWhereClause returns a value.
        Assert.Throws(Of ArgumentException)(Function() query.GetWhereClause(3))
    End Sub

    <Fact>
    Public Sub AddWhereClauseDropsAClauseOnATableNameAndRefusesAnUnknownAlias()
        Dim query As New QueryDefinition()
        ' The second AddTableAlias for "o" neither throws nor replaces the entry, so "o" keeps
        ' mapping to Orders.
        query.AddTableAlias("o", "Orders")
        query.AddTableAlias("o", "Others")
        Assert.Equal("Orders", query.GetAllTableAliases()("o"))
        Assert.True(query.TableAliasExists("o"))

        ' A TableAlias that names the table rather than an alias is dropped without an error, so
        ' the count stays 0.
        query.AddWhereClause(1, Clause("Field", "Status", "TableAlias", "Orders"))
        Assert.Equal(0, query.whereClauses.Count)
        ' An alias that was never registered is refused outright.
        Assert.Throws(Of ArgumentException)(Sub() query.AddWhereClause(1, Clause("Field", "Status", "TableAlias", "x")))
        query.AddWhereClause(1, Clause("Field", "Status", "TableAlias", "o"))
        ' As with updates, the supplied Position "7" is replaced by the slot number 2.
        query.AddWhereClause(2, Clause("Field", "Total", "Position", "7"))
        Assert.Equal({"1:Status", "2:Total"}, Fields(query))

        query.RemoveTableAlias("o")
        Assert.False(query.TableAliasExists("o"))
        ' A second removal of the same alias throws rather than being ignored.
        Assert.Throws(Of ArgumentException)(Sub() query.RemoveTableAlias("o"))
    End Sub

    <Fact>
    Public Sub RemoveWhereClauseWithFormulaDropsEachMatchingFormulaAndRenumbers()
        Dim query As New QueryDefinition()
        query.AddWhereClause(1, Clause("Field", "A", "Operand.Type", "Formula", "Operand.Value", "Total > 5"))
        query.AddWhereClause(2, Clause("Field", "B", "Operand.Type", "Constant", "Operand.Value", "Total > 5"))
        query.AddWhereClause(3, Clause("Field", "C", "Operand.Type", "Formula", "Operand.Value", "TOTAL > 5"))
        query.AddWhereClause(4, Clause("Field", "D", "Operand.Type", "Formula", "Operand.Value", "Total > 9"))
        ' Matching ignores case ("total > 5" removes both "Total > 5" and "TOTAL > 5") and only
        ' touches clauses whose Operand.Type is Formula. B is a Constant with the same text and is
        ' kept, and D has another value and is kept. The two survivors are renumbered to 1 and 2.
        query.RemoveWhereClauseWithFormula("total > 5")
        Assert.Equal({"1:B", "2:D"}, Fields(query))
    End Sub

    <Fact>
    Public Sub AppendedClausesTakeTheirNewPositionAndRemovalsRenumberInTheOrderOfTheNumbers()
        Dim query As New QueryDefinition()
        query.AddWhereClause(1, Clause("Field", "Status"))
        query.AddWhereClause(2, Clause("Field", "Total"))
        Dim other As New QueryDefinition()
        other.AddWhereClause(1, Clause("Field", "Region"))
        ' The appended clause takes the next free slot, 3, so its Position is 3 rather than its
        ' old 1.
        query.AppendQueryDefinition(other)
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"))
        cd.setQueryDefinitionInCompositor("OrdersTable", query)
        Assert.Equal({"1:Status", "2:Total", "3:Region"}, Fields(Reload(cd).GetCompositor("OrdersTable").QueryDefinition))

        query = New QueryDefinition()
        ' Eleven clauses push positions into two digits. A text sort would place "10" before "2",
        ' so this checks that renumbering follows numeric order.
        For i As Integer = 1 To 11
            query.AddWhereClause(i, Clause("Field", "F" & i))
        Next
        query.RemoveWhereClause(1)
        ' A formula that matches nothing still leaves the earlier renumbering intact.
        query.RemoveWhereClauseWithFormula("none")
        ' Range(2, 10) yields F2 to F11, expected at positions 1 to 10. For example, F11 becomes
        ' "10:F11".
        Assert.Equal(Enumerable.Range(2, 10).Select(Function(i) (i - 1) & ":F" & i).ToArray(), Fields(query))
    End Sub

    <Fact>
    Public Sub AppendQueryDefinitionAddsOnlyNewAliasesAndClauses()
        Dim query As New QueryDefinition()
        query.AddTableAlias("o", "Orders")
        query.AddWhereClause(1, Clause("Field", "Status"))
        query.AddWhereClause(2, Clause("Field", "Code", "Operand.Type", "Constant", "Operand.Value", Nothing))
        Dim other As New QueryDefinition()
        other.AddTableAlias("o", "Others")
        other.AddTableAlias("c", "Customers")
        other.AddWhereClause(1, Clause("Field", "Status"))
        other.AddWhereClause(2, Clause("Field", "Region"))

        ' Alias "o" already exists, so only "c" is taken from other. The Status clause is also
        ' already present, so only Region is added, at slot 3.
        query.AppendQueryDefinition(other)
        ' Appending Nothing is a no-op, not an error.
        query.AppendQueryDefinition(Nothing)
        Assert.Equal("Orders", query.GetAllTableAliases()("o"))
        Assert.Equal("Customers", query.GetAllTableAliases()("c"))
        Assert.Equal({"1:Status", "2:Code", "3:Region"}, Fields(query))

        ' The probe must carry the Position the clause was given, here 2, and a Nothing operand
        ' value still matches.
        Assert.True(query.IsWhereClauseExist(Clause("Field", "Code", "Position", "2", "Operand.Type", "Constant", "Operand.Value", Nothing)))
        ' A probe that names Operator "=" still finds the Status clause, which was added without
        ' an Operator.
        Assert.True(query.IsWhereClauseExist(Clause("Field", "Status", "Position", "1", "Operator", "=")))
        ' Without a Position the same Field does not match.
        Assert.False(query.IsWhereClauseExist(Clause("Field", "Status")))
        Assert.False(query.IsWhereClauseExist(Nothing))
    End Sub

    <Fact>
    Public Sub WhereClausesKeepEveryOperatorOperandAndOptionThroughASave()
        ' Each of the 14 operators gets its own clause. The 8 operand types repeat through i Mod
        ' 8, CompareDFKA cycles through three values and IgnoreBlankString through two.
        Dim operators As String() = {"=", "<", "<=", ">", "!=", ">=", "IS NULL", "IS NOT NULL", "contains", "does not contain",
                                     "LIKE START_WITH", "LIKE END_WITH", "LIKE", "NOT LIKE"}
        Dim operandTypes As String() = {"Formula", "FieldReference", "QueryString", "Constant", "BuiltInFunction", "CustomFunction", "CurrentRow", "FieldCtrl"}
        Dim query As New QueryDefinition With {.Description = "Open orders"}
        query.AddTableAlias("o", "Orders")
        For i As Integer = 0 To operators.Length - 1
            query.AddWhereClause(i + 1, Clause("Field", "F" & i, "TableAlias", "o", "Operator", operators(i),
                "Operand.Type", operandTypes(i Mod operandTypes.Length), "Operand.Value", "v" & i, "ForeignKey", "FK" & i,
                "CompareDFKA", {"Default", "Yes", "No"}(i Mod 3), "IgnoreBlankString", {"Yes", "No"}(i Mod 2)))
        Next
        ' A last clause uses Origin and Radius, with no TableAlias or Operator, to check that
        ' those keys also round-trip.
        query.AddWhereClause(operators.Length + 1, Clause("Field", "Location", "Origin", "52.1,4.3", "Radius", "10",
            "CompareDFKA", "Default", "IgnoreBlankString", "No"))
        Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"))
        cd.setQueryDefinitionInCompositor("OrdersTable", query)
        Dim converted = ComponentDefinitionRoutines.ConvertToXmlQueryDefinition(query)
        ' Both counts are compared in one assertion: one WhereClause element per clause (15) and
        ' the single alias.
        Assert.Equal({query.whereClauses.Count, 1}, {converted.WhereClause.Length, converted.TableAliases.Length})

        Dim loaded As QueryDefinition = Reload(cd).GetCompositor("OrdersTable").QueryDefinition
        Assert.Equal("Open orders", loaded.Description)
        Assert.Equal("Orders", loaded.GetAllTableAliases()("o"))
        Assert.Equal(query.whereClauses.Count, loaded.whereClauses.Count)
        For i As Integer = 1 To query.whereClauses.Count
            Dim expected As IDictionary = query.GetWhereClause(i)
            Dim actual As IDictionary = loaded.GetWhereClause(i)
            ' Keys are compared after sorting because the order of Hashtable keys is not defined.
            Assert.Equal(expected.Keys.Cast(Of String)().OrderBy(Function(k) k), actual.Keys.Cast(Of String)().OrderBy(Function(k) k))
            For Each key As String In expected.Keys
                Assert.Equal(expected(key), actual(key))
            Next
        Next
    End Sub

    <Fact>
    Public Sub SavingRefusesAClauseValueTheFileCannotHold()
        ' The values are an unknown operator, an unknown operand type, CompareDFKA and
        ' IgnoreBlankString values outside the listed choices, and an unknown key.
        For Each bad As Hashtable In {Clause("Operator", "~"), Clause("Operand.Type", "Magic"), Clause("CompareDFKA", "Maybe"),
                                      Clause("IgnoreBlankString", "Maybe"), Clause("Colour", "Red")}
            ' A fresh query and definition per case keep one bad clause from affecting the next.
            Dim query As New QueryDefinition()
            query.AddWhereClause(1, bad)
            Dim cd As ComponentDefinition = Load(Comp("OrdersTable", "Table"))
            cd.setQueryDefinitionInCompositor("OrdersTable", query)
            ' AddWhereClause and setQueryDefinitionInCompositor accept these clauses, so the
            ' refusal only surfaces when the text is written.
            Assert.Throws(Of ArgumentException)(Function() cd.ToStrXml())
        Next
    End Sub

End Class
