' Returns the component definition for a given cdfPath through one shared function that passes
' only the path on to CacheUtilsCdf.GetComponentDefinition.
Imports GalvaVik.Designer.Cdf
Namespace Global.GalvaVik.Designer

Public Class ComponentDefinitionCache

    Public Shared Function GetComponentDefinition(ByVal cdfPath As String, ByVal writeMode As Boolean) _
        As GalvaVik.Designer.Cdf.ComponentDefinition

        Return CacheUtilsCdf.GetComponentDefinition(cdfPath)

    End Function

End Class

End Namespace
