' Supplies page-code substitution values for rich text editor settings and builds a readable SQL
' summary text from designer select and join definitions. getDefaultRTEValue turns a parameter
' name into an app option lookup, a fixed value or the fallback "Default". Its table-size cases
' read CurrentTablePanelStyle, which is shared static state, so a caller must set it before asking
' for them. The summary builders emit labelled sections (SELECT:, FROM:, INNER JOIN:, GROUP BY)
' with tab-indented entries; the list overloads hand each item to a single-item overload. Every
' name passes through EncodeEntity, which brackets dotted parts that contain spaces or match
' IsReservedSQLKeyword.
Imports System.Xml.Serialization

Imports System.IO
Imports System.Text
Imports BaseClasses.Data

Partial Public Class ComponentDefinitionRoutines

    ''' <summary>
    ''' Shared by every caller of the class, so the value set last is the one getDefaultRTEValue
    ''' uses when it picks the table height and width option nodes.
    ''' </summary>
    Private Shared _currentTablePanelStyle As String
    ''' <summary>
    ''' Written after each section header's line break so the first entry gets the same tab indent
    ''' as the entries that follow it.
    ''' </summary>
    Public Const SQLDataLineSeparator As String = vbTab
    Public Const SQLKeyWordSeparator As String = ""


    ''' <summary>
    ''' Must be assigned before getDefaultRTEValue is asked for RichTextEditorTableDefaultHeight or
    ''' RichTextEditorTableDefaultWidth, since those cases pass it to
    ''' SharedUtils.DoFieldLabelsGoInRepeater.
    ''' </summary>
    Public Shared Property CurrentTablePanelStyle() As String
        Get
            Return _currentTablePanelStyle
        End Get
        Set(ByVal value As String)
            _currentTablePanelStyle = value

        End Set
    End Property

    'Used for pagecode substitutions
    Public Shared Function getDefaultRTEValue(ByVal param As String, Optional ByVal deviceSize As Constants.DeviceSizeEnum = Constants.DeviceSizeEnum.full) As String
        ' Read only to test for Nothing in the RTEShowRecordToolbar and HTMLEncodeValue cases; the
        ' other lookups call GalvaVik.Designer.AppInfoSettings.Current directly.
        Dim appOpts As AppInfoSettings = AppInfoSettings.Current

        Dim opts As String
        Dim lang As String

        ' A parameter name that matches no case drops out of the Select and gets "Default" at the
        ' end of the function.
        Select Case param
            Case "RichTextEditorRecordDefaultWidth"
                Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Width", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTERecordControls", deviceSize)
            Case "RichTextEditorRecordDefaultHeight"
                Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Height", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTERecordControls", deviceSize)
            Case "RichTextEditorPanelType"
                Return "Table"
            Case "RichTextEditorTableDefaultHeight"
                ' The LabelsInRepeater option node is used only for the full device size when the
                ' current panel style puts labels in the repeater; every other device size reads
                ' the plain RTETableControls node.
                If SharedUtils.DoFieldLabelsGoInRepeater(CurrentTablePanelStyle) AndAlso deviceSize = Constants.DeviceSizeEnum.full Then
                    Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Height", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControlsLabelsInRepeater", deviceSize)
                Else
                    Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Height", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControls", deviceSize)
                End If

            Case "RichTextEditorTableDefaultWidth"
                If SharedUtils.DoFieldLabelsGoInRepeater(CurrentTablePanelStyle) AndAlso deviceSize = Constants.DeviceSizeEnum.full Then
                    Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Width", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControlsLabelsInRepeater", deviceSize)
                Else
                    Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("Width", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControls", deviceSize)
                End If
            Case "RichTextEditorType"
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("RichTextEditor", "GeneralAppOptions/WebPageOptions/RichTextEditorControls", deviceSize)
                ' A missing or empty editor option falls back to "ASP Multi-line".
                If IsNothing(opts) OrElse opts = "" Then
                    Return "ASP Multi-line"
                Else
                    Return opts
                End If
            Case "RichTextEditorConfigFile"
                Return ""
            Case "RTEMaxHeight"
                Return "1280"
            Case "RTEMinHeight"
                Return "150"
            Case "RTEMaxWidth"
                Return "1920"
            Case "RTEMinWidth"
                Return "280"
            Case "RTEAspDefaultHeight"
                Return "6"
            Case "RTEShowRecordToolbar"
                ' With no current settings object the toolbar is shown, and no option lookup is
                ' attempted.
                If IsNothing(appOpts) Then
                    Return "True"
                End If
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("RichTextMenuToolbar", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTERecordControls", deviceSize)
                ' In VB, comparing Nothing with "" is True, so a missing option returns "True" as
                ' well as an empty one.
                If opts = "" Then
                    Return "True"
                Else
                    Return opts
                End If
            Case "RTEShowTableToolbar"
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("RichTextMenuToolbar", "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControls", deviceSize)
                ' Unlike the record toolbar case, the raw option is returned with no default, so
                ' it can be empty.
                Return opts

            Case "RTEHTMLEncodeDefault"
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("DisplayTextAs", "GeneralAppOptions/TextControls", deviceSize)
                ' Reduces the option to a boolean string: empty or "HTML source" gives "True", and
                ' any other value, for example "Text", gives "False".
                If opts = "" Then
                    Return "True"
                ElseIf opts = "HTML source" Then
                    Return "True"
                Else
                    Return "False"
                End If
            Case "HTMLEncodeValue"
                If IsNothing(appOpts) Then
                    Return "True"
                Else
                    ' Unlike RTEHTMLEncodeDefault, this returns the option text itself rather than
                    ' "True" or "False" whenever it is non-empty.
                    opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("DisplayTextAs", "GeneralAppOptions/TextControls", deviceSize)
                    If opts = "" Then
                        Return "True"
                    Else
                        Return opts
                    End If
                End If
            Case "RTEThreshold"
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("RichTextEditorThreshold", "GeneralAppOptions/WebPageOptions/RichTextEditorControls", deviceSize)
                Return opts

            Case "RTEHTMLThreshold"
                opts = GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("RichTextThreshold", "GeneralAppOptions/TextControls", deviceSize)
                Return opts

            Case "Language"
                ' The DesignerUICulture session item must be present, because ToString is called
                ' on it directly; getLanguageCode turns its string into the returned code.
                lang = GalvaVik.Designer.SessionState.Item("DesignerUICulture").ToString
                Return getLanguageCode(lang)
            Case "LanguageDirection"
                ' Checks the app theme directory option at full device size; only a right-to-left
                ' theme gives "rtl".
                If (SharedUtils.IsAppThemeRightToLeft(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, Constants.DeviceSizeEnum.full), Nothing)) Then
                    Return "rtl"
                End If
                Return "ltr"
        End Select
        Return "Default"

    End Function

    Private Shared Function IsReservedSQLKeyword(ByVal str As String) As Boolean
        ' A Static local in a Shared function is initialised once and then kept for later calls.
        ' The entries are upper case, covering statement keywords, built-in function names,
        ' operators and type names.
        Static sqlReservedWordsList() As String = {
            "ADD", "ALTER", "AS", "ASC", "AUTHORIZATION", "BACKUP", "BEGIN", "BREAK", "BROWSE", "BULK",
            "BY", "CASCADE", "CHECK", "CHECKPOINT", "CLOSE", "CLUSTERED", "COLUMN", "COMMIT", "COMMITTED", "COMPUTE",
            "CONFIRM", "CONSTRAINT", "CONTAINS", "CONTINUE", "CONTROLROW", "CREATE", "CROSS", "CURRENT", "CURRENT_DATE", "CURRENT_TIME",
            "CURSOR", "DATABASE", "DBCC", "DEALLOCATE", "DECLARE", "DEFAULT", "DELETE", "DENY", "DESC", "DISK",
            "DISTINCT", "DISTRIBUTED", "DROP", "DUMMY", "DUMP", "ELSE", "END", "ERRLVL", "ERROREXIT", "ESCAPE",
            "EXCEPT", "EXEC", "EXECUTE", "EXIT", "FETCH", "FILE", "FILLFACTOR", "FLOPPY", "FOR", "FOREIGN",
            "FREETEXT", "FROM", "FULL", "FUNCTION", "GO", "GOTO", "GRANT", "GROUP", "HAVING", "HOLDLOCK",
            "IDENTITY_INSERT", "IDENTITYCOL", "IF", "INDEX", "INNER", "INSERT", "INTERSECT", "INTO", "IS", "ISOLATION",
            "JOIN", "KEY", "KILL", "LEVEL", "LINENO", "LOAD", "MIRROREXIT", "NEXT", "NOCHECK", "NONCLUSTERED",
            "NULL", "OF", "OFF", "OFFSETS", "ON", "ONCE", "ONLY", "OPEN", "OPENDATASOURCE", "OPTION",
            "ORDER", "OUTER", "OVER", "PERCENT", "PERM", "PERMANENT", "PIPE", "PLAN", "PREPARE", "PRIMARY",
            "PRINT", "PRIVILEGES", "PROC", "PROCEDURE", "PROCESSEXIT", "PUBLIC", "RAISERROR", "READ", "READTEXT", "RECONFIGURE",
            "REFERENCES", "REPEATABLE", "REPLICATION", "RESTORE", "RESTRICT", "RETURNS", "RETURN", "REVOKE", "ROLLBACK", "ROWCOUNT",
            "ROWGUIDCOL", "RULE", "SAVE", "SCHEMA", "SELECT", "SERIALIZABLE", "SET", "SETUSER", "SHUTDOWN", "STATISTICS",
            "TABLE", "TAPE", "TEMP", "TEMPORARY", "TEXTSIZE", "THEN", "TO", "TOP", "TRAN", "TRANSACTION",
            "TRIGGER", "TRUNCATE", "TSEQUAL", "UNCOMMITTED", "UNION", "UNIQUE", "UPDATE", "UPDATETEXT", "USE", "VALUES",
            "VIEW", "WAITFOR", "WHEN", "WHERE", "WHILE", "WITH", "WORK", "WRITETEXT", "ABS", "ACOS",
            "APP_NAME", "ASCII", "ASIN", "ATAN", "ATN2", "AVG", "CASE", "CAST", "CEILING", "CHARINDEX",
            "COALESCE", "COL_LENGTH", "COL_NAME", "COLUMNPROPERTY", "CONTAINSTABLE", "CONVERT", "COS", "COT", "COUNT", "CURRENT_TIMESTAMP",
            "CURRENT_USER", "CURSOR_STATUS", "DATABASEPROPERTY", "DATALENGTH", "DATEADD", "DATEDIFF", "DATENAME", "DATEPART", "DAY", "DB_ID",
            "DB_NAME", "DEGREES", "DIFFERENCE", "EXP", "FILE_ID", "FILE_NAME", "FILEGROUP_ID", "FILEGROUP_NAME", "FILEGROUPPROPERTY", "FILEPROPERTY",
            "FLOOR", "FORMATMESSAGE", "FREETEXTTABLE", "FULLTEXTCATALOGPROPERTY", "FULLTEXTSERVICEPROPERTY", "GETANSINULL", "GETDATE", "GROUPING", "HOST_ID", "HOST_NAME",
            "IDENT_INCR", "IDENT_SEED", "IDENTITY", "INDEX_COL", "INDEXPROPERTY", "IS_MEMBER", "IS_SRVROLEMEMBER", "ISDATE", "ISNULL", "ISNUMERIC",
            "LEFT", "LEN", "LOG", "LOG10", "LOWER", "LTRIM", "MAX", "MIN", "MONTH", "NEWID",
            "NULLIF", "OBJECT_ID", "OBJECT_NAME", "OBJECTPROPERTY", "OPENQUERY", "OPENROWSET", "PARSENAME", "PATINDEX", "PERMISSIONS", "PI",
            "POWER", "QUOTENAME", "RADIANS", "RAND", "REPLACE", "REPLICATE", "REVERSE", "RIGHT", "ROUND", "RTRIM",
            "SCOPE_IDENTITY", "SESSION_USER", "SIGN", "SIN", "SOUNDEX", "SPACE", "SQRT", "SQUARE", "STATS_DATE", "STDEV",
            "STDEVP", "STR", "STUFF", "SUBSTRING", "SUM", "SUSER_ID", "SUSER_NAME", "SUSER_SID", "SUSER_SNAME", "SYSTEM_USER",
            "TAN", "TEXTPTR", "TEXTVALID", "TYPEPROPERTY", "UNICODE", "UPPER", "USER", "USER_ID", "USER_NAME", "VAR",
            "VARP", "YEAR", "ALL", "AND", "ANY", "BETWEEN", "EXISTS", "IN", "LIKE", "NOT",
            "OR", "SOME", "BIGINT", "BINARY", "BIT", "CHAR", "CHARACTER", "DATETIME", "DEC", "DECIMAL",
            "DOUBLE", "FLOAT", "INT", "INTEGER", "IMAGE", "LONG", "MONEY", "NATIONAL", "NCHAR", "NTEXT",
            "NUMBER", "NVARCHAR", "PRECISION", "RAW", "REAL", "ROWVERSION", "SINGLE", "SMALLDATETIME", "SMALLINT", "SMALLMONEY",
            "TEXT", "TIMESTAMP", "TINYINT", "UNIQUEIDENTIFIER", "VARBINARY", "VARCHAR", "VARCHAR2", "VARYING"}
        ' Upper-casing the input first makes the match case-insensitive; for example "order"
        ' becomes "ORDER" and matches. Contains scans the array linearly.
        Return sqlReservedWordsList.Contains(str.ToUpperInvariant)
    End Function

    Public Shared Function EncodeEntity(ByVal entity As String) As String
        ' Unique table names are first turned into their schema-and-table display text, so the
        ' bracketing below applies to that text.
        If BaseTableNamingManager.IsTableUniqueName(entity) Then
            entity = BaseTableNamingManager.GetSchemaAndTableDisplayText(entity, True)
        End If
        Dim onlyTableName() As String
        ' Each dot-separated part is handled on its own; for example "dbo.Order Details" becomes
        ' "dbo.[Order Details]" and "sales.order" becomes "sales.[order]".
        onlyTableName = entity.Split(New String() {"."}, StringSplitOptions.None)
        Dim displayTableName As String
        displayTableName = ""
        Dim start As Boolean
        start = True
        Dim element As String
        For Each element In onlyTableName
            element = element.Trim
            If element.Contains(" ") OrElse ComponentDefinitionRoutines.IsReservedSQLKeyword(element) Then
                ' Parts that already start with "[" and end with "]" are left as they are, so
                ' encoding an encoded name does not double the brackets.
                If Not (element.StartsWith("[") AndAlso element.EndsWith("]")) Then
                    element = "[" & element & "]"
                End If
            End If
            ' Only the second and later parts get a leading dot, which rebuilds the dotted form
            ' without a trailing separator.
            If start Then
                start = False
            Else
                element = "." + element
            End If
            displayTableName = displayTableName & element
        Next
        Return displayTableName
    End Function

    Public Shared Function GetSelectString(ByVal isQuery As Boolean, ByVal selects() As GalvaVik.Designer.Cdf.Generated.SelectType, ByVal topRecords As String, ByVal fromTable As String) As String
        Dim str As String
        str = "SELECT:" & vbCrLf
        str += SQLDataLineSeparator
        ' Adds TOP on its own indented line before the column list; only Nothing skips it.
        If Not IsNothing(topRecords) Then
            str += "TOP " & topRecords & vbCrLf & vbTab
        End If
        ' With no select items the list is "*"; for example topRecords "10" gives "SELECT:", a
        ' line break, a tab, "TOP 10", another line break and tab, then "*".
        If selects Is Nothing OrElse selects.Length = 0 Then
            str += "*"
            Return str
        End If
        Dim first As Boolean
        first = True

        Dim sel As GalvaVik.Designer.Cdf.Generated.SelectType
        Dim sqlstring As String
        For Each sel In selects
            If first Then
                first = False
            Else
                ' Items after the first are put on new tab-indented lines with a leading comma.
                str += "," + vbCrLf + vbTab
            End If
            sqlstring = GetSelectString(sel, fromTable)
            If sqlstring <> "" Then
                str += sqlstring
            End If
        Next
        Return str
    End Function

    Public Shared Function GetSelectString(ByVal sel As GalvaVik.Designer.Cdf.Generated.SelectType, ByVal fromTable As String) As String
        If sel Is Nothing Then
            Return ""
        End If

        Dim field As String
        field = ""

        ' A select with no field selects the whole table: "*" for COUNT, otherwise the encoded
        ' table name.
        If sel.Field = "" Then
            If sel.SQLOperation = Generated.SQLOperationType.COUNT Then
                field = "*"
            Else
                field = EncodeEntity(sel.Table)
            End If

        ElseIf sel.TableAlias <> "" Then
            'use table alias
            If sel.Field.StartsWith(sel.TableAlias & ".") OrElse sel.TableAlias = fromTable Then
                field = EncodeEntity(sel.Field)
            Else
                field = EncodeEntity(sel.TableAlias) & "." & EncodeEntity(sel.Field)
            End If
        Else
            field = ""
            ' Prefixes the table only when the field is not already dotted and the table differs
            ' from the FROM table; for example Table "Orders", Field "OrderID", FROM "Customers"
            ' gives "Orders.OrderID".
            If sel.Table <> "" AndAlso sel.Field.IndexOf(".") < 0 AndAlso sel.Table <> fromTable Then
                'Performance improvement: we don't need the table name in the Select string if it's the same as the FROM table
                field = EncodeEntity(sel.Table) & "."
            End If
            field = field & EncodeEntity(sel.Field)

        End If
        ' add a DISTINCT clause if requested
        If sel.SetDistinct = True Then
            ' DISTINCT is added before the aggregate wrap, so it ends up inside it; for example a
            ' distinct COUNT of "Id" gives "Count(DISTINCT Id)".
            field = "DISTINCT " & field
        End If

        Select Case sel.SQLOperation
            Case Generated.SQLOperationType.None
                ' none 
            Case Generated.SQLOperationType.AVG
                field = "Avg(" & field & ")"
            Case Generated.SQLOperationType.COUNT
                'if SetDistinct is true, don't nest around a second time here
                field = "Count(" & field & ")"

            Case Generated.SQLOperationType.MAX
                field = "Max(" & field & ")"
            Case Generated.SQLOperationType.MIN
                field = "Min(" & field & ")"
            Case Generated.SQLOperationType.SUM
                field = "Sum(" & field & ")"
        End Select

        If sel.SelectAs <> "" Then
            ' The output alias is encoded too, so an alias with a space such as "Total Amount" is
            ' written as "[Total Amount]".
            field = field & " AS " & EncodeEntity(sel.SelectAs)
        End If
        Return field
    End Function

    Public Shared Function GetFromString(ByVal isQuery As Boolean, ByVal tableName As String) As String
        Dim str As String
        str = "FROM:" & vbCrLf
        str += SQLDataLineSeparator
        ' The table text comes from BaseTableNamingManager.GetFROMTableForProforma, not from
        ' EncodeEntity.
        str = str + BaseTableNamingManager.GetFROMTableForProforma(tableName)
        Return str
    End Function

    ''' <summary>
    ''' Flattens every JoinsListType and its Join array into one section; Nothing lists, Nothing
    ''' joins and joins that yield empty text are skipped.
    ''' </summary>
    Public Shared Function GetJoinString(ByVal joins() As Generated.JoinsListType) As String
        If joins Is Nothing OrElse joins.Length = 0 Then
            Return ""
        End If

        Dim str As String
        str = ""
        Dim jlt As Generated.JoinsListType
        Dim join As Generated.JoinType
        Dim sqlstring As String
        For Each jlt In joins
            If Not IsNothing(jlt) AndAlso Not IsNothing(jlt.Join) Then
                For Each join In jlt.Join
                    If Not IsNothing(join) Then
                        sqlstring = GetJoinString(join)
                        If sqlstring <> "" Then
                            ' The "INNER JOIN:" header is written only once the first non-empty
                            ' join appears, so with no usable joins the result stays "".
                            If str = "" Then
                                str = "INNER JOIN:" & vbCrLf
                            End If
                            str = str + vbTab & sqlstring & vbCrLf
                        End If
                    End If
                Next
            End If
        Next
        ' TrimEnd removes the line break after the last join so the section ends on its text.
        Return str.TrimEnd()
    End Function

    ''' <summary>
    ''' Produces "Table [AS alias] ON left.field = right.field"; the right-hand alias replaces the
    ''' right table name as the ON qualifier.
    ''' </summary>
    Public Shared Function GetJoinString(ByVal join As Generated.JoinType) As String
        Dim str As String
        str = ""
        If IsNothing(join) Then
            Return str
        End If
        Dim leftTable As String
        Dim rightTable As String
        Dim tableAlias As String
        Dim leftEncodedTable As String
        Dim rightEncodedTable As String

        leftTable = join.LeftJoinContent.Table
        rightTable = join.RightJoinContent.Table
        tableAlias = ""
        ' The AS clause is written only when the right side is the table being joined; for example
        ' TableToJoin "Orders", right Table "Orders" with alias "O" and field "CustomerID", and
        ' left Table "Customers" with field "ID" give "Orders AS O ON Customers.ID =
        ' O.CustomerID".
        If join.RightJoinContent.TableAlias <> "" Then
            If rightTable = join.TableToJoin Then
                'we may have a many-to-one relationship. Must use table alias name in SQL text
                tableAlias = " AS " & join.RightJoinContent.TableAlias
            End If
            rightTable = join.RightJoinContent.TableAlias

        End If
        If join.LeftJoinContent.TableAlias <> "" Then
            leftTable = join.LeftJoinContent.TableAlias
        End If

        ' After encoding, each " _" sequence is turned into a dot; a trailing dot is added so the
        ' qualifier can go straight in front of the field.
        leftEncodedTable = EncodeEntity(leftTable).Replace(" _", ".") & "."
        rightEncodedTable = EncodeEntity(rightTable).Replace(" _", ".") & "."

        ' A field with a dot after its first character is already qualified, so its side gets no
        ' table prefix.
        If join.LeftJoinContent.Field.IndexOf(".") > 0 Then
            leftEncodedTable = ""
        End If
        If join.RightJoinContent.Field.IndexOf(".") > 0 Then
            rightEncodedTable = ""
        End If

        str = str & EncodeEntity(join.TableToJoin).Replace(" _", ".") & tableAlias & " ON " & leftEncodedTable & EncodeEntity(join.LeftJoinContent.Field).Replace("_.", ".").Replace("_.", ".").Replace(" _", ".") & " = " & rightEncodedTable & EncodeEntity(join.RightJoinContent.Field).Replace("_.", ".").Replace(" _", ".")

        Return str
    End Function

    ''' <summary>
    ''' Lists only the selects with no SQL operation, joined by " AND" on new tab-indented lines
    ''' after "GROUP BY" and a tab; when there are no selects or all are aggregates the result is
    ''' "".
    ''' </summary>
    Public Shared Function GetGroupByString(ByVal selects() As GalvaVik.Designer.Cdf.Generated.SelectType) As String
        Dim str As String
        str = ""
        If selects Is Nothing OrElse selects.Length = 0 Then
            Return str
        End If
        Dim first As Boolean
        first = True

        Dim sel As GalvaVik.Designer.Cdf.Generated.SelectType
        For Each sel In selects
            If sel.SQLOperation = Generated.SQLOperationType.None Then
                If first Then
                    first = False
                    str = "GROUP BY" & vbTab
                Else
                    str += " AND" + vbCrLf + vbTab
                End If

                ' A select with an output alias is grouped by that alias; otherwise the field is
                ' qualified by its table alias or, if it is not dotted, by its table, even when
                ' that table is the FROM table.
                If sel.SelectAs = "" Then
                    If sel.TableAlias = "" Then
                        If sel.Table <> "" AndAlso sel.Field.IndexOf(".") < 0 Then
                            str = str & EncodeEntity(sel.Table) & "."
                        End If
                    Else
                        str = str & EncodeEntity(sel.TableAlias) & "."
                    End If
                    str = str + EncodeEntity(sel.Field)
                Else
                    str = str & EncodeEntity(sel.SelectAs)
                End If
            End If
        Next
        Return str
    End Function

End Class
