' Carries one name and value string pair, serialized as Name and Value child elements;
' ContainedComponentType lists these as Item entries under SpecifiedItems.
Namespace Generated

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class NameValueType

        Private nameField As String

        Private valueField As String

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
                ' Inside Set, Value is the implicit parameter, not this property, so the
                ' assignment stores the incoming text.
                Me.valueField = Value
            End Set
        End Property

    End Class

End Namespace
