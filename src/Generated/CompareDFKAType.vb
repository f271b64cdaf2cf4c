Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "CompareDFKA"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum CompareDFKAType
    
    ''' <summary>
    '''apply the setting in project metadata
    ''' </summary>
    [Default]
    
    ''' <summary>
    '''yes
    ''' </summary>
    Yes
    
    ''' <summary>
    '''no
    ''' </summary>
    No
End Enum
End Namespace
