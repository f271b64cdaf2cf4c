Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "FieldStatisticScope"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum FieldStatisticScope
    
    ''' <summary>
    ''' AllPages is zero, so an unset field of this type means all pages.
    ''' </summary>
    AllPages
    
    CurrentPage
End Enum
End Namespace
