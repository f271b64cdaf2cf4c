Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element mapping_info
'''
'''String enumeration for the attribute (formerly property) "FieldValueStyle"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum FieldValueStyleType
    
    ''' <summary>
    ''' With no XmlEnum attributes, XML values are the member names as written, so Hyperlink differs
    ''' in case from HyperLink in ComponentType.
    ''' </summary>
    CheckBox
    
    DropDownList
    
    Hyperlink
    
    Label
    
    RadioButton
    
    RadioButtonList
    
    TextBox
    
    [Literal]
    
    Image
    
    FileUpload
    
    FileDownload
    
    ImageButton
    
    LinkButton
    
    PushButton
    
    ListBox
    
    QuickSelector
End Enum
End Namespace
