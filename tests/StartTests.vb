Imports App.Runtime
Imports ExcelReporting

Public Class StartTests

    <Fact>
    Public Sub HostLoadsBothAddinsAndTheTables()
        ' Session starts the shared host on first use, so this is where the run's single start
        ' happens.
        Assert.NotNull(Session.AddinModule)
        Assert.NotNull(Session.Functions)
        Assert.True(GlobalState.RecordCount > 0)
    End Sub

    <Fact>
    Public Sub WithoutTheKeyFileWorksheetFunctionsGiveNAAndCommandsTheWelcomeMessage()
        ' Only the key-file check or Enabled sets this flag, and Enabled restores it afterwards.
        Assert.False(ExcelReport.IsEnabled)
        Assert.Equal("#N/A", Run("B2 =GetMort(""DV24M"",65)"))
        ' Dismiss answers exactly one window; Answer fails if none opens or another appears.
        Dim messages = Answer(Sub() Run("click PVSingleTemplate"), Dismiss)
        ' The welcome text is a hidden string: it reads as its id.
        Assert.Equal(1, messages.Count)
        ' Answer records message boxes as title|text, so here both the title and the text are
        ' numeric ids.
        Assert.Matches("^\d+\|\d+$", messages(0))
    End Sub

End Class
