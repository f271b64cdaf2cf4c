Imports System.Xml

Namespace Global.GalvaVik.Designer

''' <summary>
''' The application's settings, read from an XML file. An option is an attribute of the element
''' whose path below the root element the caller names, slash-separated, such as
''' "GeneralAppOptions/TextControls"; a Nothing path names the root element itself. One value
''' serves every device size.
''' </summary>
Public Class AppInfoSettings

    ''' <summary>
    ''' The settings of the application in hand; Nothing until the caller loads them.
    ''' </summary>
    Public Shared Property Current As AppInfoSettings

    Private ReadOnly document As New XmlDocument

    Public Sub New(ByVal settingsPath As String)
        Me.SettingsPath = IO.Path.GetFullPath(settingsPath)
        document.XmlResolver = Nothing
        document.Load(Me.SettingsPath)
    End Sub

    ''' <summary>
    ''' The full path of the file the settings were read from.
    ''' </summary>
    Friend ReadOnly Property SettingsPath As String

    ''' <summary>
    ''' The option's value, or "" when the element or the option is absent.
    ''' </summary>
    Public Function GetOptionValue(ByVal name As String, ByVal path As String, ByVal deviceSize As Constants.DeviceSizeEnum) As String
        Dim element As XmlElement = document.DocumentElement
        If path IsNot Nothing Then
            element = TryCast(element.SelectSingleNode(path), XmlElement)
        End If
        If element Is Nothing OrElse Not element.HasAttribute(name) Then
            Return ""
        End If
        Return element.GetAttribute(name)
    End Function

End Class

End Namespace
