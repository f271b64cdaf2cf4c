''' <summary>
''' Key made of a type and a name that compares and hashes by its dotted text, so keys with equal
''' text act as the same entry in hashed collections.
''' </summary>
Public Class TypeNameHashkey
    Private _bindingType As String
    Private _bindingName As String

    Public Sub New(ByVal keyType As String, ByVal keyName As String)
        Type = keyType
        Name = keyName
    End Sub

    Public Property Type() As String
        Get
            Return _bindingType
        End Get
        Set(ByVal value As String)
            _bindingType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _bindingName
        End Get
        Set(ByVal value As String)
            _bindingName = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' For example, Type "Page" and Name "Title" give "Page.Title", while an empty Type gives
        ' just "Title".
        Dim retStr As String = Name
        If Type <> "" Then
            retStr = Type + "." + retStr
        End If
        Return retStr
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the dotted form that Equals compares, so a key with no type hashes its Name alone.
        If Type <> "" Then Return GetKeyHash(Name, Type)
        Return (Name & "").GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' A Nothing argument fails this test and returns False.
        If Not (TypeOf obj Is TypeNameHashkey) Then
            Return False
        End If

        Dim otherKey As TypeNameHashkey = CType(obj, TypeNameHashkey)
        ' Equality rests on the text alone, so any two keys whose dotted forms match are equal,
        ' whatever split between type and name produced them.
        If Not Me.ToString() = otherKey.ToString() Then
            Return False
        End If
        Return True
    End Function

    Private Function GetKeyHash(ByVal name As String, ByVal type As String) As Integer
        Dim bindingKey As String = type + "." + name
        Return bindingKey.GetHashCode()

    End Function
End Class
