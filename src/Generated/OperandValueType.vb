Imports System.CodeDom.Compiler
Namespace Generated

''' <summary>
'''Type for element component_definition
'''String enumeration for the attribute (formerly property) "OperandValueType"
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.galvavik.com/designer")>  _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
Public Enum OperandValueType
    
    FieldReference
    
    QueryString
    
    Constant
    
    ''' <summary>
    ''' RemoveWhereClauseWithFormula compares the Operand.Type attribute against the text "Formula",
    ''' which matches this member's name.
    ''' </summary>
    Formula
    
    BuiltInFunction
    
    CustomFunction
    
    CurrentRow
    
    ''' <summary>
    ''' a field Ctrl reference
    ''' </summary>
    FieldCtrl
End Enum
End Namespace
