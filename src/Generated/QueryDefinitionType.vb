' Groups a query's description, its where-clause entries and its table aliases as serializable
' data. ContainedComponentType holds one of these as QueryDefinition, and no query text is built
' here.
Imports GalvaVik.Designer.Cdf.Generated

Namespace Generated

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class QueryDefinitionType

        Private descriptionField As String

        Private whereClauseField() As WhereClauseType

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = Value
            End Set
        End Property

        ''' <summary>
        ''' No wrapper: each entry is written as a sibling WhereClause element, so two clauses give
        ''' two WhereClause elements in a row.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("WhereClause")>  _
        Public Property WhereClause() As WhereClauseType()
            Get
                Return Me.whereClauseField
            End Get
            Set
                Me.whereClauseField = Value
            End Set
        End Property

        Private tableAliasesField() As AliasType

        ''' <summary>
        ''' Wrapped form: a TableAliases element holding one Alias per entry; Nothing writes
        ''' nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Alias", IsNullable:=false)>  _
        Public Property TableAliases() As AliasType()
            Get
                Return Me.tableAliasesField
            End Get
            Set
                Me.tableAliasesField = Value
            End Set
        End Property

    End Class

End Namespace
