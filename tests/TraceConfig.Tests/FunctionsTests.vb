Imports TraceConfig.Utils
Imports Xunit

Public Class FunctionsTests

    <Fact>
    Public Sub StartLanguageGivesCultureAndWindowTitleText()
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
End Class
