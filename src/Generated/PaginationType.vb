Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "PaginationType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum PaginationType
    
    ''' <summary>
    ''' CurrentPage is zero and is what an unset field holds. XML uses the member names as written.
    ''' </summary>
    CurrentPage
    
    FirstItem
    
    FirstPage
    
    LastItem
    
    LastPage
    
    NextPage
    
    PageSize
    
    PreviousPage
    
    TotalItems
    
    TotalPages
End Enum
End Namespace
