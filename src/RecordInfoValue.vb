' Wraps a string value with an optional type tag, which is checked against the same
' PassThroughValueType names. The constructor sets only the value, so Type stays Nothing until it
' is assigned.
Imports GalvaVik.Designer.Cdf.Generated

Public Class RecordInfoValue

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
            ' An empty string or one of the three listed member names is kept. Anything else
            ' throws ArgumentException without changing the stored type.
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

    Public Sub New(ByVal valueString As String)
        Value = valueString
    End Sub

    Public Function GetRawValue() As String
        Return Value
    End Function

End Class
