Imports System.IO
Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Xunit

Public Class SubstitutionTests

    <Fact>
    Public Sub SubstitutionVariablesAreMadeFromBindingsAndKeptThroughASave()
        Using folder As New TempFolder()
            ' Write returns the full path, and the saved Title variable is expected to hold it in
            ' Filevalue.
            Dim titleFile As New FileInfo(folder.Write("Title.txt", "Orders"))
            Dim source As New SubstitutionVariableInformation("Table", "Orders", "Northwind", "Orders") With {.ServerName = "db1", .DatabaseName = "Northwind"}
            ' Keys pair a type with a name. The Page binding is a plain string, while the Data
            ' binding carries database details that end up in the Server, Database and Table
            ' members.
            Dim bindings As New Hashtable From {{New TypeNameHashkey("Page", "Title"), "All orders"}, {New TypeNameHashkey("Data", "Source"), source}}
            Dim cd As ComponentDefinition = Load(Comp("Parameters", "ParameterBinding"))
            Dim parameters As ComponentAttributeGroup = cd.GetCompositor("Parameters")
            ' The second table maps variable names to files, so only Title gets a Filevalue and
            ' Source is left with Nothing.
            parameters.SubstitutionVariables = parameters.CreateSubstitutionVariables(bindings, New Hashtable From {{"Title", titleFile}})

            ' Reload writes the definition to XML and parses it again, so the checks show that the
            ' variables survive a save.
            Dim saved As Generated.SubstitutionsTypeVariable() = Reload(cd).GetCompositor("Parameters").SubstitutionVariables
            Dim title As Generated.SubstitutionsTypeVariable = saved.Single(Function(v) v.Name = "Title")
            Assert.Equal({"Page", "All orders", titleFile.FullName}, {title.Type, title.Value, title.Filevalue})
            Dim data As Generated.SubstitutionsTypeVariable = saved.Single(Function(v) v.Name = "Source")
            Assert.Equal({"Data", "Orders", "db1", "Northwind", "Orders", Nothing}, {data.Type, data.Value, data.Server, data.Database, data.Table, data.Filevalue})
        End Using
        ' Empty binding and file tables produce an empty variable list.
        Assert.Empty(New ComponentAttributeGroup("Parameters", "ParameterBinding").CreateSubstitutionVariables(New Hashtable, New Hashtable))
    End Sub

    <Fact>
    Public Sub ServerDisplayNameFallsBackToTheConnectionThenTheServerName()
        ' With no connection and no explicit value, the server name is shown.
        Dim info As New SubstitutionVariableInformation("Table", "Orders") With {.ServerName = "db1"}
        Assert.Equal("db1", info.ServerDisplayName)
        ' A connection's display name takes precedence over ServerName.
        info.Connection = New DatabaseConnection With {.DatabaseServerDisplayName = "Main database"}
        Assert.Equal("Main database", info.ServerDisplayName)
        ' Once ServerDisplayName is set explicitly, even to an empty string, that value is
        ' returned over both fallbacks.
        info.ServerDisplayName = ""
        Assert.Equal("", info.ServerDisplayName)
    End Sub

    <Fact>
    Public Sub TypeNameHashkeysMatchByTypeAndName()
        ' A Nothing type matches an empty one. A key with an empty type whose name is "Page.Title"
        ' finds the Page/Title entry, the same text ToString produces. A different type with the
        ' same name finds nothing.
        Dim table As New Hashtable From {{New TypeNameHashkey("Page", "Title"), 1}, {New TypeNameHashkey("", "Name"), 2}}
        Assert.Equal(1, table(New TypeNameHashkey("Page", "Title")))
        Assert.Equal(2, table(New TypeNameHashkey(Nothing, "Name")))
        Assert.Equal(1, table(New TypeNameHashkey("", "Page.Title")))
        Assert.Null(table(New TypeNameHashkey("Data", "Title")))
        Assert.Equal("Page.Title", New TypeNameHashkey("Page", "Title").ToString())
        ' Comparing with Nothing, or with a string equal to the key's text, gives False.
        Assert.False(New TypeNameHashkey("Page", "Title").Equals(Nothing))
        Assert.False(New TypeNameHashkey("Page", "Title").Equals("Page.Title"))
    End Sub

End Class
