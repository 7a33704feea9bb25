Imports System.Globalization
Imports System.IO
Imports TraceConfig.Utils
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so the constructor runs before every test and points
''' the shared module at a fresh recording box and at a settings path in a new temp folder.
''' </summary>
Public Class FunctionsTests
    Private ReadOnly Box As New RecordingMessageBox

    Public Sub New()
        Mdl_Functions.MessageBox = Box
        Mdl_Functions.SettingsFile = Path.Combine(TempFolder.Make(), "Settings_TrConfigurator.json")
    End Sub

    <Fact>
    Public Sub StartLanguageGivesCultureAndWindowTitleText()
        ' GetUiCulture turns a language name into a culture name, English to en-US and Deutsch to
        ' de-DE; LangString then looks the key up for whatever UICulture holds at the time of the
        ' call.
        Mdl_Functions.UICulture = Mdl_Functions.GetUiCulture("English")
        Assert.Equal("en-US", Mdl_Functions.UICulture)
        Dim english = Mdl_Functions.LangString("Home")

        Mdl_Functions.UICulture = Mdl_Functions.GetUiCulture("Deutsch")
        Assert.Equal("de-DE", Mdl_Functions.UICulture)
        Dim german = Mdl_Functions.LangString("Home")

        Assert.False(String.IsNullOrEmpty(english))
        Assert.False(String.IsNullOrEmpty(german))
        Assert.NotEqual(english, german)
    End Sub

    <Fact>
    Public Sub UiCultureIgnoresCaseAndPassesNothingOn()
        Assert.Equal("de-DE", Mdl_Functions.GetUiCulture("DEUTSCH"))
        Assert.Null(Mdl_Functions.GetUiCulture(Nothing))
    End Sub

    <Fact>
    Public Sub ChangeCultureSetsBothCulturesOrShowsTheError()
        ' The thread's cultures are saved and put back in Finally, so a failed assert cannot leave
        ' de-DE behind for later tests.
        Dim culture = CultureInfo.CurrentCulture
        Dim uiCulture = CultureInfo.CurrentUICulture
        Mdl_Functions.UICulture = "en-US"
        Try
            CultureInfo.CurrentCulture = New CultureInfo("en-US")
            CultureInfo.CurrentUICulture = New CultureInfo("en-US")

            Assert.True(Mdl_Functions.ChangeCulture("de-DE"))
            Assert.Equal("de-DE", CultureInfo.CurrentCulture.Name)
            Assert.Equal("de-DE", CultureInfo.CurrentUICulture.Name)
            Assert.Empty(Box.Shown)

            ' A name that is not a culture gives False and one recorded message instead of an
            ' exception.
            Assert.False(Mdl_Functions.ChangeCulture("no such culture!"))
            Assert.Single(Box.Shown)
        Finally
            CultureInfo.CurrentCulture = culture
            CultureInfo.CurrentUICulture = uiCulture
        End Try
    End Sub

    <Fact>
    Public Sub LangStringGivesNothingForUnknownKeyOrCulture()
        Mdl_Functions.UICulture = "en-US"
        Assert.Null(Mdl_Functions.LangString("NoSuchKey"))

        Mdl_Functions.UICulture = "no such culture!"
        Assert.Null(Mdl_Functions.LangString("Home"))
    End Sub
End Class
