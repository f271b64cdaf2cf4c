Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element mapping_info
'''
'''String enumeration for the attribute (formerly property) "QueryContentType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum QueryContentTypeType
    
    ''' <summary>
    ''' Control is zero, not Unknown, so an unset value does not read as unknown.
    ''' </summary>
    Control
    
    TableField
    
    Unknown
End Enum
End Namespace
