Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element mapping_info
'''
'''String enumeration for the attribute (formerly property) "DisplayStyle"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum DisplayStyleType
    
    ''' <summary>
    ''' Image is the only member, so it is also the zero default.
    ''' </summary>
    Image
End Enum
End Namespace
