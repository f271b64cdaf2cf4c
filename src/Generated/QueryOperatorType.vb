Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element mapping_info
'''
'''String enumeration for the attribute (formerly property) "QueryOperator"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum QueryOperatorType
    
    ''' <summary>
    '''equal to
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("=")>  _
    [Item]
    
    ''' <summary>
    '''less than
    ''' </summary>
    lessThan
    
    ''' <summary>
    '''greater than
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute(">")>  _
    Item1
    
    ''' <summary>
    '''not equal to
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("!=")>  _
    Item2
    
    ''' <summary>
    '''more than or equal to
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute(">=")>  _
    Item3
    
    ''' <summary>
    '''is null
    ''' </summary>
    [null]
    
    ''' <summary>
    '''is not null
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("!null")>  _
    null1
    
    ''' <summary>
    '''sql like
    ''' </summary>
    [like]
    
    ''' <summary>
    '''not sql like
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("!like")>  _
    like1
    
    ''' <summary>
    '''String Starts with
    ''' </summary>
    startsWith
    
    ''' <summary>
    '''String ends with
    ''' </summary>
    endsWith
    
    ''' <summary>
    '''contains
    ''' </summary>
    [contains]
    
    ''' <summary>
    '''does not contain
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("!contains")>  _
    contains1
    
    ''' <summary>
    '''lesser than or equal to
    ''' </summary>
    lessThanOrEqualTo
    
    ''' <summary>
    '''less than
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("<")>  _
    Item4
    
    ''' <summary>
    '''less than or equal to
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("<=")>  _
    Item5
End Enum
End Namespace
