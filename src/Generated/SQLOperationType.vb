Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "SQLOperationType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum SQLOperationType
    
    ''' <summary>
    ''' SUM is zero, so an unset value means SUM rather than None.
    ''' </summary>
    SUM
    
    COUNT
    
    MIN
    
    MAX
    
    AVG
    
    ''' <summary>
    '''in value and info
    ''' </summary>
    None
End Enum
End Namespace
