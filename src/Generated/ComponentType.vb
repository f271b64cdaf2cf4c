' Lists the kinds of component a component definition can describe, from pages and buttons to
' filters, statistics, tab panels and data sources. The XmlType attribute places the enum in the
' designer namespace for XML serialization, where each member is written under its own name.
Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "ComponentType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum ComponentType
    
    ''' <summary>
    ''' Page is the zero value, so a ComponentType field that was never set holds Page rather than
    ''' Unspecified.
    ''' </summary>
    Page
    
    Master
    
    ImageButton
    
    LinkButton
    
    OrderSort
    
    PushButton
    
    [Any]
    
    Button
    
    [Footer]
    
    [Header]
    
    Menu
    
    Pagination
    
    RangeFilter
    
    Search
    
    Table
    
    DatePagination
    
    FieldValue
    
    CategoryFilter
    
    DateFilter
    
    FieldFilter
    
    FieldSort
    
    SearchFilter
    
    SubCategoryFilter
    
    Html
    
    HyperLink
    
    Image
    
    Label
    
    [Literal]
    
    Text
    
    Record
    
    FieldStatistic
    
    TableStatistic
    
    Unspecified
    
    Selection
    
    UserControl
    
    FieldLabel
    
    PagingControl
    
    ParameterBinding
    
    TextBox
    
    TabContainer
    
    TabPanel
    
    UpdatePanel
    
    Aspx
    
    CustomControl
    
    ''' <summary>
    '''Datasource Component
    ''' </summary>
    DataSource
End Enum
End Namespace
