Partial Public Class ComponentDefinitionRoutines

    ''' <summary>
    ''' Turns serialized event bindings into ProducerConsumerPair items, keeping their order. A
    ''' missing array gives an empty list rather than Nothing, so callers can enumerate the
    ''' result without a null check.
    ''' </summary>
    Public Shared Function ConvertFromXmlEventBindings(xmlEventBindings As Generated.EventBindingType()) As IList
        ' IsNothing tests only the array reference. A present but empty array skips this branch,
        ' the loop below runs zero times, and the caller still gets an empty list sized for the
        ' elements it will never hold.
        If IsNothing(xmlEventBindings) Then
            Return New ArrayList(0)
        End If

        Dim eventBindings As IList
        ' The capacity equals the array length, so the list never has to grow. After the loop its
        ' Count equals xmlEventBindings.Length, because each serialized binding adds exactly one
        ' pair and none are skipped.
        eventBindings = New ArrayList(xmlEventBindings.Length)

        ' xeb takes the type EventBindingType from the array. A Nothing slot in the array fails
        ' with NullReferenceException when Producer is read, so every element of the serialized
        ' array must be present.
        For Each xeb In xmlEventBindings
            ' Each binding becomes a new ProducerConsumerPair built from its two members. The list
            ' therefore holds pair objects rather than the serialized ones, which is the element
            ' type ConvertToXmlEventBindings casts back to when saving.
            Dim pairs = New ComponentDefinitionTypes.ProducerConsumerPair(xeb.Producer, xeb.Consumer)
            eventBindings.Add(pairs)
        Next

        ' The result is typed only as IList. ConvertFromXmlCompositor stores it in eventBindings
        ' unchanged, and the same list later comes back through ConvertToXmlEventBindings on save.
        Return eventBindings
    End Function

    ''' <summary>
    ''' Inverse of ConvertFromXmlEventBindings. Nothing and an empty list both return Nothing,
    ''' so a component with no bindings serializes with the element left out rather than as an
    ''' empty element.
    ''' </summary>
    Public Shared Function ConvertToXmlEventBindings(eventBindings As IList) As Generated.EventBindingType()
        ' Nothing is tested on its own first because Count cannot be read on a Nothing list. Only
        ' after this guard is it safe to look at the element count.
        If eventBindings Is Nothing Then
            Return Nothing
        End If

        ' Returning Nothing here, instead of a zero-length array, is what lets
        ' ConvertToXmlCompositor leave EventBindings unset for a component whose binding list
        ' exists but is empty.
        If eventBindings.Count = 0 Then
            Return Nothing
        End If

        ' The declared upper bound is Count minus one, which gives exactly Count slots. For
        ' example, three bindings make an array indexed 0 to 2, and the loop below fills each slot
        ' once.
        Dim xmlEventBindings = New Generated.EventBindingType(eventBindings.Count - 1) {}

        ' i is the next free slot. It advances once per element, so after a normal exit it equals
        ' Count and no slot is left Nothing.
        Dim i As Integer = 0

        ' Every element must be a ProducerConsumerPair. Any other element type makes this For
        ' Each cast throw InvalidCastException part way through the conversion.
        For Each eb As ComponentDefinitionTypes.ProducerConsumerPair In eventBindings
            Dim xeb As Generated.EventBindingType
            xeb = New Generated.EventBindingType
            xeb.Producer = eb.Producer
            xeb.Consumer = eb.Consumer
            ' Each new binding is stored at position i. The output order therefore follows the
            ' list's enumeration order, the same order ConvertFromXmlEventBindings used when it
            ' built the list.
            xmlEventBindings(i) = xeb
            i = i + 1
        Next

        Return xmlEventBindings
    End Function

    'Convert operator from boolean test (='name=Status, value=Closed') to Cdf.Generated string values 
    '(<WhereClause is='Status', operator='='>Closed</WhereClause>)
    Public Shared Function ConvertToXmlOperatorType(ByVal [operator] As String) As Generated.QueryOperatorType
        ' Text must match one of these spellings exactly. The schema-generated member names
        ' (Item, Item1, Item2 and so on) do not show which symbol they stand for, so this
        ' table and ConvertFromXmlOperatorType are the only record of the pairing and must be
        ' edited together. For example, ">" becomes Item1, and Item1 reads back as ">".
        Select Case [operator]
            ' The operator text is compared as a whole string. Padding such as " = " or a trailing
            ' space does not match any case here and falls through to Case Else, which throws.
            Case "="
                Return Generated.QueryOperatorType.Item
            Case "<"
                Return Generated.QueryOperatorType.lessThan
            Case "<="
                Return Generated.QueryOperatorType.lessThanOrEqualTo
            Case ">"
                Return Generated.QueryOperatorType.Item1
            Case "!="
                Return Generated.QueryOperatorType.Item2
            Case ">="
                Return Generated.QueryOperatorType.Item3
            ' The null tests and the LIKE forms are made of several words. The single spaces
            ' between those words are part of the text that must match, so "IS  NULL" with two
            ' spaces is rejected.
            Case "IS NULL"
                Return Generated.QueryOperatorType.[null]
            Case "IS NOT NULL"
                Return Generated.QueryOperatorType.null1
            Case "contains"
                Return Generated.QueryOperatorType.contains
            Case "does not contain"
                Return Generated.QueryOperatorType.contains1
            Case "LIKE START_WITH"
                Return Generated.QueryOperatorType.startsWith
            Case "LIKE END_WITH"
                Return Generated.QueryOperatorType.endsWith
            Case "LIKE"
                Return Generated.QueryOperatorType.like
            Case "NOT LIKE"
                Return Generated.QueryOperatorType.like1

            Case Else
                ' Operator text outside this list throws instead of falling back to a default,
                ' so a clause with an unknown operator cannot be saved.
                Throw New ArgumentException("Operator " & [operator] & " is not yet supported in ConvertToXmlOperatorType")
        End Select
    End Function

    'Convert operator from Cdf.Generated.QueryOperatorType to boolean format (e.g. "=", "<", ">=")
    Private Shared Function ConvertFromXmlOperatorType(ByVal xmlOperator As Generated.QueryOperatorType) As String
        ' Reverse of ConvertToXmlOperatorType. Item4 and Item5 have no entry in the forward
        ' table and read back as "<" and "<=". A read-then-write round trip therefore stores
        ' them as lessThan and lessThanOrEqualTo.
        Select Case xmlOperator
            Case Generated.QueryOperatorType.Item
                Return "="
            Case Generated.QueryOperatorType.lessThan
                Return "<"
            Case Generated.QueryOperatorType.lessThanOrEqualTo
                Return "<="
            Case Generated.QueryOperatorType.Item1
                Return ">"
            Case Generated.QueryOperatorType.Item2
                Return "!="
            Case Generated.QueryOperatorType.Item3
                Return ">="
            Case Generated.QueryOperatorType.[null]
                Return "IS NULL"
            Case Generated.QueryOperatorType.null1
                Return "IS NOT NULL"
            Case Generated.QueryOperatorType.contains
                Return "contains"
            Case Generated.QueryOperatorType.contains1
                Return "does not contain"
            Case Generated.QueryOperatorType.startsWith
                Return "LIKE START_WITH"
            Case Generated.QueryOperatorType.endsWith
                Return "LIKE END_WITH"
            Case Generated.QueryOperatorType.like
                Return "LIKE"
            Case Generated.QueryOperatorType.like1
                Return "NOT LIKE"
            Case Generated.QueryOperatorType.Item4
                Return "<"
            Case Generated.QueryOperatorType.Item5
                Return "<="
            ' This case is reached by any value outside the listed members, for example an integer
            ' cast to QueryOperatorType that names no member. Loading such a clause through
            ' ConvertFromXmlWhereClause then throws and stops the whole query definition.
            Case Else
                Throw New ArgumentException("Operator " & xmlOperator.ToString() & " is not yet supported in ConvertFromXmlOperatorType")
        End Select
    End Function

    ''' <summary>
    ''' Maps an operand type name back to OperandValueType. ConvertFromXmlWhereClause writes the
    ''' name with Enum.GetName, so these strings must stay equal to the enum member names. A new
    ''' enum member needs a case here, or saving a clause that uses it throws.
    ''' </summary>
    Private Shared Function ConvertToXmlOperandValueType(ByVal operandType As String) As Generated.OperandValueType
        Select Case operandType
            Case "Formula"
                Return Generated.OperandValueType.Formula
            Case "FieldReference"
                Return Generated.OperandValueType.FieldReference
            Case "QueryString"
                Return Generated.OperandValueType.QueryString
            Case "Constant"
                Return Generated.OperandValueType.Constant
            Case "BuiltInFunction"
                Return Generated.OperandValueType.BuiltInFunction
            Case "CustomFunction"
                Return Generated.OperandValueType.CustomFunction
            Case "CurrentRow"
                Return Generated.OperandValueType.CurrentRow
            Case "FieldCtrl"
                Return Generated.OperandValueType.FieldCtrl
            ' Empty text also lands here. ConvertToXmlWhereClause turns a Nothing Operand.Type
            ' value into an empty string, and this case throws on it, so a clause whose operand
            ' type name was lost cannot be saved.
            Case Else
                Throw New ArgumentException("Operand type " & operandType & " is not yet supported in ConvertToXmlOperandValueType")
        End Select
    End Function

    ''' <summary>
    ''' Accepts only the names ConvertFromXmlWhereClause produces by calling ToString on
    ''' CompareDFKAType. Any other text throws.
    ''' </summary>
    Private Shared Function ConvertToXmlCompareDFKA(ByVal compareDFKA As String) As Generated.CompareDFKAType
        Select Case compareDFKA
            ' The brackets in [Default] only escape the Visual Basic keyword. The text matched is
            ' Default, which is exactly what ToString returns for that member in
            ' ConvertFromXmlWhereClause.
            Case "Default"
                Return Generated.CompareDFKAType.[Default]
            Case "Yes"
                Return Generated.CompareDFKAType.Yes
            Case "No"
                Return Generated.CompareDFKAType.No
            ' Empty text from a Nothing value also reaches this case, so a CompareDFKA entry with
            ' no value stops the whole where clause from being built.
            Case Else
                Throw New ArgumentException("CompareDFKA " & compareDFKA & " is not yet supported in ConvertToXmlCompareDFKA")
        End Select
    End Function

    ''' <summary>
    ''' Same contract for IgnoreBlankStringType: only "Yes" and "No" survive a round trip.
    ''' </summary>
    Private Shared Function ConvertToXmlIgnoreBlankString(ByVal ignoreBlankString As String) As Generated.IgnoreBlankStringType
        Select Case ignoreBlankString
            Case "Yes"
                Return Generated.IgnoreBlankStringType.Yes
            Case "No"
                Return Generated.IgnoreBlankStringType.No
            ' As with CompareDFKA, a Nothing value arrives here as empty text and is rejected.
            ' Only the two member names written by ToString in ConvertFromXmlWhereClause pass.
            Case Else
                Throw New ArgumentException("Ignore Blank String " & ignoreBlankString & " is not yet supported in ConvertToXmlIgnoreBlankString")
        End Select
    End Function

    ''' <summary>
    ''' Flattens a where clause into a Hashtable keyed by attribute name. Any key added here
    ''' must also be accepted by ConvertToXmlWhereClause, which throws on any other key. Members
    ''' that are Nothing are left out instead of being stored as Nothing.
    ''' </summary>
    Public Shared Function ConvertFromXmlWhereClause(xmlWhereClause As Generated.WhereClauseType) As IDictionary
        Dim clauseAttributes As IDictionary
        ' A Hashtable keeps no key order, so ConvertToXmlWhereClause must not depend on the order
        ' in which the keys are added below. Each key is added at most once in this method, so Add
        ' never meets a duplicate key.
        clauseAttributes = New Hashtable
        ' xmlWhereClause itself must not be Nothing. The first member read below would throw
        ' NullReferenceException, and nothing in this method guards against it.
        If xmlWhereClause.Field IsNot Nothing Then
            clauseAttributes.Add("Field", xmlWhereClause.Field)
        End If
        ' Position is stored as text here. ConvertFromXmlQueryDefinition separately parses the
        ' same member with Int32.Parse to get the clause's integer key, so the value appears in
        ' two places.
        If xmlWhereClause.Position IsNot Nothing Then
            clauseAttributes.Add("Position", xmlWhereClause.Position)
        End If
        ' A clause with Origin set is stored without an Operator key, so the result never
        ' holds both. Writing such a clause back leaves Operator at the enum's default value.
        If xmlWhereClause.Origin Is Nothing Then
            ' Operator is a value type and always holds some value. ConvertFromXmlOperatorType
            ' throws for a value outside its table, so one such clause stops the whole load.
            clauseAttributes.Add("Operator", ConvertFromXmlOperatorType(xmlWhereClause.Operator))
        End If
        If xmlWhereClause.TableAlias IsNot Nothing Then
            clauseAttributes.Add("TableAlias", xmlWhereClause.TableAlias)
        End If
        If xmlWhereClause.Operand IsNot Nothing Then
            ' Enum.GetName returns Nothing when Operand.Type holds no defined member. The stored
            ' Nothing comes back as empty text in ConvertToXmlWhereClause, and
            ' ConvertToXmlOperandValueType then throws on it.
            Dim strval As String
            ' The operand type is kept as its enum member name so that
            ' ConvertToXmlOperandValueType can map it back.
            strval = [Enum].GetName(GetType(Generated.OperandValueType), xmlWhereClause.Operand.Type)
            clauseAttributes.Add("Operand.Type", strval)
            ' Operand.Value is added even when it is Nothing, because a Hashtable accepts Nothing
            ' values. On the way back ConvertToXmlWhereClause turns that Nothing into an empty
            ' string, so a missing operand value returns as empty text.
            clauseAttributes.Add("Operand.Value", xmlWhereClause.Operand.Value)
        End If
        If xmlWhereClause.ForeignKey IsNot Nothing Then
            ' ForeignKey is flattened to its ToString text. ConvertToXmlWhereClause assigns the
            ' text straight back to ForeignKey, with no parsing on either side.
            clauseAttributes.Add("ForeignKey", xmlWhereClause.ForeignKey.ToString())
        End If
        ' CompareDFKA and IgnoreBlankString are value types, so these two keys are always
        ' present, holding the member names.
        clauseAttributes.Add("CompareDFKA", xmlWhereClause.CompareDFKA.ToString())
        clauseAttributes.Add("IgnoreBlankString", xmlWhereClause.IgnoreBlankString.ToString())
        If xmlWhereClause.Origin IsNot Nothing Then
            ' Origin is tested twice in this method from opposite sides. Above, a present Origin
            ' suppresses the Operator key; here the same condition adds the Origin key itself.
            clauseAttributes.Add("Origin", xmlWhereClause.Origin)
        End If
        If xmlWhereClause.Radius IsNot Nothing Then
            clauseAttributes.Add("Radius", xmlWhereClause.Radius)
        End If
        ' When every optional member is absent, the result still holds three keys: Operator,
        ' CompareDFKA and IgnoreBlankString. That is the smallest dictionary this method can
        ' return.
        Return clauseAttributes
    End Function

    ''' <summary>
    ''' Builds a WhereClauseType from attributes made by ConvertFromXmlWhereClause or the
    ''' designer. Any key outside the cases below, or a Nothing key, throws ArgumentException,
    ''' so the dictionary must hold clause attributes only.
    ''' </summary>
    Public Shared Function ConvertToXmlWhereClause(clauseAttributes As IDictionary) As Generated.WhereClauseType
        Dim tempWhere As Generated.WhereClauseType
        ' Members that no key names keep the values the generated constructor gives them. For a
        ' value-type member such as Operator that is the enum's default value, not Nothing.
        tempWhere = New Generated.WhereClauseType()
        ' Operand is created before the loop because Hashtable order is not defined.
        ' Operand.Value may be visited before Operand.Type, and both assignments need the
        ' object to exist already.
        If clauseAttributes.Contains("Operand.Type") Or clauseAttributes.Contains("Operand.Value") Then
            tempWhere.Operand = New Generated.OperandType
        End If

        ' clauseAttributes must not be Nothing. The Contains calls above already read it and would
        ' throw NullReferenceException before the loop is reached.
        For Each where As DictionaryEntry In clauseAttributes
            ' A Hashtable cannot hold a Nothing key, so this guard and its Else branch matter only
            ' when the caller passes another IDictionary implementation that allows one.
            If Not where.Key Is Nothing Then
                Dim val As String
                ' val is reset on each pass. A local declared inside the loop keeps its value from
                ' one pass to the next, so without this reset an entry with a Nothing value would
                ' take the previous entry's text.
                val = ""
                ' A Nothing value is passed on as empty text. String members take it as it is,
                ' while the enum converters reject it and throw.
                If Not where.Value Is Nothing Then
                    val = where.Value.ToString
                End If
                ' Keys are matched by their ToString text. Any key object whose text is one of
                ' these names is accepted, not only String keys.
                Select Case where.Key.ToString
                    Case "Position"
                        tempWhere.Position = val
                    Case "Field"
                        tempWhere.Field = val
                    Case "TableAlias"
                        tempWhere.TableAlias = val
                    Case "Operator"
                        ' Operator text goes through ConvertToXmlOperatorType, which throws on
                        ' anything outside its table. An empty string coming from a Nothing value
                        ' therefore throws here too.
                        tempWhere.[Operator] = ConvertToXmlOperatorType(val)
                    Case "Operand.Type"
                        ' Operand was created before the loop whenever either Operand key is
                        ' present, so this member access cannot meet a Nothing Operand, whatever
                        ' order the keys are enumerated in.
                        tempWhere.Operand.Type = ConvertToXmlOperandValueType(val)
                    Case "Operand.Value"
                        ' Operand.Value keeps the raw text. An empty string here may stand for a
                        ' value that was Nothing before the round trip, since both end up the
                        ' same.
                        tempWhere.Operand.Value = val
                    Case "ForeignKey"
                        tempWhere.ForeignKey = val
                    Case "CompareDFKA"
                        ' CompareDFKA and IgnoreBlankString both need the exact member names.
                        ' ConvertFromXmlWhereClause always writes them, so a dictionary that came
                        ' from it always passes both converters.
                        tempWhere.CompareDFKA = ConvertToXmlCompareDFKA(val)
                    Case "IgnoreBlankString"
                        tempWhere.IgnoreBlankString = ComponentDefinitionRoutines.ConvertToXmlIgnoreBlankString(val)
                    Case "Origin"
                        tempWhere.Origin = val
                    Case "Radius"
                        tempWhere.Radius = val
                    Case Else
                        ' A key from another dictionary, such as a component attribute, stops the
                        ' conversion here. The partly built object is thrown away along with the
                        ' members already set.
                        Throw New ArgumentException("Attribute " & where.Key.ToString & " is not supported for WhereClause")
                End Select
            Else
                Throw New ArgumentException("Empty attribute is not supported for WhereClause")
            End If
        Next
        ' The order of enumeration does not change the result, because each key sets a different
        ' member and Operand exists before the loop starts.
        Return tempWhere
    End Function

    ''' <summary>
    ''' Rebuilds the designer query definition in three steps: description, then table aliases,
    ''' then where clauses keyed by their Position.
    ''' </summary>
    Public Shared Function ConvertFromXmlQueryDefinition(xmlQueryDef As Generated.QueryDefinitionType) As ComponentDefinitionTypes.QueryDefinition
        Dim tempQueryDef As ComponentDefinitionTypes.QueryDefinition
        ' xmlQueryDef must not be Nothing. Description is read from it at once, before any member
        ' is checked.
        tempQueryDef = New ComponentDefinitionTypes.QueryDefinition()
        tempQueryDef.Description = xmlQueryDef.Description
        If xmlQueryDef.TableAliases IsNot Nothing Then
            Dim myTableAlias As Generated.AliasType
            ' Aliases are passed to AddTableAlias one by one in array order. What happens to a
            ' repeated alias name is left to AddTableAlias itself.
            For Each myTableAlias In xmlQueryDef.TableAliases
                tempQueryDef.AddTableAlias(myTableAlias.AliasName, myTableAlias.TableName)
            Next
        End If
        If xmlQueryDef.WhereClause IsNot Nothing Then
            Dim where As Generated.WhereClauseType
            ' Each clause is flattened by ConvertFromXmlWhereClause, so besides a bad Position, an
            ' unlisted operator value also throws from inside this loop.
            For Each where In xmlQueryDef.WhereClause
                ' Position must be integer text. A Nothing or non-numeric Position makes
                ' Int32.Parse throw and stops the whole load. The same Position also stays
                ' inside the clause attributes.
                tempQueryDef.AddWhereClause(Int32.Parse(where.Position), ComponentDefinitionRoutines.ConvertFromXmlWhereClause(where))
            Next
        End If
        Return tempQueryDef
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing definition so that the element is omitted.
    ''' </summary>
    Public Shared Function ConvertToXmlQueryDefinition(queryDef As ComponentDefinitionTypes.QueryDefinition) As Generated.QueryDefinitionType
        If queryDef Is Nothing Then Return Nothing

        Dim tempQueryDef As Generated.QueryDefinitionType
        tempQueryDef = New Generated.QueryDefinitionType()
        ' Description is copied as it stands, Nothing included, so a definition without a
        ' description saves without one.
        tempQueryDef.Description = queryDef.Description

        ' where clauses
        Dim i As Integer
        i = 0
        Dim obj As Object
        Dim entry As DictionaryEntry
        Dim where As IDictionary
        ' With no where clauses the upper bound is minus one, which in Visual Basic makes a
        ' zero-length array rather than Nothing. WhereClause is therefore never Nothing after this
        ' line, unlike TableAliases below. whereClauses itself must not be Nothing.
        tempQueryDef.WhereClause = New Generated.WhereClauseType(queryDef.whereClauses.Count - 1) {}
        ' Each entry of whereClauses is a DictionaryEntry whose Value is the attribute
        ' dictionary of one clause. The key is not written, because Position travels inside
        ' the attributes. Output order follows the enumeration order of whereClauses.
        For Each obj In queryDef.whereClauses
            entry = DirectCast(obj, DictionaryEntry)
            ' The Value is converted to IDictionary without an explicit cast. A value of any other
            ' type fails at run time with InvalidCastException at this line.
            where = entry.Value
            ' One clause with an unsupported key throws from ConvertToXmlWhereClause and ends the
            ' conversion of the whole definition, not just that clause.
            tempQueryDef.WhereClause(i) = ConvertToXmlWhereClause(where)
            i = i + 1
        Next

        'table alias
        Dim tempTableAlias As Generated.AliasType
        Dim tableAlias As IDictionary
        ' GetAllTableAliases must return a dictionary and not Nothing, because its Count is read
        ' on the next line with no check.
        tableAlias = queryDef.GetAllTableAliases()
        ' Aliases are written only when at least one exists; otherwise TableAliases stays
        ' Nothing and the element is left out. Each key is the alias name and each value the
        ' table name, and both must be strings or DirectCast throws.
        If tableAlias.Count > 0 Then
            tempQueryDef.TableAliases = New Generated.AliasType(tableAlias.Count - 1) {}
            ' i is set back to zero because it still holds the where-clause count from the loop
            ' above, which would place the first alias past the end of the array.
            i = 0
            For Each obj In tableAlias
                entry = DirectCast(obj, DictionaryEntry)
                tempTableAlias = New GalvaVik.Designer.Cdf.Generated.AliasType()
                ' The alias name comes from the key and the table name from the value. This is the
                ' reverse of ConvertFromXmlQueryDefinition, which passes AliasName first and
                ' TableName second to AddTableAlias.
                tempTableAlias.AliasName = DirectCast(entry.Key, String)
                tempTableAlias.TableName = DirectCast(entry.Value, String)
                tempQueryDef.TableAliases(i) = tempTableAlias
                i = i + 1
            Next
        End If

        Return tempQueryDef
    End Function

    ''' <summary>
    ''' Converts each query dictionary in list order. querys must not be Nothing, and each
    ''' element must be an IDictionary shaped like the output of ConvertFromXMLQuery.
    ''' </summary>
    Public Shared Function ConvertToXmlQuerys(querys As ArrayList) As Generated.QueryType()
        ' A List collects the results, so the array is sized only when ToArray runs. An empty
        ' querys gives a zero-length array rather than Nothing.
        Dim qrys As New List(Of Generated.QueryType)
        Dim query As IDictionary
        ' The loop variable is typed IDictionary, so each ArrayList element is cast as it is read.
        ' An element of another type throws InvalidCastException before ConvertToXMLQuery is
        ' called for it.
        For Each query In querys
            qrys.Add(ConvertToXMLQuery(query))
        Next

        Return qrys.ToArray
    End Function

    ''' <summary>
    ''' A missing array yields an empty list, never Nothing.
    ''' </summary>
    Public Shared Function ConvertFromXmlQuerys(xmlQuerys As Generated.QueryType()) As ArrayList
        Dim querys As New ArrayList()
        If xmlQuerys IsNot Nothing Then
            Dim xmlQuery As Generated.QueryType
            ' Each QueryType becomes one Hashtable through ConvertFromXMLQuery, in array order, so
            ' an index in the result matches the same index in the XML array. A Nothing element
            ' throws inside ConvertFromXMLQuery.
            For Each xmlQuery In xmlQuerys
                querys.Add(ConvertFromXMLQuery(xmlQuery))
            Next xmlQuery
        End If
        Return querys
    End Function

    ''' <summary>
    ''' Only members that are present become keys, so consumers test with Contains before
    ''' reading.
    ''' </summary>
    Shared Function ConvertFromXMLQuery(xmlQuery As Generated.QueryType) As IDictionary
        Dim resQuery As IDictionary
        resQuery = New Hashtable
        If xmlQuery.ForeignKeyName IsNot Nothing Then
            resQuery.Add("ForeignKeyName", xmlQuery.ForeignKeyName)
        End If
        If xmlQuery.LeftQueryContent IsNot Nothing Then
            ' Left and right content become nested dictionaries. ConvertToXMLQuery casts them back
            ' to IDictionary, so the nested values must stay dictionaries while the designer holds
            ' them.
            resQuery.Add("LeftQueryContent", ConvertFromXMLQueryContent(xmlQuery.LeftQueryContent))
        End If
        If xmlQuery.RightQueryContent IsNot Nothing Then
            resQuery.Add("RightQueryContent", ConvertFromXMLQueryContent(xmlQuery.RightQueryContent))
        End If
        ' A query with all three members absent yields an empty Hashtable. ConvertToXMLQuery turns
        ' that back into a QueryType with all three members Nothing.
        Return resQuery
    End Function

    ''' <summary>
    ''' Inverse of ConvertFromXMLQuery. Absent keys leave the matching member Nothing.
    ''' </summary>
    Shared Function ConvertToXMLQuery(query As IDictionary) As Generated.QueryType
        Dim xmlQuery As New Generated.QueryType()
        If query.Contains("ForeignKeyName") Then
            ' A ForeignKeyName key whose value is Nothing passes Contains and then throws on
            ' ToString. ConvertFromXMLQuery never stores such an entry, but other code that fills
            ' the dictionary could.
            xmlQuery.ForeignKeyName = query("ForeignKeyName").ToString
        End If
        If query.Contains("LeftQueryContent") Then
            ' CType to IDictionary throws if the value is some other type. A Nothing value passes
            ' the cast and then fails inside ConvertToXMLQueryContent at its first Contains call.
            xmlQuery.LeftQueryContent = ConvertToXMLQueryContent(CType(query("LeftQueryContent"), IDictionary))
        End If
        If query.Contains("RightQueryContent") Then
            xmlQuery.RightQueryContent = ConvertToXMLQueryContent(CType(query("RightQueryContent"), IDictionary))
        End If
        Return xmlQuery
    End Function

    ''' <summary>
    ''' Type text other than Control, TableField or Unknown leaves Type at its default enum
    ''' value instead of throwing.
    ''' </summary>
    Shared Function ConvertToXMLQueryContent(queryContent As IDictionary) As Generated.QueryContentType
        Dim xmlQueryContent As New Generated.QueryContentType()
        ' AndAlso keeps ToString from being called on a Nothing Type value. A Nothing or unmatched
        ' Type is treated the same way: the member keeps its default.
        If queryContent.Contains("Type") AndAlso queryContent("Type") IsNot Nothing Then
            Select Case queryContent("Type").ToString
                Case "Control"
                    xmlQueryContent.Type = GalvaVik.Designer.Cdf.Generated.QueryContentTypeType.Control
                Case "TableField"
                    xmlQueryContent.Type = GalvaVik.Designer.Cdf.Generated.QueryContentTypeType.TableField
                Case "Unknown"
                    xmlQueryContent.Type = GalvaVik.Designer.Cdf.Generated.QueryContentTypeType.Unknown
            End Select
        End If
        If queryContent.Contains("Prefix") Then
            ' Prefix and Suffix have no Nothing check like the one Type has. A present key whose
            ' value is Nothing throws on ToString.
            xmlQueryContent.Prefix = queryContent("Prefix").ToString
        End If
        If queryContent.Contains("Suffix") Then
            xmlQueryContent.Suffix = queryContent("Suffix").ToString
        End If
        Return xmlQueryContent
    End Function

    ''' <summary>
    ''' Type is added only for the three known members. Prefix and Suffix are added only when
    ''' set.
    ''' </summary>
    Shared Function ConvertFromXMLQueryContent(xmlQueryContent As Generated.QueryContentType) As IDictionary
        Dim queryContent As IDictionary
        queryContent = New Hashtable
        ' Type is a value type and always holds some value. Only the three listed members produce
        ' a Type key, so any other value is dropped on load and comes back as the default on save.
        Select Case xmlQueryContent.Type
            Case Generated.QueryContentTypeType.Control
                queryContent.Add("Type", "Control")
            Case Generated.QueryContentTypeType.TableField
                queryContent.Add("Type", "TableField")
            Case Generated.QueryContentTypeType.Unknown
                queryContent.Add("Type", "Unknown")
        End Select
        ' Prefix and Suffix keys appear only when their members are set, matching the Contains
        ' tests in ConvertToXMLQueryContent.
        If xmlQueryContent.Prefix IsNot Nothing Then
            queryContent.Add("Prefix", xmlQueryContent.Prefix)
        End If
        If xmlQueryContent.Suffix IsNot Nothing Then
            queryContent.Add("Suffix", xmlQueryContent.Suffix)
        End If
        Return queryContent
    End Function

    ''' <summary>
    ''' Builds an attribute group from one serialized component. Common members are copied
    ''' first, and the Select Case then adds the members that belong to the component's type.
    ''' The type must have a case, or ArgumentException is thrown, so a new ComponentType member
    ''' needs a case here and in ConvertToXmlCompositor.
    ''' </summary>
    Public Shared Function ConvertFromXmlCompositor(xmlCompositor As Generated.ContainedComponentType) As ComponentAttributeGroup
        Dim attrGroup As ComponentAttributeGroup
        ' The group starts with no attributes. Everything below adds to it, either through
        ' CreateOrUpdateAttribute or through the dictionary that GetAttributes returns.
        attrGroup = New ComponentAttributeGroup(Nothing)
        ' Name and Type are always set, even when the XML left them empty.
        ' ConvertToXmlCompositor reads both back before anything else.
        attrGroup.CreateOrUpdateAttribute("Name", xmlCompositor.Name)
        attrGroup.CreateOrUpdateAttribute("Type", xmlCompositor.Type)
        ' InsideControl is copied for every type. On save it is read back by every type branch
        ' except ParameterBinding, which reads no attributes, and UpdatePanel, which accepts only
        ' Type and Name.
        If xmlCompositor.InsideControl IsNot Nothing Then
            attrGroup.CreateOrUpdateAttribute("InsideControl", xmlCompositor.InsideControl)
        End If

        ' InsideItemTemplate is recorded only when True, as the text "True", which
        ' Boolean.Parse in ConvertToXmlCompositor accepts. A missing attribute and False look
        ' the same afterwards.
        If xmlCompositor.InsideItemTemplate = True Then
            attrGroup.CreateOrUpdateAttribute("InsideItemTemplate", xmlCompositor.InsideItemTemplate.ToString)
        End If
        ' ControlClass is copied here whatever the type. On save only the CustomControl, OrderSort
        ' and Aspx branches of ConvertToXmlCompositor read the ControlClass key.
        If xmlCompositor.ControlClass IsNot Nothing Then
            attrGroup.CreateOrUpdateAttribute("ControlClass", xmlCompositor.ControlClass)
        End If
        ' ParentControlName is copied for every type. On save the Table branch of
        ' ConvertToXmlCompositor is the only one that reads this key.
        If xmlCompositor.ParentControlName IsNot Nothing Then
            attrGroup.CreateOrUpdateAttribute("ParentControlName", xmlCompositor.ParentControlName)
        End If
        Dim passThru As Generated.PassThroughNVType
        Dim value As String
        If xmlCompositor.PassthroughAttributes IsNot Nothing Then
            ' Passthrough entries keep their PassThroughValueType. ConvertToXmlCompositor
            ' writes them back from GetSortedProperties and restores the type by member name.
            For Each passThru In xmlCompositor.PassthroughAttributes
                value = passThru.Value
                ' The value is the passthrough's text, and passThru.Type is passed alongside it as
                ' the third argument, so the value type is kept with each entry.
                attrGroup.AddOrModifyProperty(passThru.Name, value, passThru.Type, False)
            Next
        End If

        Dim recInfoNameVal As Generated.RecordInfoNVType
        Dim rivalue As String
        If xmlCompositor.RecordInfoAttributes IsNot Nothing Then
            For Each recInfoNameVal In xmlCompositor.RecordInfoAttributes
                rivalue = recInfoNameVal.Value
                ' Record info entries keep only a name and a text value. On save each value is
                ' read back through the Value member of RecordInfoValue.
                attrGroup.AddOrModifyRecordInfoProperty(recInfoNameVal.Name, rivalue)
            Next
        End If
        If xmlCompositor.MarriageApplyTo IsNot Nothing Then
            attrGroup.MarriageApplyTo = xmlCompositor.MarriageApplyTo
        End If
        ' These structured members are taken over as they are, with no conversion, and are
        ' written back the same way.
        If xmlCompositor.Selects IsNot Nothing Then
            attrGroup.Selects = xmlCompositor.Selects
        End If
        If xmlCompositor.Joins IsNot Nothing Then
            attrGroup.Joins = xmlCompositor.Joins
        End If
        If xmlCompositor.Cluster IsNot Nothing Then
            attrGroup.Cluster = xmlCompositor.Cluster
        End If
        If xmlCompositor.OrderBys IsNot Nothing Then
            attrGroup.OrderBys = xmlCompositor.OrderBys
        End If
        If xmlCompositor.ControlsToFilter IsNot Nothing Then
            attrGroup.ControlsToFilter = xmlCompositor.ControlsToFilter
        End If
        If xmlCompositor.QueryDefinition IsNot Nothing Then
            ' Unlike the structured members above, the query definition is rebuilt through
            ' ConvertFromXmlQueryDefinition. A where clause with a non-numeric Position makes this
            ' step throw and stops the whole component from loading.
            attrGroup.QueryDefinition = ConvertFromXmlQueryDefinition(xmlCompositor.QueryDefinition)
        End If
        If xmlCompositor.Querys IsNot Nothing Then
            ' The queries are stored as an ArrayList of Hashtables, the shape ConvertToXmlQuerys
            ' expects when the component is saved.
            attrGroup.querys = ConvertFromXmlQuerys(xmlCompositor.Querys)
        End If

        If xmlCompositor.EventBindings IsNot Nothing Then
            ' Bindings are set only when the XML has them, so eventBindings keeps whatever value a
            ' new ComponentAttributeGroup starts with otherwise.
            attrGroup.eventBindings = ConvertFromXmlEventBindings(xmlCompositor.EventBindings)
        End If

        ' Dispatch uses the enum member name so that the cases line up with the type strings
        ' in ConvertToXmlCompositor. Each attribute key written here must be accepted by the
        ' matching case there, or saving the component throws.
        Select Case [Enum].GetName(GetType(Generated.ComponentType), xmlCompositor.Type)
            ' Cases marked as pass through only add nothing beyond the common members copied
            ' above. Their own data travels in the passthrough attributes.
            Case "ImageButton"
                'pass through only
            Case "LinkButton"
                'pass through only
            Case "PushButton"
                'pass through only
            Case "Footer"
                ' Footer, Header and Menu store Layout as it is, without a ToString call. The save
                ' branches read every value back through its ToString text in either case.
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If
            Case "Header"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If

            Case "Menu"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If
            Case "Html"
                'pass through only

            Case "HyperLink"
                'pass through only
            Case "Label"
                'pass through only
            Case "Literal"
                ' Literal keeps Field and Table. On save it shares the first branch of
                ' ConvertToXmlCompositor, which accepts both keys.
                If xmlCompositor.Field IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Field", xmlCompositor.Field.ToString)
                End If
                If xmlCompositor.Table IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Table", xmlCompositor.Table.ToString)
                End If
            Case "Text"
                'pass through only
            Case "TabContainer"
                'pass through only
            Case "TabPanel"
                'pass through only
            Case "UpdatePanel"
                'pass through only
            Case "TextBox"
                'pass through only
            Case "CustomControl"
                'pass through only
            Case "OrderSort"
                ' SpecifiedItems is an ArrayList of DictionaryEntry rather than a string, so
                ' it goes straight into the attribute dictionary, and ConvertToXmlCompositor
                ' casts it back to ArrayList. An existing entry is replaced rather than added
                ' again, because IDictionary.Add throws on a duplicate key.
                If xmlCompositor.SpecifiedItems IsNot Nothing Then
                    Dim attrs As IDictionary
                    attrs = attrGroup.GetAttributes()
                    If attrs.Contains("SpecifiedItems") Then
                        attrs.Item("SpecifiedItems") = ConvertFromXmlNVList(xmlCompositor.SpecifiedItems)
                    Else
                        attrs.Add("SpecifiedItems", ConvertFromXmlNVList(xmlCompositor.SpecifiedItems))
                    End If
                End If
                If (xmlCompositor.ControlClass IsNot Nothing) Then
                    attrGroup.CreateOrUpdateAttribute("ControlClass", xmlCompositor.ControlClass.ToString)
                End If
            Case "Aspx"
                If xmlCompositor.SpecifiedItems IsNot Nothing Then
                    Dim attrs As IDictionary
                    attrs = attrGroup.GetAttributes()
                    If attrs.Contains("SpecifiedItems") Then
                        attrs.Item("SpecifiedItems") = ConvertFromXmlNVList(xmlCompositor.SpecifiedItems)
                    Else
                        attrs.Add("SpecifiedItems", ConvertFromXmlNVList(xmlCompositor.SpecifiedItems))
                    End If
                End If
                If (xmlCompositor.ControlClass IsNot Nothing) Then
                    attrGroup.CreateOrUpdateAttribute("ControlClass", xmlCompositor.ControlClass.ToString)
                End If
            ' UserControl keeps only Layout, the one key of its own that its save branch accepts.
            Case "UserControl"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            ' Record keeps Table, RecordSource, Description and PanelStyle, the four keys of its
            ' own that the Record save branch accepts.
            Case "Record"
                If xmlCompositor.Table IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Table", xmlCompositor.Table.ToString)
                End If
                If (xmlCompositor.RecordSource IsNot Nothing) Then
                    attrGroup.CreateOrUpdateAttribute("RecordSource", xmlCompositor.RecordSource.ToString)
                End If
                If xmlCompositor.Description IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Description", xmlCompositor.Description)
                End If
                If xmlCompositor.PanelStyle IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("PanelStyle", xmlCompositor.PanelStyle.ToString)
                End If
            ' TableStatistic and DataSource share this case and keep only Table. On save they also
            ' share one branch, which accepts Table and the common keys.
            Case "TableStatistic", "DataSource"
                If xmlCompositor.Table IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Table", xmlCompositor.Table.ToString)
                End If
            Case "FieldFilter"
                ' For FieldFilter the style is stored under the key FieldDisplayStyle, which
                ' the FieldFilter/DateFilter branch of ConvertToXmlCompositor reads. The
                ' Specified flag keeps the enum's default from being stored when the XML had
                ' no value.
                If (xmlCompositor.FieldValueStyleSpecified) Then
                    attrGroup.CreateOrUpdateAttribute("FieldDisplayStyle", xmlCompositor.FieldValueStyle)
                End If
                If xmlCompositor.SpecifiedItems IsNot Nothing Then
                    Dim attrs As IDictionary
                    attrs = attrGroup.GetAttributes()
                    If attrs.Contains("SpecifiedItems") Then
                        attrs.Item("SpecifiedItems") = ConvertFromXmlNVList(xmlCompositor.SpecifiedItems)
                    Else
                        attrs.Add("SpecifiedItems", ConvertFromXmlNVList(xmlCompositor.SpecifiedItems))
                    End If
                End If
            ' DateFilter keeps only the style. Unlike FieldFilter it never loads SpecifiedItems,
            ' although its shared save branch would accept them.
            Case "DateFilter"
                If (xmlCompositor.FieldValueStyleSpecified) Then
                    attrGroup.CreateOrUpdateAttribute("FieldDisplayStyle", xmlCompositor.FieldValueStyle)
                End If
            Case "SearchFilter"
                'pass through only
            Case "Search"
                ' Search keeps only Layout, which its save branch accepts along with the common
                ' keys.
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "CategoryFilter"
                'pass through only
            Case "FieldLabel"
                ' FieldLabel uses the FieldDisplayStyle key. Its save branch is the shared first
                ' one, which accepts both that key and FieldValueStyle.
                If (xmlCompositor.FieldValueStyleSpecified) Then
                    attrGroup.CreateOrUpdateAttribute("FieldDisplayStyle", xmlCompositor.FieldValueStyle)
                End If
            ' Selection keeps the style under FieldValueStyle instead, the key its save branch
            ' reads.
            Case "Selection"
                If (xmlCompositor.FieldValueStyleSpecified) Then
                    attrGroup.CreateOrUpdateAttribute("FieldValueStyle", xmlCompositor.FieldValueStyle)
                End If
                ' Selection items go through the same replace-or-add step as OrderSort, so a
                ' repeated load cannot make Add throw on the SpecifiedItems key.
                If xmlCompositor.SpecifiedItems IsNot Nothing Then
                    Dim attrs As IDictionary
                    attrs = attrGroup.GetAttributes()
                    If attrs.Contains("SpecifiedItems") Then
                        attrs.Item("SpecifiedItems") = ConvertFromXmlNVList(xmlCompositor.SpecifiedItems)
                    Else
                        attrs.Add("SpecifiedItems", ConvertFromXmlNVList(xmlCompositor.SpecifiedItems))
                    End If
                End If
            Case "RangeFilter"
                ' RangeFilter keeps Layout, which the shared first save branch accepts.
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "FieldSort"
                'pass through only
            Case "Any"
                ' Any and Button keep only Layout. Each has its own save branch that accepts
                ' Layout and the common keys.
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "Button"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "Header"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "Footer"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout.ToString)
                End If
            Case "Table"
                ' Table keeps Table and PanelStyle. Its save branch also accepts PageSize and
                ' ParentControlName, which come from elsewhere.
                If xmlCompositor.Table IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Table", xmlCompositor.Table.ToString)
                End If
                If xmlCompositor.PanelStyle IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("PanelStyle", xmlCompositor.PanelStyle.ToString)
                End If
            ' FieldValue copies the most members. Every key set here has a matching case in
            ' the FieldValue branch of ConvertToXmlCompositor, so keys must be added to both
            ' together.
            Case "FieldValue"
                ' The Specified flags tell whether the XML carried the value. Without them, a
                ' missing Editable or AutoGenerateItems would be stored as False.
                If (xmlCompositor.EditableSpecified) Then
                    ' Boolean ToString gives True or False, the two texts Boolean.Parse accepts
                    ' when the FieldValue branch of ConvertToXmlCompositor reads Editable and
                    ' AutoGenerateItems back.
                    attrGroup.CreateOrUpdateAttribute("Editable", xmlCompositor.Editable.ToString)
                End If
                If (xmlCompositor.AutoGenerateItemsSpecified) Then
                    attrGroup.CreateOrUpdateAttribute("AutoGenerateItems", xmlCompositor.AutoGenerateItems.ToString)
                End If
                If (xmlCompositor.FieldValueStyleSpecified) Then
                    ' FieldValue uses the FieldDisplayStyle key, the only style key its save
                    ' branch accepts. A FieldValueStyle key would throw there.
                    attrGroup.CreateOrUpdateAttribute("FieldDisplayStyle", xmlCompositor.FieldValueStyle)
                End If
                If xmlCompositor.Field IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Field", xmlCompositor.Field.ToString)
                End If
                If xmlCompositor.Table IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Table", xmlCompositor.Table.ToString)
                End If
                If xmlCompositor.RecordSource IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("RecordSource", xmlCompositor.RecordSource.ToString)
                End If
                If xmlCompositor.UrlKey IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("UrlKey", xmlCompositor.UrlKey.ToString)
                End If
                If xmlCompositor.Description IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Description", xmlCompositor.Description)
                End If
                If (xmlCompositor.Width IsNot Nothing) Then
                    ' Width, NullValueText and MaxItems are stored as text and written back as
                    ' text. Neither side parses them, so any string survives the round trip.
                    attrGroup.CreateOrUpdateAttribute("Width", xmlCompositor.Width.ToString)
                End If
                If (xmlCompositor.NullValueText IsNot Nothing) Then
                    attrGroup.CreateOrUpdateAttribute("NullValueText", xmlCompositor.NullValueText.ToString)
                End If
                If (xmlCompositor.MaxItems IsNot Nothing) Then
                    attrGroup.CreateOrUpdateAttribute("MaxItems", xmlCompositor.MaxItems.ToString)
                End If
                If xmlCompositor.SpecifiedItems IsNot Nothing Then
                    Dim attrs As IDictionary
                    attrs = attrGroup.GetAttributes()
                    If attrs.Contains("SpecifiedItems") Then
                        attrs.Item("SpecifiedItems") = ConvertFromXmlNVList(xmlCompositor.SpecifiedItems)
                    Else
                        attrs.Add("SpecifiedItems", ConvertFromXmlNVList(xmlCompositor.SpecifiedItems))
                    End If
                End If
            Case "Image"
                ' Image keeps only ImageUrl, the one key of its own that the Image save branch
                ' accepts.
                If xmlCompositor.ImageUrl IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("ImageUrl", xmlCompositor.ImageUrl.ToString)
                End If
            Case "FieldStatistic"
                ' Same Specified pattern: statistic type and scope are stored only when the
                ' XML carried them.
                If xmlCompositor.FieldStatisticTypeSpecified Then
                    ' The statistic values are stored as given. On save their text goes through
                    ' ConvertToFieldStatisticType and ConvertToFieldStatisticScope, which accept
                    ' the member names.
                    attrGroup.CreateOrUpdateAttribute("FieldStatisticType", xmlCompositor.FieldStatisticType)
                End If
                If xmlCompositor.FieldStatisticScopeSpecified Then
                    attrGroup.CreateOrUpdateAttribute("FieldStatisticScope", xmlCompositor.FieldStatisticScope)
                End If
            Case "PagingControl"
                ' PaginationType is stored only when the XML carried it. On save
                ' ConvertToPaginationType reads its text and PaginationTypeSpecified is set again.
                If xmlCompositor.PaginationTypeSpecified Then
                    attrGroup.CreateOrUpdateAttribute("PaginationType", xmlCompositor.PaginationType)
                End If
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If
                ' ControlName is kept only for PagingControl, the one save branch that accepts the
                ' key.
                If xmlCompositor.ControlName IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("ControlName", xmlCompositor.ControlName)
                End If
            Case "Pagination"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If
            Case "DatePagination"
                If xmlCompositor.Layout IsNot Nothing Then
                    attrGroup.CreateOrUpdateAttribute("Layout", xmlCompositor.Layout)
                End If
            ' ParameterBinding carries only its substitution variables, which are held outside
            ' the attribute dictionary.
            Case "ParameterBinding"
                If xmlCompositor.Substitutions IsNot Nothing Then
                    ' The substitutions bypass the attribute dictionary entirely and are written
                    ' back the same way by the ParameterBinding branch of ConvertToXmlCompositor.
                    attrGroup.SubstitutionVariables = xmlCompositor.Substitutions
                End If
            ' Types without a case here, such as Page, throw.
            Case Else
                ' Type.ToString gives the member name for the message, or the number when the
                ' value names no member.
                Throw New ArgumentException("Function ConvertFromXmlCompositor does not yet support this component type: " & xmlCompositor.Type.ToString)
        End Select

        Return attrGroup
    End Function

    ''' <summary>
    ''' Inverse of ConvertFromXmlCompositor. Name, Type, passthroughs, record info and the structured members
    ''' are copied first. Each type's branch then walks the attribute dictionary and copies only
    ''' the keys that type allows. In most branches an unknown or Nothing key throws, which
    ''' keeps attributes of one type out of another type's XML.
    ''' </summary>
    Public Shared Function ConvertToXmlCompositor(attrGroup As ComponentAttributeGroup) As Generated.ContainedComponentType
        Dim tempComp As Generated.ContainedComponentType
        tempComp = New Generated.ContainedComponentType()
        ' Name is set before the type branches run. The Table branch may replace it later from a
        ' PageSize entry.
        tempComp.Name = attrGroup.GetAttribute("Name", Nothing)
        Dim typeval As String
        typeval = attrGroup.GetAttribute("Type", Nothing)
        ' A Nothing type matches no name case in ConvertToComponentType, fails in Enum.Parse and
        ' comes back as ArgumentOutOfRangeException before any other member is written.
        tempComp.Type = ConvertToComponentType(typeval)
        ' Passthroughs are always written, in the order GetSortedProperties gives. An empty
        ' set returns Nothing and leaves the element out.
        tempComp.PassthroughAttributes = ConvertToXmlPassthroughNVList(attrGroup.GetSortedProperties())
        ' Record info is written the same way, Name and Value of each entry, and left out when empty.
        Dim recordInfo As SortedList = attrGroup.GetSortedRecordInfoProperties()
        ' A SortedList keeps its keys sorted, so record info is written in key order whatever
        ' order the entries were added in.
        If recordInfo.Count > 0 Then
            tempComp.RecordInfoAttributes = New Generated.RecordInfoNVType(recordInfo.Count - 1) {}
            For i As Integer = 0 To recordInfo.Count - 1
                ' Keys become text through CStr, and each value must be a RecordInfoValue. A value
                ' of another type makes CType throw.
                tempComp.RecordInfoAttributes(i) = New Generated.RecordInfoNVType With {.Name = CStr(recordInfo.GetKey(i)), .Value = CType(recordInfo.GetByIndex(i), RecordInfoValue).Value}
            Next
        End If
        If attrGroup.QueryDefinition IsNot Nothing Then
            ' The designer definition is converted back to its generated form. A where clause
            ' holding an unsupported key makes this throw.
            tempComp.QueryDefinition = ConvertToXmlQueryDefinition(attrGroup.QueryDefinition)
        End If
        If attrGroup.MarriageApplyTo IsNot Nothing Then
            tempComp.MarriageApplyTo = attrGroup.MarriageApplyTo
        End If
        If attrGroup.Selects IsNot Nothing Then
            tempComp.Selects = attrGroup.Selects
        End If
        If attrGroup.Joins IsNot Nothing Then
            tempComp.Joins = attrGroup.Joins
        End If
        If attrGroup.Cluster IsNot Nothing Then
            tempComp.Cluster = attrGroup.Cluster
        End If
        If attrGroup.OrderBys IsNot Nothing Then
            tempComp.OrderBys = attrGroup.OrderBys
        End If
        If attrGroup.ControlsToFilter IsNot Nothing Then
            tempComp.ControlsToFilter = attrGroup.ControlsToFilter
        End If

        If attrGroup.querys IsNot Nothing Then
            ' ConvertToXmlQuerys throws if any element of querys is not an IDictionary.
            tempComp.Querys = ConvertToXmlQuerys(attrGroup.querys)
        End If

        If attrGroup.eventBindings IsNot Nothing Then
            ' An empty binding list comes back from ConvertToXmlEventBindings as Nothing, so
            ' EventBindings stays unset.
            tempComp.EventBindings = ConvertToXmlEventBindings(attrGroup.eventBindings)
        End If
        Dim tempattrs As IDictionary
        ' tempattrs is the dictionary that every type branch below walks. The branches differ in
        ' which keys they copy and in whether an unknown key throws or is skipped.
        tempattrs = attrGroup.GetAttributes()

        ' Each of these locals holds the text of the current value. Different branches use
        ' different ones for the same job, and later branches declare their own val instead.
        Dim myenumVal As String
        Dim layoutVal As String
        Dim imageUrlVal As String
        Dim pagInfoVal As String
        Dim tableVal As String
        Dim passThruVal As String

        ' The branch is chosen by the stored type text, not by the converted enum. Text that
        ' ConvertToComponentType accepted only through Enum.Parse, such as "999", reaches Case
        ' Else here and throws.
        Select Case typeval
            ' Name and Type are already set above. Their cases below are empty only to keep
            ' them from reaching Case Else.
            Case "ImageButton", "LinkButton", "PushButton", "CategoryFilter", "FieldSort", "FieldLabel", "SearchFilter", "Html", "HyperLink", "Label", "Literal", "Text", "Selection", "RangeFilter", "TextBox"
                ' Fifteen types share this branch, so each one accepts the union of its keys. A
                ' Label, for example, may carry SpecifiedItems or Layout without error.
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then

                        ' The text is reset on each pass so that a Nothing value becomes empty
                        ' text instead of the previous entry's text.
                        passThruVal = ""
                        If Not de.Value Is Nothing Then
                            passThruVal = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "InsideControl"
                                tempComp.InsideControl = passThruVal
                            Case "InsideItemTemplate"
                                ' Specified mirrors the value, so False is written as absent,
                                ' matching ConvertFromXmlCompositor, which records only True.
                                ' Boolean.Parse throws on text that is not True or False.
                                tempComp.InsideItemTemplate = Boolean.Parse(passThruVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case "FieldValueStyle", "FieldDisplayStyle"
                                ' Both key spellings set the same member. If a group holds both,
                                ' the one enumerated last wins, and dictionary order is not
                                ' defined.
                                tempComp.FieldValueStyle = ConvertToFVStyleType(passThruVal)
                                tempComp.FieldValueStyleSpecified = True
                            Case "SpecifiedItems"
                                ' The value must be the ArrayList of DictionaryEntry that
                                ' ConvertFromXmlCompositor stored; anything else makes CType
                                ' throw.
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                            Case "Field"
                                ' Field and Table are accepted for every type in this group,
                                ' although only Literal sets them on load.
                                tempComp.Field = passThruVal
                            Case "Table"
                                tempComp.Table = passThruVal
                            Case "Layout"
                                tempComp.Layout = passThruVal
                            ' Text is accepted and dropped, so a TextBox's text never reaches
                            ' the XML.
                            Case "Text" ' for textbox's text property
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        ' A Nothing key throws here. The FieldFilter/DateFilter and CustomControl
                        ' branches skip such a key instead.
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' TableStatistic and DataSource share this branch. Only Table and the common keys are
            ' accepted.
            Case "TableStatistic", "DataSource"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        tableVal = ""
                        If Not de.Value Is Nothing Then
                            tableVal = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Table"
                                tempComp.Table = tableVal
                            Case "InsideControl"
                                tempComp.InsideControl = tableVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(tableVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Menu keeps Layout plus the common keys. The Search, Any, Footer, Button and Header
            ' branches below accept exactly the same key set.
            Case "Menu"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Search accepts the same keys as Menu: Layout, InsideControl, InsideItemTemplate,
            ' Type and Name.
            Case "Search"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Unlike the other branches, this one skips unknown and Nothing keys without
            ' throwing.
            Case "FieldFilter", "DateFilter"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    ' A Nothing key is skipped here because there is no Else. It neither throws
                    ' nor writes anything.
                    If Not de.Key Is Nothing Then
                        myenumVal = ""
                        If Not de.Value Is Nothing Then
                            myenumVal = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "InsideControl"
                                tempComp.InsideControl = myenumVal
                            Case "InsideItemTemplate"
                                ' Boolean.Parse still throws on bad text, even though this branch
                                ' skips unknown keys.
                                tempComp.InsideItemTemplate = Boolean.Parse(myenumVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "FieldDisplayStyle"
                                ' Only the FieldDisplayStyle spelling is read here. A
                                ' FieldValueStyle key is skipped without any error.
                                tempComp.FieldValueStyle = ConvertToFVStyleType(myenumVal)
                                tempComp.FieldValueStyleSpecified = True
                            Case "SpecifiedItems"
                                ' SpecifiedItems must still be an ArrayList of DictionaryEntry,
                                ' because the same CType as in the other branches runs on the raw
                                ' value.
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                        End Select
                    End If
                Next
            ' Image accepts ImageUrl and the common keys. Anything else throws.
            Case "Image"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        imageUrlVal = ""
                        If Not de.Value Is Nothing Then
                            imageUrlVal = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "ImageUrl"
                                tempComp.ImageUrl = imageUrlVal
                            Case "InsideControl"
                                tempComp.InsideControl = imageUrlVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(imageUrlVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Any accepts the same keys as Menu and Search.
            Case "Any"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Footer accepts the same keys as Menu.
            Case "Footer"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Button accepts the same keys as Menu.
            Case "Button"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Header accepts the same keys as Menu.
            Case "Header"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        layoutVal = ""
                        If Not de.Value Is Nothing Then
                            layoutVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = layoutVal
                            Case "InsideControl"
                                tempComp.InsideControl = layoutVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(layoutVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' PagingControl accepts ControlName, PaginationType and Layout, the three keys its
            ' load case may set, plus the common keys.
            Case "PagingControl"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        pagInfoVal = ""
                        If Not de.Value Is Nothing Then
                            pagInfoVal = de.Value.ToString
                        End If
                        Select Case de.Key.ToString
                            Case "ControlName"
                                ' ControlName is copied as text with no lookup of the control it
                                ' names.
                                tempComp.ControlName = pagInfoVal
                            Case "PaginationType"
                                ' The PaginationType text goes through
                                ' ConvertToPaginationType, which also accepts any exact member
                                ' name or numeric text.
                                tempComp.PaginationType = ConvertToPaginationType(pagInfoVal)
                                tempComp.PaginationTypeSpecified = True
                            Case "Layout"
                                tempComp.Layout = pagInfoVal
                            Case "InsideControl"
                                tempComp.InsideControl = pagInfoVal
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(pagInfoVal)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' FieldValue accepts fourteen keys besides Type and Name, the widest set of any
            ' branch, matching the keys its load case can set.
            Case "FieldValue"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Field"
                                tempComp.Field = val
                            Case "FieldDisplayStyle"
                                tempComp.FieldValueStyle = ConvertToFVStyleType(val)
                                tempComp.FieldValueStyleSpecified = True
                            Case "Editable"
                                tempComp.Editable = Boolean.Parse(val)
                                ' Specified is forced to True, so an explicit False is written.
                                ' InsideItemTemplate differs, because its Specified follows the
                                ' value.
                                tempComp.EditableSpecified = True
                            Case "AutoGenerateItems"
                                tempComp.AutoGenerateItems = Boolean.Parse(val)
                                tempComp.AutoGenerateItemsSpecified = True
                            Case "RecordSource"
                                tempComp.RecordSource = val
                            Case "UrlKey"
                                ' UrlKey, RecordSource and Description are copied as text with no
                                ' checks.
                                tempComp.UrlKey = val
                            Case "Width"
                                tempComp.Width = val
                            Case "NullValueText"
                                tempComp.NullValueText = val
                            Case "MaxItems"
                                tempComp.MaxItems = val
                            Case "SpecifiedItems"
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                            Case "Table"
                                tempComp.Table = val
                            Case "Description"
                                tempComp.Description = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Record accepts Table, Description, PanelStyle, RecordSource and the common keys, the
            ' same four keys of its own that its load case sets.
            Case "Record"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Table"
                                tempComp.Table = val
                            Case "Description"
                                tempComp.Description = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case "PanelStyle"
                                tempComp.PanelStyle = val
                            Case "RecordSource"
                                tempComp.RecordSource = val
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Table accepts Table, PageSize, PanelStyle and ParentControlName besides the common
            ' keys.
            Case "Table"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Table"
                                tempComp.Table = val
                            Case "PageSize"  'PageSize contains the name of Table which was put in the temp list
                                ' Name was set before the loop, so a PageSize entry overwrites it.
                                ' Where PageSize falls in the order against the Name key does not
                                ' matter, because the Name key is skipped.
                                tempComp.Name = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case "PanelStyle"
                                tempComp.PanelStyle = val
                            Case "ParentControlName"
                                ' ParentControlName is read only in this branch, although
                                ' ConvertFromXmlCompositor stores it for every type.
                                tempComp.ParentControlName = val
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Both statistic keys go through parsers that throw ArgumentOutOfRangeException on
            ' text that names no member.
            Case "FieldStatistic"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "FieldStatisticType"
                                tempComp.FieldStatisticType = ConvertToFieldStatisticType(val)
                                tempComp.FieldStatisticTypeSpecified = True
                            Case "FieldStatisticScope"
                                tempComp.FieldStatisticScope = ConvertToFieldStatisticScope(val)
                                tempComp.FieldStatisticScopeSpecified = True
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' UserControl accepts Layout and the common keys.
            Case "UserControl"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Pagination and DatePagination below accept Layout and the common keys, like
            ' UserControl.
            Case "Pagination"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            Case "DatePagination"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "Layout"
                                tempComp.Layout = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Only the substitution variables are written; the attribute dictionary is not
            ' read for this type.
            Case "ParameterBinding"
                tempComp.Substitutions = attrGroup.SubstitutionVariables
            ' TabContainer and TabPanel accept only InsideControl, InsideItemTemplate, Type and
            ' Name.
            Case "TabContainer"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            Case "TabPanel"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Unlike the other loops, this one builds no value text, since no key it accepts
            ' copies a value.
            Case "UpdatePanel"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        ' UpdatePanel takes no attributes of its own. Any key besides Type and
                        ' Name throws.
                        Select Case de.Key.ToString
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            Case "CustomControl"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        ' CustomControl skips keys it does not know, InsideItemTemplate among
                        ' them, instead of throwing.
                        Select Case de.Key.ToString
                            ' ControlClass is copied for CustomControl. It is one of three
                            ' branches that read this key.
                            Case "ControlClass"
                                tempComp.ControlClass = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "Type"
                            Case "Name"
                            ' This empty Case Else drops any other key without writing it or
                            ' raising an error.
                            Case Else
                        End Select
                    End If
                Next
            Case "OrderSort"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        ' Type is not skipped here: its text also sets FieldValueStyle. For
                        ' Type "OrderSort", ConvertToFVStyleType returns DropDownList.
                        Select Case de.Key.ToString
                            Case "Type"
                                tempComp.FieldValueStyle = ConvertToFVStyleType(val)
                                tempComp.FieldValueStyleSpecified = True
                            Case "SpecifiedItems"
                                ' SpecifiedItems must be the ArrayList of DictionaryEntry that
                                ' ConvertFromXmlCompositor built, or CType throws.
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                            Case "ControlClass"
                                tempComp.ControlClass = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' Aspx accepts the same keys as OrderSort, except that Type is only skipped and sets
            ' no style.
            Case "Aspx"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "SpecifiedItems"
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                            Case "ControlClass"
                                tempComp.ControlClass = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            Case "DataSource"
                Dim de As DictionaryEntry
                For Each de In tempattrs
                    If Not de.Key Is Nothing Then
                        Dim val As String
                        val = ""
                        If Not de.Value Is Nothing Then
                            val = de.Value.ToString()
                        End If
                        Select Case de.Key.ToString
                            Case "SpecifiedItems"
                                tempComp.SpecifiedItems = ConvertToXmlNVList(CType(de.Value, ArrayList))
                            Case "ControlClass"
                                tempComp.ControlClass = val
                            Case "InsideControl"
                                tempComp.InsideControl = val
                            Case "InsideItemTemplate"
                                tempComp.InsideItemTemplate = Boolean.Parse(val)
                                tempComp.InsideItemTemplateSpecified = tempComp.InsideItemTemplate
                            Case "Type"
                            Case "Name"
                            Case Else
                                Throw New ArgumentException("Attribute " & de.Key.ToString & " is not yet supported in compositor type " & typeval)
                        End Select
                    Else
                        Throw New ArgumentException("Empty attribute  is not supported in compositor type " & typeval)
                    End If
                Next
            ' ConvertToComponentType accepts any member name, so a type such as "Page" gets
            ' this far and throws here.
            Case Else
                Throw New ArgumentException("Compositor type " & typeval & " is not yet supported")
        End Select
        ' Members that no branch touched keep the defaults of a new ContainedComponentType.
        Return tempComp
    End Function

    ''' <summary>
    ''' Unknown subtype text returns Nothing, which for an enum return type is the member with
    ''' value 0. An unrecognised string therefore cannot be told apart from that member.
    ''' </summary>
    Public Shared Function ConvertToComponentSubType(subType As String) As Generated.ComponentSubType
        Select Case subType
            Case "SharePointDefault"
                Return Generated.ComponentSubType.SharePointDefault
            Case "SharePointNested"
                Return Generated.ComponentSubType.SharePointNested
            Case "DotNet"
                Return Generated.ComponentSubType.DotNet
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Known names are matched by explicit cases first. Any other text goes to Enum.Parse with
    ''' case-sensitive matching.
    ''' </summary>
    Public Shared Function ConvertToComponentType(type As String) As Generated.ComponentType
        Select Case type
            Case "Page"
                Return Generated.ComponentType.Page
            Case "ImageButton"
                Return Generated.ComponentType.ImageButton
            Case "LinkButton"
                Return Generated.ComponentType.LinkButton
            Case "PushButton"
                Return Generated.ComponentType.PushButton
            Case "OrderSort"
                Return Generated.ComponentType.OrderSort
            Case "Any"
                Return Generated.ComponentType.Any
            Case "Button"
                Return Generated.ComponentType.Button
            Case "Footer"
                Return Generated.ComponentType.Footer
            Case "Header"
                Return Generated.ComponentType.Header
            Case "Menu"
                Return Generated.ComponentType.Menu
            Case "RangeFilter"
                Return Generated.ComponentType.RangeFilter
            Case "Search"
                Return Generated.ComponentType.Search
            Case "FieldValue"
                Return Generated.ComponentType.FieldValue
            Case "Html"
                Return Generated.ComponentType.Html
            Case "HyperLink"
                Return Generated.ComponentType.HyperLink
            Case "Image"
                Return Generated.ComponentType.Image
            Case "Label"
                Return Generated.ComponentType.Label
            Case "Literal"
                Return Generated.ComponentType.Literal
            Case "Text"
                Return Generated.ComponentType.Text
            Case "TextBox"
                Return Generated.ComponentType.TextBox
            Case "Record"
                Return Generated.ComponentType.Record
            Case "Table"
                Return Generated.ComponentType.Table
            Case "FieldStatistic"
                Return Generated.ComponentType.FieldStatistic
            Case "DatePagination"
                Return Generated.ComponentType.DatePagination
            Case "Pagination"
                Return Generated.ComponentType.Pagination
            Case "PagingControl"
                Return Generated.ComponentType.PagingControl
            Case "Selection"
                Return Generated.ComponentType.Selection
            Case "TableStatistic"
                Return Generated.ComponentType.TableStatistic
            Case "UserControl"
                Return Generated.ComponentType.UserControl
            Case "FieldFilter"
                Return Generated.ComponentType.FieldFilter
            Case "FieldSort"
                Return Generated.ComponentType.FieldSort
            Case "SearchFilter"
                Return Generated.ComponentType.SearchFilter
            Case "CategoryFilter"
                Return Generated.ComponentType.CategoryFilter
            Case "FieldLabel"
                Return Generated.ComponentType.FieldLabel
            Case "DateFilter"
                Return Generated.ComponentType.DateFilter
            Case "CustomControl"
                Return Generated.ComponentType.CustomControl
            Case Else
                ' Any failure inside Enum.Parse, including empty text, is replaced by
                ' ArgumentOutOfRangeException that carries the original text as its actual value.
                Try
                    Dim obj As Object
                    ' Enum.Parse also takes numeric text, and a number with no matching member
                    ' still parses. For example, "999" returns ComponentType 999.
                    obj = [Enum].Parse(GetType(Generated.ComponentType), type, False)
                    ' CInt and then CType turn the boxed result back into the typed enum. The
                    ' number is kept exactly as parsed.
                    Return CType(CInt(obj), Generated.ComponentType)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("type", type, "Type cannot be converted to Cdf.Generated.ComponentType")
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Same structure as ConvertToComponentType: explicit names first, then case-sensitive
    ''' Enum.Parse, which also accepts numeric text.
    ''' </summary>
    Public Shared Function ConvertToPaginationType(type As String) As Generated.PaginationType
        Select Case type
            Case "CurrentPage"
                Return Generated.PaginationType.CurrentPage
            Case "FirstItem"
                Return Generated.PaginationType.FirstItem
            Case "FirstPage"
                Return Generated.PaginationType.FirstPage
            Case "LastItem"
                Return Generated.PaginationType.LastItem
            Case "LastPage"
                Return Generated.PaginationType.LastPage
            Case "NextPage"
                Return Generated.PaginationType.NextPage
            Case "PageSize"
                Return Generated.PaginationType.PageSize
            Case "PreviousPage"
                Return Generated.PaginationType.PreviousPage
            Case "TotalItems"
                Return Generated.PaginationType.TotalItems
            Case "TotalPages"
                Return Generated.PaginationType.TotalPages
            Case Else
                Try
                    Dim obj As Object
                    ' As in ConvertToComponentType, Enum.Parse also accepts a comma-separated list
                    ' of names and combines the members' values, and it accepts numbers that name
                    ' no member.
                    obj = [Enum].Parse(GetType(Generated.PaginationType), type, False)
                    Return CType(CInt(obj), Generated.PaginationType)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("type", type, "Type cannot be converted to Cdf.Generated.PaginationType")
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Only Sum has an explicit case; every other name relies on Enum.Parse.
    ''' </summary>
    Public Shared Function ConvertToFieldStatisticType(type As String) As Generated.FieldStatisticType
        Select Case type
            Case "Sum"
                Return Generated.FieldStatisticType.Sum
            Case Else
                Try
                    Dim obj As Object
                    ' Every name other than Sum reaches Enum.Parse here, so a new
                    ' FieldStatisticType member works without a new case, but only if spelled
                    ' exactly.
                    obj = [Enum].Parse(GetType(Generated.FieldStatisticType), type, False)
                    Return CType(CInt(obj), Generated.FieldStatisticType)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("type", type, "Type cannot be converted to Cdf.Generated.FieldStatisticType")
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Same pattern as ConvertToFieldStatisticType: AllPages and CurrentPage are matched by
    ''' explicit cases, any other text goes to Enum.Parse, and a failure becomes
    ''' ArgumentOutOfRangeException carrying the text.
    ''' </summary>
    Public Shared Function ConvertToFieldStatisticScope(type As String) As Generated.FieldStatisticScope
        Select Case type
            Case "AllPages"
                Return Generated.FieldStatisticScope.AllPages
            Case "CurrentPage"
                Return Generated.FieldStatisticScope.CurrentPage
            Case Else
                Try
                    Dim obj As Object
                    obj = [Enum].Parse(GetType(Generated.FieldStatisticScope), type, False)
                    Return CType(CInt(obj), Generated.FieldStatisticScope)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("type", type, "Type cannot be converted to Cdf.Generated.FieldStatisticScope")
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Two names need explicit mapping because Enum.Parse is case-sensitive here. "HyperLink"
    ''' maps to the member Hyperlink, and "OrderSort", which is not a FieldValueStyleType
    ''' member, maps to DropDownList.
    ''' </summary>
    Public Shared Function ConvertToFVStyleType(type As String) As Generated.FieldValueStyleType
        Select Case type
            Case "CheckBox"
                Return Generated.FieldValueStyleType.CheckBox
            Case "DropDownList"
                Return Generated.FieldValueStyleType.DropDownList
            Case "OrderSort"
                Return Generated.FieldValueStyleType.DropDownList
            Case "FileUpload"
                Return Generated.FieldValueStyleType.FileUpload
            Case "Image"
                Return Generated.FieldValueStyleType.Image
            Case "ImageButton"
                Return Generated.FieldValueStyleType.ImageButton
            Case "Label"
                Return Generated.FieldValueStyleType.Label
            Case "LinkButton"
                Return Generated.FieldValueStyleType.LinkButton
            Case "Literal"
                Return Generated.FieldValueStyleType.Literal
            Case "PushButton"
                Return Generated.FieldValueStyleType.PushButton
            Case "RadioButtonList"
                Return Generated.FieldValueStyleType.RadioButtonList
            Case "TextBox"
                Return Generated.FieldValueStyleType.TextBox
            Case "HyperLink"
                Return Generated.FieldValueStyleType.Hyperlink
            Case "ListBox"
                Return Generated.FieldValueStyleType.ListBox
            Case "QuickSelector"
                Return Generated.FieldValueStyleType.QuickSelector
            Case Else
                Try
                    Dim obj As Object
                    ' Member names not listed above, and numeric text, are left to Enum.Parse.
                    ' Only the exact spelling matches.
                    obj = [Enum].Parse(GetType(Generated.FieldValueStyleType), type, False)
                    Return CType(CInt(obj), Generated.FieldValueStyleType)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("type", type, "Type cannot be converted to Cdf.Generated.FieldValueStyleType")
                End Try
        End Select
    End Function

    ''' <summary>
    ''' An empty dictionary returns Nothing so that the element is left out; nvlist itself must
    ''' not be Nothing. Each value must be a PassthroughValue, or DirectCast throws. The array
    ''' has exactly Count slots, filled in enumeration order.
    ''' </summary>
    Public Shared Function ConvertToXmlPassthroughNVList(ByVal nvlist As IDictionary) As Generated.PassThroughNVType()
        If nvlist.Count = 0 Then
            Return Nothing
        End If

        ' The array has one slot per entry, and i below fills them in the dictionary's enumeration
        ' order.
        Dim xmlNVPairsList() As Generated.PassThroughNVType = New Generated.PassThroughNVType(nvlist.Count - 1) {}

        Dim i As Integer = 0

        For Each nv As DictionaryEntry In nvlist

            Dim xmlNV As New Generated.PassThroughNVType()
            ' Keys must be strings. DirectCast throws InvalidCastException on any other key type.
            xmlNV.Name = DirectCast(nv.Key, String)

            Dim objValType As PassthroughValue = DirectCast(nv.Value, PassthroughValue)
            xmlNV.Value = objValType.Value
            ' Type defaults to InlineHtmlEncoded and is replaced only when objValType.Type
            ' equals a member name. A misspelt or empty type keeps the default instead of
            ' throwing.
            xmlNV.Type = Generated.PassThroughValueType.InlineHtmlEncoded

            If (Not IsNothing(objValType.Type)) AndAlso (objValType.Type <> "") Then
                Dim ptvt As Generated.PassThroughValueType
                ' GetValues walks the members in order, and the first one whose name equals the
                ' stored text wins. The match is by exact name through the = operator.
                For Each ptvt In System.Enum.GetValues(GetType(Generated.PassThroughValueType))
                    If System.Enum.GetName(GetType(Generated.PassThroughValueType), ptvt) = objValType.Type Then
                        xmlNV.Type = ptvt
                        Exit For
                    End If
                Next
            End If
            xmlNVPairsList(i) = xmlNV
            i = i + 1
        Next

        Return xmlNVPairsList
    End Function

    ''' <summary>
    ''' A Nothing or empty list returns Nothing. Elements must be DictionaryEntry items with
    ''' String key and value, as built by ConvertFromXmlNVList.
    ''' </summary>
    Public Shared Function ConvertToXmlNVList(nvlist As ArrayList) As Generated.NameValueType()
        If nvlist Is Nothing OrElse nvlist.Count = 0 Then
            Return Nothing
        End If

        Dim xmlNVPairsList() As Generated.NameValueType = New Generated.NameValueType(nvlist.Count - 1) {}

        Dim i As Integer = 0
        ' Each element must be a DictionaryEntry, or the For Each cast throws.
        For Each nv As DictionaryEntry In nvlist

            Dim xmlNV As New Generated.NameValueType()
            xmlNV.Name = DirectCast(nv.Key, String)
            ' DirectCast of a Nothing value gives Nothing, so a pair with no value is written with
            ' its Value left Nothing.
            xmlNV.Value = DirectCast(nv.Value, String)

            xmlNVPairsList(i) = xmlNV
            i = i + 1
        Next

        Return xmlNVPairsList
    End Function

    ''' <summary>
    ''' xmlEnumItems must not be Nothing; every caller in this class checks before calling. Each
    ''' item becomes DictionaryEntry(Name, Value), in the original order.
    ''' </summary>
    Public Shared Function ConvertFromXmlNVList(ByVal xmlEnumItems As Generated.NameValueType()) As ArrayList
        Dim myEnumList As ArrayList
        ' The capacity matches the array. An empty array gives an empty list, which
        ' ConvertToXmlNVList later turns back into Nothing.
        myEnumList = New ArrayList(xmlEnumItems.Length)

        For Each nv In xmlEnumItems
            ' The Name becomes the entry's key and the Value its value, the shape
            ' ConvertToXmlNVList reads back with DirectCast to String.
            myEnumList.Add(New DictionaryEntry(nv.Name, nv.Value))
        Next

        Return myEnumList
    End Function

    'getLanguageCode maps the designer UI culture to that language's HTML RTE culture
    'selections from http://docs.telerik.com/devtools/winforms/common-features/spell-checking#spell-check-dictionaries 
    Private Shared Function getLanguageCode(ByVal culture As String) As String

        ' Row i holds the display name in column 0 and the code in column 1, and the lookup
        ' pairs them by index. Both columns must stay in step when rows are added. Several
        ' rows share a code; Divehi, Syriac, Punjabi and Urdu all give "ar".
        Dim langString(54, 1) As String
        ' "DisplayName"
        langString(0, 0) = "Afrikaans"
        langString(1, 0) = "Arabic"
        langString(2, 0) = "Bulgarian"
        langString(3, 0) = "Bihari"
        langString(4, 0) = "Bosnian"
        langString(5, 0) = "Catalan"
        langString(6, 0) = "Czech"
        langString(7, 0) = "Danish"
        langString(8, 0) = "German"
        langString(9, 0) = "Greek"
        langString(10, 0) = "English"
        langString(11, 0) = "Esperanto"
        langString(12, 0) = "Spanish"
        langString(13, 0) = "Estonian"
        langString(14, 0) = "Basque"
        langString(15, 0) = "Divehi"
        langString(16, 0) = "Syriac"
        langString(17, 0) = "Punjabi"
        langString(18, 0) = "Persian"
        langString(19, 0) = "Farci"
        langString(20, 0) = "Urdu"
        langString(21, 0) = "Finnish"
        langString(22, 0) = "Faroese"
        langString(23, 0) = "French"
        langString(24, 0) = "Galician"
        langString(25, 0) = "Hebrew"
        langString(26, 0) = "Hindi"
        langString(27, 0) = "Croatian"
        langString(28, 0) = "Hungarian"
        langString(29, 0) = "Italian"
        langString(30, 0) = "Japanese"
        langString(31, 0) = "Khmer"
        langString(32, 0) = "Korean"
        langString(33, 0) = "Lithuanian"
        langString(34, 0) = "Latvian"
        langString(35, 0) = "Mongolian"
        langString(36, 0) = "Malay"
        ' Bokmål comes before Norwegian, so a culture name such as Norwegian Bokmål matches this
        ' row first and returns nb instead of no.
        langString(37, 0) = "Bokmål"
        langString(38, 0) = "Flemish"
        langString(39, 0) = "Dutch"
        langString(40, 0) = "Norwegian"
        langString(41, 0) = "Polish"
        ' Brazil comes before Portuguese, so a culture name such as Portuguese (Brazil) matches
        ' this row by name and returns pt-br.
        langString(42, 0) = "Brazil"
        langString(43, 0) = "Portuguese"
        langString(44, 0) = "Romanian"
        langString(45, 0) = "Russian"
        langString(46, 0) = "Slovak"
        langString(47, 0) = "Slovenian"
        langString(48, 0) = "Serbian"
        langString(49, 0) = "Swedish"
        langString(50, 0) = "Thai"
        langString(51, 0) = "Turkish"
        langString(52, 0) = "Ukrainian"
        langString(53, 0) = "Vietnamese"
        ' Chinese maps to zh-cn. A culture such as zh-TW matches neither its name nor this code,
        ' so it falls back to en.
        langString(54, 0) = "Chinese"
        ' "Code"
        langString(0, 1) = "af"
        langString(1, 1) = "ar"
        langString(2, 1) = "bg"
        langString(3, 1) = "bn"
        langString(4, 1) = "bs"
        langString(5, 1) = "ca"
        langString(6, 1) = "cs"
        langString(7, 1) = "da"
        langString(8, 1) = "de"
        langString(9, 1) = "el"
        langString(10, 1) = "en"
        langString(11, 1) = "eo"
        langString(12, 1) = "es"
        langString(13, 1) = "et"
        langString(14, 1) = "eu"
        langString(15, 1) = "ar"
        langString(16, 1) = "ar"
        langString(17, 1) = "ar"
        langString(18, 1) = "fa"
        langString(19, 1) = "fa"
        langString(20, 1) = "ar"
        langString(21, 1) = "fi"
        langString(22, 1) = "fo"
        langString(23, 1) = "fr"
        langString(24, 1) = "gl"
        langString(25, 1) = "he"
        langString(26, 1) = "hi"
        langString(27, 1) = "hr"
        langString(28, 1) = "hu"
        langString(29, 1) = "it"
        langString(30, 1) = "ja"
        langString(31, 1) = "km"
        langString(32, 1) = "ko"
        langString(33, 1) = "lt"
        langString(34, 1) = "lv"
        langString(35, 1) = "mn"
        langString(36, 1) = "ms"
        langString(37, 1) = "nb"
        langString(38, 1) = "nl"
        langString(39, 1) = "nl"
        langString(40, 1) = "no"
        langString(41, 1) = "pl"
        langString(42, 1) = "pt-br"
        langString(43, 1) = "pt"
        langString(44, 1) = "ro"
        langString(45, 1) = "ru"
        langString(46, 1) = "sk"
        langString(47, 1) = "sl"
        langString(48, 1) = "sr"
        langString(49, 1) = "sv"
        langString(50, 1) = "th"
        langString(51, 1) = "tr"
        langString(52, 1) = "uk"
        langString(53, 1) = "vi"
        langString(54, 1) = "zh-cn"

        Dim i As Integer
        Dim cmp As String
        ' Checks if the language string contains the language name or starts with the code as a
        ' whole part, so "et-EE" gives "et" while "Estonian" is not taken for "es".
        For i = 0 To UBound(langString, 1)
            cmp = langString(i, 0)
            ' For de-DE the second test succeeds at row 8, since "de-de-" starts with "de-". For
            ' German (Germany) the first test succeeds at the same row, since the lower-cased name
            ' contains "german".
            If culture.ToLowerInvariant.Contains(cmp.ToLowerInvariant) _
                Or (culture.ToLowerInvariant & "-").StartsWith(langString(i, 1) & "-") _
                Or langString(i, 1).Contains(culture.ToLowerInvariant) Then
                ' The first matching row wins, so row order decides the result. A bare "pt" passes
                ' the third test at row 42, because "pt-br" contains it, and returns pt-br before
                ' row 43 is checked.
                Return langString(i, 1)
            End If
        Next
        ' A culture that matches no row, such as zh-TW, falls back to en. culture must not be
        ' Nothing, because ToLowerInvariant is called on it in every pass.
        Return "en"
    End Function
End Class
