' Models component definition documents as classes that XmlSerializer reads and writes, with
' ComponentDefinition as the root element and the other classes describing nested content in the
' same XML namespace. ComponentDefinition holds a SelfType, contained components and layout and
' page definition strings; the other classes hold table, alias, field and position strings for
' joins, selects, ordering, clusters and where clauses. Every property only reads or writes its
' backing field, so nothing is checked or normalized and readers must handle Nothing and free-form
' text. Where an initializer matches a DefaultValue attribute, that value is omitted on write and
' restored by the initializer on read.
Option Strict On
Option Explicit On


Namespace Generated
    
    ''' <summary>
    ''' As the XmlRoot type, this is the class to give an XmlSerializer when loading or saving a
    ''' whole document; IsNullable false means a Nothing instance is not written as an xsi:nil root.
    ''' DebuggerStepThrough makes the debugger step over these accessors, and DesignerCategory code
    ''' keeps Visual Studio from opening the file in a visual designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.galvavik.com/designer"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.galvavik.com/designer", IsNullable:=false)>  _
    Public Class ComponentDefinition
        
        ''' <summary>
        ''' Starts as a fixed label and has no DefaultValue attribute, so every written document
        ''' carries a Generator element; a document read without one keeps this label instead of
        ''' Nothing.
        ''' </summary>
        Private generatorField As String = "GalvaVik Designer"
        
        ''' <summary>
        ''' Nothing until assigned; the serializer leaves out Nothing strings when writing, so
        ''' Version may be absent from output and must be null-checked after reading.
        ''' </summary>
        Private versionField As String
        
        ''' <summary>
        ''' Nothing on a fresh instance and never created on demand, so code that builds a
        ''' definition in memory must assign a SelfType before touching its members.
        ''' </summary>
        Private selfField As SelfType
        
        ''' <summary>
        ''' Nothing until assigned; after reading, a document without a ComposedOf element can leave
        ''' this Nothing rather than an empty array, so iterate only after a null check.
        ''' </summary>
        Private composedOfField() As ContainedComponentType
        
        Private layoutDefinitionField As String
        
        Private pageDefinitionField As String
        
        Public Property Generator() As String
            Get
                Return Me.generatorField
            End Get
            Set
                Me.generatorField = value
            End Set
        End Property
        
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        Public Property Self() As SelfType
            Get
                Return Me.selfField
            End Get
            Set
                Me.selfField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serializes as one ComposedOf wrapper element holding one ContainedComponent element per
        ''' array entry; with IsNullable false a Nothing entry is not emitted as an xsi:nil element.
        ''' The array cannot grow in place, so adding a component means assigning a new, longer
        ''' array.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContainedComponent", IsNullable:=false)>  _
        Public Property ComposedOf() As ContainedComponentType()
            Get
                Return Me.composedOfField
            End Get
            Set
                Me.composedOfField = value
            End Set
        End Property
        
        ''' <summary>
        ''' LayoutDefinition and PageDefinition are opaque strings here; nothing in this class
        ''' loads, resolves or checks what they refer to.
        ''' </summary>
        Public Property LayoutDefinition() As String
            Get
                Return Me.layoutDefinitionField
            End Get
            Set
                Me.layoutDefinitionField = value
            End Set
        End Property
        
        Public Property PageDefinition() As String
            Get
                Return Me.pageDefinitionField
            End Get
            Set
                Me.pageDefinitionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Has no XmlRoot attribute, so within this model it is reached through
    ''' ComponentDefinition.Self and written as that child element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class SelfType
        
        Private nameField As String
        
        ''' <summary>
        ''' Type and SubType hold enum values with no initializer, so an unset instance holds each
        ''' enum's zero value; with no DefaultValue attribute that value is always written, and
        ''' XmlSerializer fails to write an enum value that matches no declared member.
        ''' </summary>
        Private typeField As ComponentType
        
        Private subTypeField As ComponentSubType
        
        ''' <summary>
        ''' MenuType, MenuOrientation and the master layout names are free strings rather than
        ''' enums, so a misspelled value passes through serialization unchanged and any checking
        ''' falls to whoever consumes it.
        ''' </summary>
        Private menuTypeField As String
        
        Private menuOrientationField As String
        
        Private masterLayoutField As String
        
        Private topMasterLayoutField As String
        
        Private newWindowMasterLayoutField As String
        
        Private popupMasterLayoutField As String
        
        ''' <summary>
        ''' Starts with a class name but carries no DefaultValue attribute, so it is always written;
        ''' a document without a PopupCssClass element reads back with this value, while an explicit
        ''' empty element reads back as an empty string.
        ''' </summary>
        Private popupCssClassField As String = "QPageSize"
        
        Private generateDirectoryField As String
        
        Private layoutField As String
        
        Private displayNameField As String
        
        Private descriptionField As String
        
        Private menuFileToHiliteField As String
        
        Private menuHiliteItemField As String
        
        ''' <summary>
        ''' Paired with DefaultValue(false) on the property below: false is left out of written XML
        ''' and restored by this initializer on read, so changing one without the other flips the
        ''' flag on round trips. Example: if the initializer became true, a saved false would be
        ''' omitted and reload as true.
        ''' </summary>
        Private readOnlyField As Boolean = false
        
        Private loginRequiredField As String
        
        ''' <summary>
        ''' CheckSum is stored as given; this class neither computes it nor compares it with the
        ''' other members.
        ''' </summary>
        Private checkSumField As String
        
        ''' <summary>
        ''' Nothing until assigned, like composedOfField, so EventBindings needs a null check before
        ''' iteration.
        ''' </summary>
        Private eventBindingsField() As EventBindingType
        
        ''' <summary>
        ''' The GenClass strings hold arbitrary text; XmlSerializer escapes characters such as &lt;
        ''' and &amp; on write and unescapes them on read, so callers store and receive the text
        ''' unescaped.
        ''' </summary>
        Private genClassInterfacesField As String
        
        Private genClassConstructorCodeField As String
        
        Private genClassCustomCodeField As String
        
        Private genClassCustomCodeInSec1Field As String
        
        ''' <summary>
        ''' Paired with DefaultValue("Large") on DeviceSize: the value Large is never written and
        ''' comes back from this initializer when the element is missing, while any other string is
        ''' written as a DeviceSize element.
        ''' </summary>
        Private deviceSizeField As String = "Large"
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Type() As ComponentType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property SubType() As ComponentSubType
            Get
                Return Me.subTypeField
            End Get
            Set
                Me.subTypeField = value
            End Set
        End Property
        
        Public Property MenuType() As String
            Get
                Return Me.menuTypeField
            End Get
            Set
                Me.menuTypeField = value
            End Set
        End Property
        
        Public Property MenuOrientation() As String
            Get
                Return Me.menuOrientationField
            End Get
            Set
                Me.menuOrientationField = value
            End Set
        End Property
        
        Public Property MasterLayout() As String
            Get
                Return Me.masterLayoutField
            End Get
            Set
                Me.masterLayoutField = value
            End Set
        End Property
        
        Public Property TopMasterLayout() As String
            Get
                Return Me.topMasterLayoutField
            End Get
            Set
                Me.topMasterLayoutField = value
            End Set
        End Property
        
        Public Property NewWindowMasterLayout() As String
            Get
                Return Me.newWindowMasterLayoutField
            End Get
            Set
                Me.newWindowMasterLayoutField = value
            End Set
        End Property
        
        Public Property PopupMasterLayout() As String
            Get
                Return Me.popupMasterLayoutField
            End Get
            Set
                Me.popupMasterLayoutField = value
            End Set
        End Property
        
        Public Property PopupCssClass() As String
            Get
                Return Me.popupCssClassField
            End Get
            Set
                Me.popupCssClassField = value
            End Set
        End Property
        
        Public Property GenerateDirectory() As String
            Get
                Return Me.generateDirectoryField
            End Get
            Set
                Me.generateDirectoryField = value
            End Set
        End Property
        
        Public Property Layout() As String
            Get
                Return Me.layoutField
            End Get
            Set
                Me.layoutField = value
            End Set
        End Property
        
        Public Property DisplayName() As String
            Get
                Return Me.displayNameField
            End Get
            Set
                Me.displayNameField = value
            End Set
        End Property
        
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property MenuFileToHilite() As String
            Get
                Return Me.menuFileToHiliteField
            End Get
            Set
                Me.menuFileToHiliteField = value
            End Set
        End Property
        
        Public Property MenuHiliteItem() As String
            Get
                Return Me.menuHiliteItemField
            End Get
            Set
                Me.menuHiliteItemField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Bracketed because ReadOnly is a Visual Basic keyword; the XML element is still named
        ''' ReadOnly.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(false)>  _
        Public Property [ReadOnly]() As Boolean
            Get
                Return Me.readOnlyField
            End Get
            Set
                Me.readOnlyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' LoginRequired is a String, not a Boolean, so the value is kept as the document spells it
        ''' and is not parsed here.
        ''' </summary>
        Public Property LoginRequired() As String
            Get
                Return Me.loginRequiredField
            End Get
            Set
                Me.loginRequiredField = value
            End Set
        End Property
        
        Public Property CheckSum() As String
            Get
                Return Me.checkSumField
            End Get
            Set
                Me.checkSumField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each binding is written as an Event element inside an EventBindings wrapper; IsNullable
        ''' false keeps Nothing entries from appearing as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Event", IsNullable:=false)>  _
        Public Property EventBindings() As EventBindingType()
            Get
                Return Me.eventBindingsField
            End Get
            Set
                Me.eventBindingsField = value
            End Set
        End Property
        
        Public Property GenClassInterfaces() As String
            Get
                Return Me.genClassInterfacesField
            End Get
            Set
                Me.genClassInterfacesField = value
            End Set
        End Property
        
        Public Property GenClassConstructorCode() As String
            Get
                Return Me.genClassConstructorCodeField
            End Get
            Set
                Me.genClassConstructorCodeField = value
            End Set
        End Property
        
        Public Property GenClassCustomCode() As String
            Get
                Return Me.genClassCustomCodeField
            End Get
            Set
                Me.genClassCustomCodeField = value
            End Set
        End Property
        
        Public Property GenClassCustomCodeInSec1() As String
            Get
                Return Me.genClassCustomCodeInSec1Field
            End Get
            Set
                Me.genClassCustomCodeInSec1Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' The DefaultValue must stay equal to the deviceSizeField initializer, or a value omitted
        ''' on write would reload as something else.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("Large")>  _
        Public Property DeviceSize() As String
            Get
                Return Me.deviceSizeField
            End Get
            Set
                Me.deviceSizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs a producer name with a consumer name as plain strings; nothing here checks that either
    ''' name refers to anything in the definition.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class EventBindingType
        
        Private producerField As String
        
        Private consumerField As String
        
        Public Property Producer() As String
            Get
                Return Me.producerField
            End Get
            Set
                Me.producerField = value
            End Set
        End Property
        
        Public Property Consumer() As String
            Get
                Return Me.consumerField
            End Get
            Set
                Me.consumerField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A name and a value, both strings with no initializers; each is Nothing until set and left
    ''' out of output while Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class RecordInfoNVType
        
        Private nameField As String
        
        Private valueField As String
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds a control name, an Active flag and its join lists; the flag starts false but has no
    ''' DefaultValue attribute, so Active is written even when false.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class ControlToFilterType
        
        ''' <summary>
        ''' Nothing until assigned; a filter read without any JoinList elements can leave this
        ''' Nothing.
        ''' </summary>
        Private joinListField() As JoinsListType
        
        Private activeField As Boolean = false
        
        Private controlNameField As String
        
        ''' <summary>
        ''' XmlElement on an array drops the wrapper: each entry is written as a JoinList element
        ''' directly under this type's element, and reading gathers them back into the array in
        ''' document order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("JoinList")>  _
        Public Property JoinList() As JoinsListType()
            Get
                Return Me.joinListField
            End Get
            Set
                Me.joinListField = value
            End Set
        End Property
        
        Public Property Active() As Boolean
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' ControlName is a plain string; no lookup against real controls happens in this class.
        ''' </summary>
        Public Property ControlName() As String
            Get
                Return Me.controlNameField
            End Get
            Set
                Me.controlNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Groups joins aimed at one table, named by TableToJoin and an optional TableToJoinAlias; the
    ''' alias has no initializer, so it is Nothing, not empty, when absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class JoinsListType
        
        Private joinField() As JoinType
        
        Private tableToJoinField As String
        
        Private tableToJoinAliasField As String
        
        ''' <summary>
        ''' Flattened like JoinList: each JoinType becomes a sibling Join element with no wrapper
        ''' around them.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Join")>  _
        Public Property Join() As JoinType()
            Get
                Return Me.joinField
            End Get
            Set
                Me.joinField = value
            End Set
        End Property
        
        Public Property TableToJoin() As String
            Get
                Return Me.tableToJoinField
            End Get
            Set
                Me.tableToJoinField = value
            End Set
        End Property
        
        Public Property TableToJoinAlias() As String
            Get
                Return Me.tableToJoinAliasField
            End Get
            Set
                Me.tableToJoinAliasField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One join step linking a left and a right JoinContentType; both sides are Nothing on a new
    ''' instance and must be assigned before their Table or Field can be read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class JoinType
        
        Private positionField As String
        
        Private tableToJoinField As String
        
        Private leftJoinContentField As JoinContentType
        
        Private rightJoinContentField As JoinContentType
        
        ''' <summary>
        ''' Declared as nonNegativeInteger in XML but held as a String, so ordering by position
        ''' needs a numeric parse: as text "10" sorts before "9", while as numbers 9 comes first.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property
        
        Public Property TableToJoin() As String
            Get
                Return Me.tableToJoinField
            End Get
            Set
                Me.tableToJoinField = value
            End Set
        End Property
        
        Public Property LeftJoinContent() As JoinContentType
            Get
                Return Me.leftJoinContentField
            End Get
            Set
                Me.leftJoinContentField = value
            End Set
        End Property
        
        Public Property RightJoinContent() As JoinContentType
            Get
                Return Me.rightJoinContentField
            End Get
            Set
                Me.rightJoinContentField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Names one side of a join by table, optional alias and field.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class JoinContentType
        
        Private tableField As String
        
        ''' <summary>
        ''' Paired with DefaultValue("") below: an empty alias is omitted from output and reads back
        ''' as an empty string rather than Nothing when absent, so callers can concatenate it
        ''' without a null check.
        ''' </summary>
        Private tableAliasField As String = ""
        
        Private fieldField As String
        
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute("")>  _
        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds table, field, alias and selection name plus Interval and PeriodsShown strings; none is
    ''' validated, so Interval may hold any text the document gives.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class ClusterType
        
        Private tableField As String
        
        Private fieldField As String
        
        Private selectAsField As String
        
        ''' <summary>
        ''' Same empty-string default pairing as JoinContentType's alias: omitted when empty,
        ''' restored as "" on read.
        ''' </summary>
        Private tableAliasField As String = ""
        
        Private intervalField As String
        
        Private periodsShownField As String
        
        ''' <summary>
        ''' A date kept as a string with an empty default paired with DefaultValue(""); it is not
        ''' parsed here, so format checks fall to whatever reads it.
        ''' </summary>
        Private firstStartDateField As String = ""
        
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
        
        Public Property SelectAs() As String
            Get
                Return Me.selectAsField
            End Get
            Set
                Me.selectAsField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute("")>  _
        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property
        
        Public Property Interval() As String
            Get
                Return Me.intervalField
            End Get
            Set
                Me.intervalField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same nonNegativeInteger-as-String rule as JoinType.Position; an XML value of 3 arrives
        ''' as the string "3".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property PeriodsShown() As String
            Get
                Return Me.periodsShownField
            End Get
            Set
                Me.periodsShownField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute("")>  _
        Public Property FirstStartDate() As String
            Get
                Return Me.firstStartDateField
            End Get
            Set
                Me.firstStartDateField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One ordering entry: a position, a column name and a direction string; Direction is free
    ''' text, so any value passes through untouched.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class OrderByType
        
        Private positionField As String
        
        Private columnNameField As String
        
        Private directionField As String
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property
        
        Public Property ColumnName() As String
            Get
                Return Me.columnNameField
            End Get
            Set
                Me.columnNameField = value
            End Set
        End Property
        
        Public Property Direction() As String
            Get
                Return Me.directionField
            End Get
            Set
                Me.directionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One selected column: table, optional alias, field, output name, an SQL operation and a
    ''' distinct flag.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class SelectType
        
        Private positionField As String
        
        Private tableField As String
        
        Private tableAliasField As String = ""
        
        Private fieldField As String
        
        Private selectAsField As String
        
        ''' <summary>
        ''' Starts at SQLOperationType.None but has no DefaultValue attribute, so even None is
        ''' written on every save.
        ''' </summary>
        Private sQLOperationField As SQLOperationType = SQLOperationType.None
        
        ''' <summary>
        ''' Starts false with no DefaultValue, so SetDistinct is written whether or not it was set.
        ''' </summary>
        Private setDistinctField As Boolean = false
        
        ''' <summary>
        ''' Same string-held nonNegativeInteger as the other Position properties; parse before
        ''' comparing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property
        
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute("")>  _
        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
        
        Public Property SelectAs() As String
            Get
                Return Me.selectAsField
            End Get
            Set
                Me.selectAsField = value
            End Set
        End Property
        
        Public Property SQLOperation() As SQLOperationType
            Get
                Return Me.sQLOperationField
            End Get
            Set
                Me.sQLOperationField = value
            End Set
        End Property
        
        Public Property SetDistinct() As Boolean
            Get
                Return Me.setDistinctField
            End Get
            Set
                Me.setDistinctField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one side of a query comparison by a kind plus prefix and suffix text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class QueryContentType
        
        ''' <summary>
        ''' Starts at Unknown with no DefaultValue, so Unknown is written whenever nothing else is
        ''' assigned.
        ''' </summary>
        Private typeField As QueryContentTypeType = QueryContentTypeType.Unknown
        
        ''' <summary>
        ''' Prefix and Suffix start empty but have no DefaultValue attribute, so empty values are
        ''' written as empty elements; a document that omits them reads back as "" rather than
        ''' Nothing.
        ''' </summary>
        Private prefixField As String = ""
        
        Private suffixField As String = ""
        
        Public Property Type() As QueryContentTypeType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property Prefix() As String
            Get
                Return Me.prefixField
            End Get
            Set
                Me.prefixField = value
            End Set
        End Property
        
        Public Property Suffix() As String
            Get
                Return Me.suffixField
            End Get
            Set
                Me.suffixField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs a left and a right QueryContentType, both Nothing until assigned, with an optional
    ''' foreign key name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class QueryType
        
        Private leftQueryContentField As QueryContentType
        
        Private rightQueryContentField As QueryContentType
        
        ''' <summary>
        ''' Starts empty with no DefaultValue, so ForeignKeyName is always written and reads back as
        ''' "" when missing.
        ''' </summary>
        Private foreignKeyNameField As String = ""
        
        Public Property LeftQueryContent() As QueryContentType
            Get
                Return Me.leftQueryContentField
            End Get
            Set
                Me.leftQueryContentField = value
            End Set
        End Property
        
        Public Property RightQueryContent() As QueryContentType
            Get
                Return Me.rightQueryContentField
            End Get
            Set
                Me.rightQueryContentField = value
            End Set
        End Property
        
        Public Property ForeignKeyName() As String
            Get
                Return Me.foreignKeyNameField
            End Get
            Set
                Me.foreignKeyNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A named string value tagged with a PassThroughValueType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class PassThroughNVType
        
        Private nameField As String
        
        Private valueField As String
        
        ''' <summary>
        ''' Paired with DefaultValue(InlineHtmlEncoded) below; that member is omitted on write and
        ''' restored by this initializer on read, so both must name the same member.
        ''' </summary>
        Private typeField As PassThroughValueType = PassThroughValueType.InlineHtmlEncoded
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute(PassThroughValueType.InlineHtmlEncoded)>  _
        Public Property Type() As PassThroughValueType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Maps an alias name to a table name; nothing here enforces that aliases are unique.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class AliasType
        
        Private aliasNameField As String
        
        Private tableNameField As String
        
        Public Property AliasName() As String
            Get
                Return Me.aliasNameField
            End Get
            Set
                Me.aliasNameField = value
            End Set
        End Property
        
        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set
                Me.tableNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An operand typed by OperandValueType, with the value itself kept as a string whatever the
    ''' type says.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class OperandType
        
        ''' <summary>
        ''' No initializer, so an unset operand holds OperandValueType's zero value, and it is
        ''' always written since there is no DefaultValue attribute.
        ''' </summary>
        Private typeField As OperandValueType
        
        Private valueField As String
        
        Public Property Type() As OperandValueType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One where-clause term: position, alias, field, operator and operand, plus foreign key,
    ''' radius and origin strings and two enum switches.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.galvavik.com/designer")>  _
    Public Class WhereClauseType
        
        Private positionField As String
        
        ''' <summary>
        ''' Unlike the TableAlias of JoinContentType, SelectType and ClusterType, this has no empty
        ''' initializer or DefaultValue, so it stays Nothing when absent and is written when set,
        ''' even as "".
        ''' </summary>
        Private tableAliasField As String
        
        Private fieldField As String
        
        Private operatorField As QueryOperatorType
        
        Private operandField As OperandType
        
        Private foreignKeyField As String
        
        ''' <summary>
        ''' Paired with DefaultValue(CompareDFKAType.Default); keep both in step so an omitted
        ''' Default reloads as Default.
        ''' </summary>
        Private compareDFKAField As CompareDFKAType = CompareDFKAType.Default
        
        ''' <summary>
        ''' Radius and Origin are strings with no parsing here; a numeric radius stays text until a
        ''' consumer converts it.
        ''' </summary>
        Private radiusField As String
        
        Private originField As String
        
        ''' <summary>
        ''' Paired with DefaultValue(IgnoreBlankStringType.No); the No value is omitted on write and
        ''' restored by this initializer on read.
        ''' </summary>
        Private ignoreBlankStringField As IgnoreBlankStringType = IgnoreBlankStringType.No
        
        ''' <summary>
        ''' Same string-held nonNegativeInteger as JoinType.Position.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property
        
        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Bracketed because Operator is a Visual Basic keyword; the element name stays Operator,
        ''' and with no initializer it starts at QueryOperatorType's zero value.
        ''' </summary>
        Public Property [Operator]() As QueryOperatorType
            Get
                Return Me.operatorField
            End Get
            Set
                Me.operatorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing until assigned; a where term read from XML without an Operand element leaves
        ''' this Nothing, so check it before reading Type or Value.
        ''' </summary>
        Public Property Operand() As OperandType
            Get
                Return Me.operandField
            End Get
            Set
                Me.operandField = value
            End Set
        End Property
        
        Public Property ForeignKey() As String
            Get
                Return Me.foreignKeyField
            End Get
            Set
                Me.foreignKeyField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute(CompareDFKAType.Default)>  _
        Public Property CompareDFKA() As CompareDFKAType
            Get
                Return Me.compareDFKAField
            End Get
            Set
                Me.compareDFKAField = value
            End Set
        End Property
        
        Public Property Radius() As String
            Get
                Return Me.radiusField
            End Get
            Set
                Me.radiusField = value
            End Set
        End Property
        
        Public Property Origin() As String
            Get
                Return Me.originField
            End Get
            Set
                Me.originField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute(IgnoreBlankStringType.No)>  _
        Public Property IgnoreBlankString() As IgnoreBlankStringType
            Get
                Return Me.ignoreBlankStringField
            End Get
            Set
                Me.ignoreBlankStringField = value
            End Set
        End Property
    End Class
    
End Namespace
