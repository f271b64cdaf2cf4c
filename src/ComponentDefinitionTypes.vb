' Holds small data types for component definitions, chiefly QueryDefinition, which keeps a query's
' where clauses and table aliases in two SortedLists. Each where clause is an attribute dictionary
' keyed by its position as a string ("1", "2", ...), and its Position entry is kept equal to that
' key. A clause that names a TableAlias needs that alias registered first through AddTableAlias.
' Removals renumber the remaining clauses 1..n in numeric order, and AppendQueryDefinition merges
' another query's aliases and new clauses after the existing ones.
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports BaseClasses.Web.UI.WebControls
Imports System.Web

Imports System.CodeDom
Imports Microsoft.VisualBasic
Imports System.CodeDom.Compiler


Public Class ComponentDefinitionTypes

    Public Class NameValuePair
        Public Name As String
        Public Value As String
        Public Sub New(ByVal n As String, ByVal v As String)
            Me.Name = n
            Me.Value = v
        End Sub
    End Class

    Public Class ProducerConsumerPair
        Public Producer As String
        Public Consumer As String
        Public Sub New(ByVal p As String, ByVal c As String)
            Me.Producer = p
            Me.Consumer = c
        End Sub
    End Class

    Public Class QueryDefinition

        Public Description As String
        ''' <summary>
        ''' Maps a position string to a clause's attribute IDictionary. SortedList orders string
        ''' keys as text, so "10" sorts before "2"; code needing numeric order sorts by CInt itself.
        ''' </summary>
        Public whereClauses As SortedList = New SortedList
        ''' <summary>
        ''' Maps alias name to table name. AddTableAlias ignores a duplicate alias, so the first
        ''' table given for an alias is kept.
        ''' </summary>
        Public tableAliases As SortedList = New SortedList

        Public Function TableAliasExists(ByVal aliasName As String) As Boolean
            If tableAliases.ContainsKey(aliasName) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub AddTableAlias(ByVal aliasName As String, ByVal tableName As String)
            If Not tableAliases.ContainsKey(aliasName) Then
                tableAliases(aliasName) = tableName
            End If
        End Sub

        Public Sub RemoveTableAlias(ByVal aliasName As String)
            If Not tableAliases.ContainsKey(aliasName) Then
                Throw New ArgumentException("Table alias " & aliasName & " does not exist in list")
            End If
            tableAliases.Remove(aliasName)
        End Sub

        ''' <summary>
        ''' Aliases are copied first so that clauses naming them pass AddWhereClause's alias check.
        ''' Each incoming clause not matched by IsWhereClauseExist goes to Count + 1, so with
        ''' clauses 1..3 present the next goes to 4. Incoming clauses are read in the source list's
        ''' text key order. Both queries then hold the same dictionary objects, and their Position
        ''' entries are rewritten.
        ''' </summary>
        Public Sub AppendQueryDefinition(ByVal query As QueryDefinition)

            If query Is Nothing Then
                Return
            End If

            ' add all the table aliases in given queries
            ' to the ones already added here
            If (query.tableAliases IsNot Nothing) Then
                Dim aliases As IDictionaryEnumerator = query.tableAliases.GetEnumerator()
                Do While aliases.MoveNext
                    AddTableAlias(aliases.Key.ToString(), aliases.Value.ToString())
                Loop
            End If
            If (query.whereClauses IsNot Nothing) Then
                Dim clauses As IDictionaryEnumerator = query.whereClauses.GetEnumerator()
                Do While clauses.MoveNext
                    Dim val As IDictionary = CType(clauses.Value, IDictionary)
                    If Not IsWhereClauseExist(val) Then
                        AddWhereClause(whereClauses.Count + 1, val)
                    End If
                Loop
            End If
        End Sub

        Public Sub AddWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary)
            Dim pos As String = position.ToString()
            ' The clause's Position follows the position it is added under.
            clauseAttributes("Position") = pos
            ' check if the table alias exists if it is passed in 
            If clauseAttributes.Contains("TableAlias") Then
                Dim aliasName As String = clauseAttributes.Item("TableAlias").ToString()
                If Not tableAliases.ContainsKey(aliasName) Then
                    ' An alias that is not a key but equals a registered table name drops the
                    ' clause silently. With aliases {"T1" -> "Orders"}, TableAlias "Orders"
                    ' returns here, while "X" throws.
                    If tableAliases.ContainsValue(aliasName) Then
                        Return
                    Else
                        Throw New ArgumentException("Table alias " & aliasName & " does not exist in list")
                    End If

                End If
            End If
            ' SortedList.Add throws ArgumentException if the position is already taken; replacing
            ' a clause goes through UpdateWhereClause.
            whereClauses.Add(pos, clauseAttributes)
        End Sub

        ''' <summary>
        ''' Replaces the clause at an existing position without AddWhereClause's TableAlias check.
        ''' </summary>
        Public Sub UpdateWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary)

            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then
                Throw New ArgumentException("Cannot update clause since position " & pos & " is not existing")
            End If
            clauseAttributes("Position") = pos
            whereClauses(pos) = clauseAttributes
        End Sub

        Public Sub RemoveWhereClause(ByVal position As Integer)
            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then
                Throw New ArgumentException("Clause at position " & pos & " is missing")
            End If
            whereClauses.Remove(pos)

            'Re-number the where clauses position AFTER a delete, in the order of their numbers.  There can be no gap!
            Dim i As Integer = 1
            Dim de As DictionaryEntry
            Dim newlist As SortedList = New SortedList()
            Dim t As IDictionary
            ' This sorts by the key's integer value, not the list's text order. After removing "2"
            ' from 1, 2, 3, 10, the clauses become 1, 2, 3, with the old 10 last. Position is
            ' rewritten in the stored dictionaries themselves.
            For Each de In whereClauses.Cast(Of DictionaryEntry)().OrderBy(Function(e) CInt(e.Key))
                t = CType(de.Value, IDictionary)
                t("Position") = i.ToString
                newlist.Add(i.ToString, t)
                i = i + 1
            Next
            whereClauses = newlist
        End Sub

        ''' <summary>
        ''' Drops every clause whose Operand.Type is exactly "Formula" and whose Operand.Value
        ''' equals the formula, ignoring case. The rest are renumbered 1..n even when nothing
        ''' matches, in the order of their numbers.
        ''' </summary>
        Public Sub RemoveWhereClauseWithFormula(ByVal formula As String)
            'Re-number the where clauses position AFTER a delete, in the order of their numbers.  There can be no gap!
            Dim i As Integer = 1
            Dim de As DictionaryEntry
            Dim newlist As SortedList = New SortedList()
            Dim t As IDictionary
            For Each de In whereClauses.Cast(Of DictionaryEntry)().OrderBy(Function(e) CInt(e.Key))
                t = CType(de.Value, IDictionary)
                ' A formula of Nothing throws here once a Formula clause with a value is reached.
                ' ToLower on both sides makes the match case-insensitive.
                If t("Operand.Type") IsNot Nothing AndAlso t("Operand.Type").ToString = "Formula" AndAlso t("Operand.Value") IsNot Nothing AndAlso t("Operand.Value").ToString.ToLower = formula.ToLower Then
                    ' no nothing, just remove from list
                Else
                    t("Position") = i.ToString
                    newlist.Add(i.ToString, t)
                    i = i + 1
                End If
            Next
            whereClauses = newlist
        End Sub

        Public Function GetWhereClause(ByVal position As Integer) As IDictionary
            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then
                Throw New ArgumentException("Clause at position " & pos & " is missing")
            End If
            ' Returns the stored dictionary itself, so changes made to it change this query.
            Return CType(whereClauses(pos), IDictionary)
        End Function

        Public Function GetAllTableAliases() As IDictionary
            ' Returns the live list, not a copy.
            Return tableAliases
        End Function

        ''' <summary>
        ''' Returns True when some stored clause has every one of its keys in the given clause with
        ''' an equal string value; extra keys in the given clause do not matter. Stored clauses
        ''' carry Position, so a match also needs the same Position. For example, stored {Position
        ''' "1", Field "A"} matches {Position "1", Field "A", Op "="} but not the same clause with
        ''' Position "2". A stored clause with no entries matches any clause.
        ''' </summary>
        Public Function IsWhereClauseExist(ByVal whereclause As IDictionary) As Boolean

            If whereclause Is Nothing OrElse whereClauses Is Nothing Then
                Return False
            End If

            Dim clauses As IDictionaryEnumerator = whereClauses.GetEnumerator()
            Do While clauses.MoveNext

                Dim realval As IDictionary = CType(clauses.Value, IDictionary)

                Dim clauseVals As IDictionaryEnumerator = realval.GetEnumerator()
                Dim clauseMatch As Boolean = True
                Do While clauseVals.MoveNext
                    Dim key As String = clauseVals.Key.ToString()
                    Dim val As String = CStr(clauseVals.Value)
                    If whereclause.Contains(key) AndAlso StringUtils.InvariantEquals(CStr(whereclause(key)), val, False) Then
                        'match
                    Else

                        clauseMatch = False
                    End If
                Loop
                If clauseMatch Then
                    Return True
                End If

            Loop
            Return False
        End Function

    End Class

    'This class is just to store Query Definitions
    Public Class Querys
        ''' <summary>
        ''' A keyed collection of query definitions; this class does not type or check its keys and
        ''' values.
        ''' </summary>
        Public query As SortedList = New SortedList()
    End Class

End Class
