' Stand-in for BaseClasses, the maker's run-time library, which no package registry serves. It
' holds only the members that the CDF library calls.
'
' Rule of BaseTableNamingManager: a unique table name is the name the database itself gives a
' table, its schema and its table each in square brackets and joined by one dot, such as
' "[dbo].[Order Details]". Any other text, "Orders", "dbo.Orders" or "[Orders]", is not a unique
' name. Its display text is the two parts without their brackets, "dbo.Order Details", or the
' table part alone when the schema is not asked for.

Namespace Global.BaseClasses.Utils

    Public NotInheritable Class StringUtils
        Private Sub New()
        End Sub

        Public Shared Function InvariantEquals(ByVal a As String, ByVal b As String, ByVal ignoreCase As Boolean) As Boolean
            Return String.Equals(a, b, If(ignoreCase, StringComparison.InvariantCultureIgnoreCase, StringComparison.InvariantCulture))
        End Function

        Public Shared Function InvariantLCase(ByVal s As String) As String
            If s Is Nothing Then
                Return Nothing
            End If
            Return s.ToLowerInvariant()
        End Function
    End Class

End Namespace

Namespace Global.BaseClasses.Configuration

    Public Class DatabaseConnection
        Public Property DatabaseServerDisplayName As String
    End Class

End Namespace

Namespace Global.BaseClasses.Data

    Public NotInheritable Class BaseTableNamingManager
        Private Shared ReadOnly UniqueNamePattern As New Text.RegularExpressions.Regex("^\[([^\[\]]+)\]\.\[([^\[\]]+)\]$")

        Private Sub New()
        End Sub

        Public Shared Function IsTableUniqueName(ByVal name As String) As Boolean
            Return name IsNot Nothing AndAlso UniqueNamePattern.IsMatch(name)
        End Function

        Public Shared Function GetSchemaAndTableDisplayText(ByVal uniqueName As String, ByVal includeSchema As Boolean) As String
            Dim parts As Text.RegularExpressions.Match = UniqueNamePattern.Match(uniqueName)
            If Not parts.Success Then
                Throw New ArgumentException(uniqueName & " is not a unique table name")
            End If
            If includeSchema Then
                Return parts.Groups(1).Value & "." & parts.Groups(2).Value
            End If
            Return parts.Groups(2).Value
        End Function

        ''' <summary>
        ''' The table as the readable FROM summary names it: the schema and table of a unique
        ''' name, any other name as it is.
        ''' </summary>
        Public Shared Function GetFROMTableForProforma(ByVal tableName As String) As String
            If IsTableUniqueName(tableName) Then
                Return GetSchemaAndTableDisplayText(tableName, True)
            End If
            Return tableName
        End Function
    End Class

End Namespace
