Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element mapping_info
'''String enumeration for the attribute (formerly property) "IgnoreBlankString"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum IgnoreBlankStringType
    
    ''' <summary>
    ''' Yes is zero, so an unset value of this type reads as Yes.
    ''' </summary>
    Yes
    
    No
End Enum
End Namespace
