Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

''' <summary>
''' Lists the panels of a CDF with their fields, marks the first panel with a CSS class and saves
''' the result: Example cdfPath outputPath.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns 1 when fewer than two arguments are given or the first path fails the CDF check, and
    ''' 0 after the file is saved.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: Example <cdf path> <output path>")
            Return 1
        End If
        If Not ComponentDefinition.IsFileOK(New IO.FileInfo(args(0))) Then
            Console.Error.WriteLine(args(0) & " is not a component definition file.")
            Return 1
        End If

        Dim cdf As ComponentDefinition = ComponentDefinitionCache.GetComponentDefinition(args(0), False)
        Dim panels As ComponentAttributeGroup() = cdf.GetPanels()
        For Each panel As ComponentAttributeGroup In panels
            Console.WriteLine(panel.Type & " panel " & panel.Name & " on table " & panel.TableName)
            ' Fields are looked up by the panel's name, so each panel's fields print indented
            ' under its own header line.
            For Each field As ComponentAttributeGroup In cdf.GetFieldValues(panel.Name)
                Console.WriteLine("    field " & field.Name & " shows " & field.FieldName)
            Next
        Next

        ' Without this guard, an empty panel list would make panels(0) throw. In that case the
        ' definition is saved with no CssClass set.
        If panels.Length > 0 Then
            cdf.CreateOrUpdateCompositorPassthroughAttribute(panels(0).Name, "CssClass", "example-panel")
        End If
        cdf.PrintToFile(args(1))
        Console.WriteLine("Saved " & args(1))
        Return 0
    End Function

End Module
