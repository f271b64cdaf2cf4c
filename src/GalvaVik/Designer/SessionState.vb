Namespace Global.GalvaVik.Designer

''' <summary>
''' Values the designer keeps for its session, such as DesignerUICulture, shared by the whole
''' process.
''' </summary>
Public NotInheritable Class SessionState

    Private Shared ReadOnly items As Hashtable = Hashtable.Synchronized(New Hashtable)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing for a key never set.
    ''' </summary>
    Public Shared Property Item(ByVal key As String) As Object
        Get
            Return items(key)
        End Get
        Set(ByVal value As Object)
            items(key) = value
        End Set
    End Property

End Class

End Namespace
