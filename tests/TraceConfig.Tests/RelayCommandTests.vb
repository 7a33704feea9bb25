Imports TraceConfig.Utils
Imports Xunit

Public Class RelayCommandTests

    <Fact>
    Public Sub CommandMadeWithAFlagCanExecuteAsTheFlagSays()
        ' CanExecute with a Nothing parameter returns the flag passed to the constructor.
        Assert.True(New RelayCommand(Sub(o) Return, True).CanExecute(Nothing))
        Assert.False(New RelayCommand(Sub(o) Return, False).CanExecute(Nothing))
    End Sub
End Class
