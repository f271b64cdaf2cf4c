Namespace Global.GalvaVik.Designer

Public NotInheritable Class Constants

    ''' <summary>
    ''' The device size a page is designed for.
    ''' </summary>
    Public Enum DeviceSizeEnum
        full
    End Enum

    Private Sub New()
    End Sub

End Class

End Namespace
