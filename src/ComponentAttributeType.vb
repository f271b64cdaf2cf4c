''' <summary>
''' Keys of the attribute dictionary of a ComponentAttributeGroup, each the literal the rest of
''' the library writes for that attribute.
''' </summary>
Public NotInheritable Class ComponentAttributeType
    Public Const Name As String = "Name"
    Public Const Type As String = "Type"
    Public Const Field As String = "Field"
    Public Const FieldDisplayStyle As String = "FieldDisplayStyle"
    Public Const InsideControl As String = "InsideControl"
    Public Const InsideItemTemplate As String = "InsideItemTemplate"
    Public Const ParentControlName As String = "ParentControlName"
    Public Const SpecifiedItems As String = "SpecifiedItems"
    Public Const ControlClass As String = "ControlClass"

    Private Sub New()
    End Sub
End Class
