' Holds a string value with a type tag that must be empty or name one of three
' PassThroughValueType members. Both constructors assign through the properties, so the tag check
' also runs on construction.
Imports GalvaVik.Designer.Cdf.Generated

Public Class PassthroughValue

    Private _value As String
    Private _type As String

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            ' An empty string, or the exact name of InlineHtmlEncoded, InlineUnencoded or
            ' ResourceReference, is stored. Any other text throws ArgumentException and leaves the
            ' previous type in place.
            Select Case value
                Case "", _
                    System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.InlineHtmlEncoded), _
                    System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.InlineUnencoded), _
                    System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.ResourceReference)
                    _type = value
                Case Else
                    Throw New ArgumentException("Invalid Passthrough Type:" + value)
            End Select
        End Set
    End Property

    Public Sub New(ByVal valueString As String, ByVal typeString As String)
        Value = valueString
        Type = typeString
    End Sub

    Public Sub New(ByVal valueString As String, ByVal typenum As PassThroughValueType)
        Value = valueString
        ' Turning the enum into its member name sends this path through the same setter check as
        ' the string constructor.
        Type = System.Enum.GetName(GetType(PassThroughValueType), typenum)
    End Sub

    Public Function GetRawValue() As String
        Return Value
    End Function


    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
