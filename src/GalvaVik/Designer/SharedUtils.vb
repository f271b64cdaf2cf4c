Imports System.Xml

Namespace Global.GalvaVik.Designer

Public NotInheritable Class SharedUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' "major.minor.build" of this library's assembly version, the form a CDF stores.
    ''' </summary>
    Public Shared Function GetVersionMajorMinorBuild() As String
        Dim ver As System.Version = GetType(SharedUtils).Assembly.GetName().Version
        Return ver.Major.ToString() & "." & ver.Minor.ToString() & "." & ver.Build.ToString()
    End Function

    ''' <summary>
    ''' The file under the given folder of the folder this library runs from: the folder it was
    ''' loaded from, not that of a shadow copy, which lacks the files beside it.
    ''' </summary>
    Public Shared Function GetDesignerPath(ByVal folder As String, ByVal fileName As String) As String
        Dim libraryFolder As String = IO.Path.GetDirectoryName(New Uri(GetType(SharedUtils).Assembly.CodeBase).LocalPath)
        Return IO.Path.Combine(libraryFolder, folder, fileName)
    End Function

    ''' <summary>
    ''' The path under the application's folder: the folder of the settings file that
    ''' AppInfoSettings.Current was loaded from, else the current folder. The two further parts,
    ''' when not empty, go below the path.
    ''' </summary>
    Public Shared Function GetApplicationPath(ByVal path As String, ByVal folder As String, ByVal fileName As String) As String
        Dim appFolder As String = IO.Directory.GetCurrentDirectory()
        If AppInfoSettings.Current IsNot Nothing Then
            appFolder = IO.Path.GetDirectoryName(AppInfoSettings.Current.SettingsPath)
        End If
        Return IO.Path.Combine(appFolder, path, folder, fileName)
    End Function

    ''' <summary>
    ''' Writes the document in the encoding its XML declaration names, UTF-8 when it has none.
    ''' </summary>
    Public Shared Sub WriteXmlFile(ByVal filePath As String, ByVal doc As XmlDocument)
        doc.Save(filePath)
    End Sub

    ''' <summary>
    ''' A table panel whose style lays out each row as a record (the style's name ends with
    ''' "Record", such as ShowManyToMany_EditRecord) repeats its field labels in every row.
    ''' </summary>
    Public Shared Function DoFieldLabelsGoInRepeater(ByVal tablePanelStyle As String) As Boolean
        Return tablePanelStyle IsNot Nothing AndAlso tablePanelStyle.EndsWith("Record", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A theme is right-to-left when the name of its directory ends with "RTL" in any case, such
    ''' as "Themes/ArabicRTL". The rule reads the name alone, so the application path is not
    ''' needed.
    ''' </summary>
    Public Shared Function IsAppThemeRightToLeft(ByVal themeDirectory As String, ByVal applicationPath As String) As Boolean
        If String.IsNullOrEmpty(themeDirectory) Then
            Return False
        End If
        Return themeDirectory.TrimEnd("/"c, "\"c).EndsWith("RTL", StringComparison.OrdinalIgnoreCase)
    End Function

End Class

End Namespace
