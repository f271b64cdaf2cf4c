Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "ComponentSubType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum ComponentSubType
    
    ''' <summary>
    '''regular dot net web control or ui component
    ''' </summary>
    DotNet
    
    ''' <summary>
    '''sharepoint nested web part
    ''' </summary>
    SharePointNested
    
    ''' <summary>
    '''sharepoint default web part
    ''' </summary>
    SharePointDefault
End Enum
End Namespace
