Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Xunit

''' <summary>
''' Checks the page-code default values drawn from the application settings, the table panel style
''' and the designer culture.
''' </summary>
Public Class PageCodeDefaultsTests

    ''' <summary>
    ''' Each value in these settings differs from its fallback, so every expected value shows where
    ''' it came from; the RTL Directory is what feeds LanguageDirection.
    ''' </summary>
    Private Const FullSettings As String =
        "<AppSettings Directory=""Themes/ArabicRTL""><GeneralAppOptions><WebPageOptions>" &
        "<RichTextEditorControls RichTextEditor=""Rich editor"" RichTextEditorThreshold=""500"">" &
        "<RTERecordControls Width=""600"" Height=""300"" RichTextMenuToolbar=""False""/>" &
        "<RTETableControls Width=""400"" Height=""200"" RichTextMenuToolbar=""True""/>" &
        "<RTETableControlsLabelsInRepeater Width=""350"" Height=""150""/>" &
        "</RichTextEditorControls></WebPageOptions>" &
        "<TextControls DisplayTextAs=""Plain text"" RichTextThreshold=""80""/></GeneralAppOptions></AppSettings>"

    ''' <summary>
    ''' Reads each name with the settings loaded from the text, then unloads them.
    ''' </summary>
    Private Shared Function Defaults(ByVal settings As String, ByVal ParamArray names As String()) As String()
        Using folder As New TempFolder()
            ' With no settings text, the current settings stay unset, which exercises the
            ' fallbacks.
            If settings IsNot Nothing Then AppInfoSettings.Current = New AppInfoSettings(folder.Write("Settings.xml", settings))
            Try
                Return names.Select(Function(n) ComponentDefinitionRoutines.getDefaultRTEValue(n)).ToArray()
            Finally
                ' The current settings and the table panel style are shared static state, so both
                ' are cleared even when a read throws, keeping them out of other tests.
                AppInfoSettings.Current = Nothing
                ComponentDefinitionRoutines.CurrentTablePanelStyle = Nothing
            End Try
        End Using
    End Function

    <Fact>
    Public Sub GivesEachPageCodeDefaultFromTheSettings()
        Dim expected As String(,) = {
            {"RichTextEditorRecordDefaultWidth", "600"}, {"RichTextEditorRecordDefaultHeight", "300"},
            {"RichTextEditorPanelType", "Table"}, {"RichTextEditorTableDefaultHeight", "200"},
            {"RichTextEditorTableDefaultWidth", "400"}, {"RichTextEditorType", "Rich editor"},
            {"RichTextEditorConfigFile", ""}, {"RTEMaxHeight", "1280"}, {"RTEMinHeight", "150"},
            {"RTEMaxWidth", "1920"}, {"RTEMinWidth", "280"}, {"RTEAspDefaultHeight", "6"},
            {"RTEShowRecordToolbar", "False"}, {"RTEShowTableToolbar", "True"}, {"RTEHTMLEncodeDefault", "False"},
            {"HTMLEncodeValue", "Plain text"}, {"RTEThreshold", "500"}, {"RTEHTMLThreshold", "80"},
            {"LanguageDirection", "rtl"}, {"Toolbar", "Default"}}
        ' The two columns of the table become the names passed in and the values expected back,
        ' kept in the same order.
        Dim names As String() = Enumerable.Range(0, expected.GetLength(0)).Select(Function(i) expected(i, 0)).ToArray()
        Dim values As String() = Enumerable.Range(0, expected.GetLength(0)).Select(Function(i) expected(i, 1)).ToArray()
        Assert.Equal(values, Defaults(FullSettings, names))
    End Sub

    <Fact>
    Public Sub FallsBackWhereNoSettingsOrNoOptionIsThere()
        ' Without settings, the toolbar and encoding defaults read "True", and RTEMaxHeight is
        ' 1280, the same as with full settings.
        Assert.Equal({"True", "True", "1280"}, Defaults(Nothing, "RTEShowRecordToolbar", "HTMLEncodeValue", "RTEMaxHeight"))
        ' An empty settings element gives the "ASP Multi-line" editor, "ltr" direction and "" for
        ' the table toolbar, unlike the record toolbar, which reads "True".
        Assert.Equal({"ASP Multi-line", "True", "True", "True", "ltr", ""},
                     Defaults("<AppSettings/>", "RichTextEditorType", "RTEShowRecordToolbar", "RTEHTMLEncodeDefault",
                              "HTMLEncodeValue", "LanguageDirection", "RTEShowTableToolbar"))
        ' DisplayTextAs "HTML source" makes the encode default "True", where "Plain text" in the
        ' full settings made it "False".
        Assert.Equal({"True", "HTML source"},
                     Defaults("<AppSettings><GeneralAppOptions><TextControls DisplayTextAs=""HTML source""/></GeneralAppOptions></AppSettings>",
                              "RTEHTMLEncodeDefault", "HTMLEncodeValue"))
    End Sub

    <Fact>
    Public Sub ATablePanelStyleWithLabelsInEachRowTakesTheLabelsInRepeaterSizes()
        ' The style has to be set again before each call because Defaults clears it.
        ' "ShowManyToMany_EditRecord" takes the labels-in-repeater sizes, 150 by 350, while "Grid"
        ' keeps the table sizes, 200 by 400.
        ComponentDefinitionRoutines.CurrentTablePanelStyle = "ShowManyToMany_EditRecord"
        Assert.Equal({"150", "350"}, Defaults(FullSettings, "RichTextEditorTableDefaultHeight", "RichTextEditorTableDefaultWidth"))
        ComponentDefinitionRoutines.CurrentTablePanelStyle = "Grid"
        Assert.Equal({"200", "400"}, Defaults(FullSettings, "RichTextEditorTableDefaultHeight", "RichTextEditorTableDefaultWidth"))
    End Sub

    <Fact>
    Public Sub LanguageFollowsTheDesignerCulture()
        Try
            ' Each culture maps to a language code. Most keep only the language part, "pt-BR"
            ' keeps its region as "pt-br", the name "Estonian" maps to "et", and an unknown
            ' culture falls back to "en".
            For Each cultureAndCode As String() In {({"fr-FR", "fr"}), ({"pt-BR", "pt-br"}), ({"fr-CA", "fr"}), ({"es-AR", "es"}), ({"sv-FI", "sv"}), ({"Estonian", "et"}), ({"xx-XX", "en"})}
                SessionState.Item("DesignerUICulture") = cultureAndCode(0)
                Assert.Equal(cultureAndCode(1), ComponentDefinitionRoutines.getDefaultRTEValue("Language"))
            Next
        Finally
            ' The session value is cleared afterwards so that later reads see no designer culture.
            SessionState.Item("DesignerUICulture") = Nothing
        End Try
    End Sub

End Class
