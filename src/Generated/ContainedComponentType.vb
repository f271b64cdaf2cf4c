' Holds one contained component of a designer document as a plain data object for XmlSerializer.
' Each public property maps to a child element in the designer namespace, and nothing here
' computes or validates values. Simple settings are strings, enums and Booleans. Repeated content
' is held as arrays of other generated types, each wrapped in a container element named after the
' property, except MarriageApplyTo. Every enum and Boolean property except Type pairs with an
' XmlIgnore'd Specified flag, which the serializer checks on write and sets on read, so callers
' must set a value and its flag together.
Imports GalvaVik.Designer.Cdf.Generated

Namespace Generated

    ''' <summary>
    ''' Serializable lets runtime serialization copy the private fields, and XmlTypeAttribute places
    ''' the type and its child elements in the designer namespace. DesignerCategory makes design
    ''' tools open the class as code, and DebuggerStepThrough makes the debugger skip these
    ''' accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class ContainedComponentType

        ''' <summary>
        ''' String members like this one need no Specified companion: a value of Nothing already
        ''' makes the serializer omit the element, and an absent element reads back as Nothing.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Starts at Unspecified to match the DefaultValue on Type. Reading a document without a
        ''' Type element leaves this value, so the initializer and the attribute must name the same
        ''' member, or an omitted value would read back as something different.
        ''' </summary>
        Private typeField As ComponentType = ComponentType.Unspecified

        Private panelStyleField As String

        Private imageUrlField As String

        Private fieldField As String

        ''' <summary>
        ''' With no initializer this starts at the enum's zero value, which is written only once
        ''' DisplayStyleSpecified is True.
        ''' </summary>
        Private displayStyleField As DisplayStyleType

        ''' <summary>
        ''' Recognized by name as the presence flag for displayStyleField; it starts False, so a
        ''' newly created component writes no DisplayStyle element.
        ''' </summary>
        Private displayStyleFieldSpecified As Boolean

        Private fieldValueStyleField As FieldValueStyleType

        Private fieldValueStyleFieldSpecified As Boolean

        Private widthField As String

        Private descriptionField As String

        Private editableField As Boolean

        Private editableFieldSpecified As Boolean

        Private tableField As String

        Private recordSourceField As String

        Private urlKeyField As String

        Private nullValueTextField As String

        Private autoGenerateItemsField As Boolean

        Private autoGenerateItemsFieldSpecified As Boolean

        Private maxItemsField As String

        Private paginationTypeField As PaginationType

        Private paginationTypeFieldSpecified As Boolean

        ''' <summary>
        ''' Schema type ID means a Name is expected to be unique within a document and to be a valid
        ''' XML name, but this class stores any string without checking either.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="ID")>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = Value
            End Set
        End Property

        ''' <summary>
        ''' The serializer writes Type only when it differs from this default, so Unspecified
        ''' produces no element and any other member produces one; no Specified flag is needed.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(ComponentType.Unspecified)>  _
        Public Property Type() As ComponentType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = Value
            End Set
        End Property

        Public Property PanelStyle() As String
            Get
                Return Me.panelStyleField
            End Get
            Set
                Me.panelStyleField = Value
            End Set
        End Property

        ''' <summary>
        ''' anyURI is a schema label only; the value stays a String and no URI parsing happens in
        ''' this class, so relative or malformed text is kept as given.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")>  _
        Public Property ImageUrl() As String
            Get
                Return Me.imageUrlField
            End Get
            Set
                Me.imageUrlField = Value
            End Set
        End Property

        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = Value
            End Set
        End Property

        Public Property DisplayStyle() As DisplayStyleType
            Get
                Return Me.displayStyleField
            End Get
            Set
                Me.displayStyleField = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting DisplayStyle does not touch this flag, so assigning the style alone leaves the
        ''' element unwritten. After a read, True means the element was present, which tells a
        ''' stored zero value apart from an absent one.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property DisplayStyleSpecified() As Boolean
            Get
                Return Me.displayStyleFieldSpecified
            End Get
            Set
                Me.displayStyleFieldSpecified = Value
            End Set
        End Property

        Public Property FieldValueStyle() As FieldValueStyleType
            Get
                Return Me.fieldValueStyleField
            End Get
            Set
                Me.fieldValueStyleField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldValueStyleSpecified() As Boolean
            Get
                Return Me.fieldValueStyleFieldSpecified
            End Get
            Set
                Me.fieldValueStyleFieldSpecified = Value
            End Set
        End Property

        ''' <summary>
        ''' nonNegativeInteger maps to String in the serializer, so a width arrives as text such as
        ''' "120" and must be parsed by its consumer; this class does not reject negative or
        ''' non-numeric text.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Width() As String
            Get
                Return Me.widthField
            End Get
            Set
                Me.widthField = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = Value
            End Set
        End Property

        ''' <summary>
        ''' Example: Editable = False with EditableSpecified = True writes an Editable element
        ''' containing false. With the flag left False nothing is written, which on read cannot be
        ''' told apart from never having set it.
        ''' </summary>
        Public Property Editable() As Boolean
            Get
                Return Me.editableField
            End Get
            Set
                Me.editableField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property EditableSpecified() As Boolean
            Get
                Return Me.editableFieldSpecified
            End Get
            Set
                Me.editableFieldSpecified = Value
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

        Public Property RecordSource() As String
            Get
                Return Me.recordSourceField
            End Get
            Set
                Me.recordSourceField = Value
            End Set
        End Property

        Public Property UrlKey() As String
            Get
                Return Me.urlKeyField
            End Get
            Set
                Me.urlKeyField = Value
            End Set
        End Property

        Public Property NullValueText() As String
            Get
                Return Me.nullValueTextField
            End Get
            Set
                Me.nullValueTextField = Value
            End Set
        End Property

        ''' <summary>
        ''' Array fields start as Nothing. A Nothing array writes no element, and reading a document
        ''' without that element leaves it Nothing, so consumers must check for Nothing before
        ''' iterating.
        ''' </summary>
        Private specifiedItemsField() As NameValueType

        Private layoutField As String

        Private eventBindingsField() As EventBindingType

        Private queryDefinitionField As QueryDefinitionType

        Private passthroughAttributesField() As PassThroughNVType

        Private substitutionsField() As SubstitutionsTypeVariable

        Private insideControlField As String

        Private controlClassField As String

        Private insideItemTemplateField As Boolean

        Private insideItemTemplateFieldSpecified As Boolean

        Private querysField() As QueryType

        Private selectsField() As SelectType

        Private joinsField() As JoinsListType

        Private orderBysField() As OrderByType

        Private clusterField As ClusterType

        Private marriageApplyToField() As String

        Private controlsToFilterField() As ControlToFilterType

        Private recordInfoAttributesField() As RecordInfoNVType

        Public Property AutoGenerateItems() As Boolean
            Get
                Return Me.autoGenerateItemsField
            End Get
            Set
                Me.autoGenerateItemsField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AutoGenerateItemsSpecified() As Boolean
            Get
                Return Me.autoGenerateItemsFieldSpecified
            End Get
            Set
                Me.autoGenerateItemsFieldSpecified = Value
            End Set
        End Property

        ''' <summary>
        ''' Same string mapping as Width: a limit such as "50" stays text, and Nothing omits the
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property MaxItems() As String
            Get
                Return Me.maxItemsField
            End Get
            Set
                Me.maxItemsField = Value
            End Set
        End Property

        Public Property PaginationType() As PaginationType
            Get
                Return Me.paginationTypeField
            End Get
            Set
                Me.paginationTypeField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property PaginationTypeSpecified() As Boolean
            Get
                Return Me.paginationTypeFieldSpecified
            End Get
            Set
                Me.paginationTypeFieldSpecified = Value
            End Set
        End Property

        ''' <summary>
        ''' Fields and properties are interleaved here. No Order is given on any element attribute,
        ''' so written element order follows the order in which reflection returns the public
        ''' properties, and moving a property declaration can change the output order.
        ''' </summary>
        Private controlNameField As String

        Public Property ControlName() As String
            Get
                Return Me.controlNameField
            End Get
            Set
                Me.controlNameField = Value
            End Set
        End Property

        Private fieldStatisticTypeField As FieldStatisticType

        ''' <summary>
        ''' Type and scope statistics each carry their own flag, so either can be present without
        ''' the other, for example a statistic type written with no scope.
        ''' </summary>
        Private fieldStatisticTypeFieldSpecified As Boolean

        Private fieldStatisticScopeField As FieldStatisticScope

        Private fieldStatisticScopeFieldSpecified As Boolean

        Public Property FieldStatisticType() As FieldStatisticType
            Get
                Return Me.fieldStatisticTypeField
            End Get
            Set
                Me.fieldStatisticTypeField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldStatisticTypeSpecified() As Boolean
            Get
                Return Me.fieldStatisticTypeFieldSpecified
            End Get
            Set
                Me.fieldStatisticTypeFieldSpecified = Value
            End Set
        End Property

        Public Property FieldStatisticScope() As FieldStatisticScope
            Get
                Return Me.fieldStatisticScopeField
            End Get
            Set
                Me.fieldStatisticScopeField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldStatisticScopeSpecified() As Boolean
            Get
                Return Me.fieldStatisticScopeFieldSpecified
            End Get
            Set
                Me.fieldStatisticScopeFieldSpecified = Value
            End Set
        End Property

        ''' <summary>
        ''' Written as a SpecifiedItems wrapper holding one Item element per entry; null entries are
        ''' skipped rather than written as nil elements. The getter returns the stored array itself,
        ''' so editing its elements edits this component.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Item", IsNullable:=false)>  _
        Public Property SpecifiedItems() As NameValueType()
            Get
                Return Me.specifiedItemsField
            End Get
            Set
                Me.specifiedItemsField = Value
            End Set
        End Property

        Public Property Layout() As String
            Get
                Return Me.layoutField
            End Get
            Set
                Me.layoutField = Value
            End Set
        End Property

        ''' <summary>
        ''' An empty array writes an empty EventBindings wrapper, whereas Nothing writes no wrapper
        ''' at all. They read back differently, as an empty array versus Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Event", IsNullable:=false)>  _
        Public Property EventBindings() As EventBindingType()
            Get
                Return Me.eventBindingsField
            End Get
            Set
                Me.eventBindingsField = Value
            End Set
        End Property

        ''' <summary>
        ''' A single nested object written as one QueryDefinition element with its own child
        ''' elements; Nothing omits it entirely.
        ''' </summary>
        Public Property QueryDefinition() As QueryDefinitionType
            Get
                Return Me.queryDefinitionField
            End Get
            Set
                Me.queryDefinitionField = Value
            End Set
        End Property

        ''' <summary>
        ''' Attribute is also the item name in RecordInfoAttributes. Only the wrapper element name,
        ''' PassthroughAttributes versus RecordInfoAttributes, keeps the two lists apart in the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Attribute", IsNullable:=false)>  _
        Public Property PassthroughAttributes() As PassThroughNVType()
            Get
                Return Me.passthroughAttributesField
            End Get
            Set
                Me.passthroughAttributesField = Value
            End Set
        End Property

        ''' <summary>
        ''' Each SubstitutionsTypeVariable entry is written as a Variable element inside the
        ''' Substitutions wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Variable", IsNullable:=false)>  _
        Public Property Substitutions() As SubstitutionsTypeVariable()
            Get
                Return Me.substitutionsField
            End Get
            Set
                Me.substitutionsField = Value
            End Set
        End Property

        Public Property InsideControl() As String
            Get
                Return Me.insideControlField
            End Get
            Set
                Me.insideControlField = Value
            End Set
        End Property

        Public Property ControlClass() As String
            Get
                Return Me.controlClassField
            End Get
            Set
                Me.controlClassField = Value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same Specified rule as Editable: unless InsideItemTemplateSpecified is also
        ''' True, even a True value is not written.
        ''' </summary>
        Public Property InsideItemTemplate() As Boolean
            Get
                Return Me.insideItemTemplateField
            End Get
            Set
                Me.insideItemTemplateField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property InsideItemTemplateSpecified() As Boolean
            Get
                Return Me.insideItemTemplateFieldSpecified
            End Get
            Set
                Me.insideItemTemplateFieldSpecified = Value
            End Set
        End Property

        ''' <summary>
        ''' Querys, Selects, Joins and OrderBys are independent arrays. Nothing in this class keeps
        ''' their lengths or contents in step, so any correspondence between them is up to the code
        ''' that fills them.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Query", IsNullable:=false)>  _
        Public Property Querys() As QueryType()
            Get
                Return Me.querysField
            End Get
            Set
                Me.querysField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("Select", IsNullable:=false)>  _
        Public Property Selects() As SelectType()
            Get
                Return Me.selectsField
            End Get
            Set
                Me.selectsField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("JoinList", IsNullable:=false)>  _
        Public Property Joins() As JoinsListType()
            Get
                Return Me.joinsField
            End Get
            Set
                Me.joinsField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("OrderBy", IsNullable:=false)>  _
        Public Property OrderBys() As OrderByType()
            Get
                Return Me.orderBysField
            End Get
            Set
                Me.orderBysField = Value
            End Set
        End Property

        Public Property Cluster() As ClusterType
            Get
                Return Me.clusterField
            End Get
            Set
                Me.clusterField = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array drops the wrapper: each string becomes its own MarriageApplyTo
        ''' element directly inside the component. Two entries give two sibling elements, and on
        ''' read all such siblings are gathered into this array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("MarriageApplyTo")>  _
        Public Property MarriageApplyTo() As String()
            Get
                Return Me.marriageApplyToField
            End Get
            Set
                Me.marriageApplyToField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("ControlToFilter", IsNullable:=false)>  _
        Public Property ControlsToFilter() As ControlToFilterType()
            Get
                Return Me.controlsToFilterField
            End Get
            Set
                Me.controlsToFilterField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("Attribute", IsNullable:=false)>  _
        Public Property RecordInfoAttributes() As RecordInfoNVType()
            Get
                Return Me.recordInfoAttributesField
            End Get
            Set
                Me.recordInfoAttributesField = Value
            End Set
        End Property

        Private parentControlNameField As String

        ''' <summary>
        ''' Stored as given; nothing here checks that it matches the ControlName of another
        ''' component.
        ''' </summary>
        Public Property ParentControlName() As String
            Get
                Return Me.parentControlNameField
            End Get
            Set
                Me.parentControlNameField = Value
            End Set
        End Property

    End Class

End Namespace
