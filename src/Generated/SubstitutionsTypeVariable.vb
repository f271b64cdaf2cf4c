' Describes one substitution variable: a name plus string settings such as value, file value,
' type, and server, database and table details, all stored as given. ContainedComponentType keeps
' an array of these and writes each one as a Variable element under Substitutions. Every member is
' a String, so a member left as Nothing is simply omitted on write.
Imports GalvaVik.Designer.Cdf.Generated

Namespace Generated

    ''' <summary>
    ''' AnonymousType means the schema type has no global name of its own and is defined inside its
    ''' containing element, so schema export nests it rather than naming it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class SubstitutionsTypeVariable

        Private nameField As String

        Private valueField As String

        Private filevalueField As String

        Private typeField As String

        Private serverField As String

        Private databaseField As String

        Private tableField As String

        Private infoField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                ' Value here is the Set parameter, which shadows the property of the same name.
                Me.valueField = Value
            End Set
        End Property

        Public Property Filevalue() As String
            Get
                Return Me.filevalueField
            End Get
            Set
                Me.filevalueField = Value
            End Set
        End Property

        ''' <summary>
        ''' Type is free text here, not an enum, so no set of allowed values is enforced.
        ''' </summary>
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = Value
            End Set
        End Property

        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set
                Me.serverField = Value
            End Set
        End Property

        Public Property Database() As String
            Get
                Return Me.databaseField
            End Get
            Set
                Me.databaseField = Value
            End Set
        End Property

        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = Value
            End Set
        End Property

        Public Property Info() As String
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = Value
            End Set
        End Property

    End Class

End Namespace
