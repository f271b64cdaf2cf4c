Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "FieldStatisticType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum FieldStatisticType
    
    ''' <summary>
    ''' Sum is the only member and also the zero default.
    ''' </summary>
    Sum
End Enum
End Namespace
