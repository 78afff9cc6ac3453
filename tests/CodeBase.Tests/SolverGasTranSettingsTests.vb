''' <summary>
''' Checks that SolverGasTranSettings survives a round trip through the string dictionary of
''' CreateDictionary and LoadChangesFromDictionary. Keys the settings do not know are skipped, and
''' absent keys leave values as they were. It also checks that CreateDifferenceDictionary lists only
''' changed values, and how the estimated maximum temperature is shown.
''' </summary>
Public Class SolverGasTranSettingsTests

    <Fact>
    Public Sub ChangedValuesSurviveTheDictionaryAndUnknownKeysAreIgnored()
        Dim Saved As New SolverGasTranSettings
        Saved.MaximumSettlingIterations = 37
        Saved.SimulationMode = SolverGasTranSettings.SimulationModeEnum.MOCSteady
        Saved.Warn_Condensation_Violation_Time = 1.25
        Dim Dictionary = Saved.CreateDictionary()
        Dictionary.Add("NOT A SETTING", "x")

        Dim Loaded As New SolverGasTranSettings
        ' The two are unequal before loading, so the Equals at the end shows that the load itself
        ' copied the three changed values.
        Assert.False(Loaded.Equals(Saved))
        Loaded.LoadChangesFromDictionary(Dictionary)

        Assert.Equal(37, Loaded.MaximumSettlingIterations)
        Assert.Equal(SolverGasTranSettings.SimulationModeEnum.MOCSteady, Loaded.SimulationMode)
        Assert.Equal(1.25, Loaded.Warn_Condensation_Violation_Time)
        Assert.True(Loaded.Equals(Saved))
    End Sub

    <Fact>
    Public Sub MissingKeysKeepTheCurrentValue()
        Dim Settings As New SolverGasTranSettings
        Settings.MaximumSettlingIterations = 5
        Settings.LoadChangesFromDictionary(New Dictionary(Of String, String))
        Assert.Equal(5, Settings.MaximumSettlingIterations)
    End Sub

    <Fact>
    Public Sub DifferenceListsOnlyTheChangedValue()
        Dim A As New SolverGasTranSettings, B As New SolverGasTranSettings
        ' After the copy only MachChoke differs, so exactly one entry comes back, holding the
        ' value as the text "0.5".
        A.CopyMeFrom(B)
        A.MachChoke = 0.5
        Dim Differences = A.CreateDifferenceDictionary(B)
        Assert.Equal(1, Differences.Count)
        Assert.Equal("0.5", Differences.Values.Single)
    End Sub

    <Fact>
    Public Sub TheSectioningRowsShowTheEstimatedMaximumTemperature()
        Dim Settings As New SolverGasTranSettings With {.EstimatedMaxTempRankine = 600}
        Assert.Equal("600 deg. R", Settings.GetGasTranSettingParameterValue(SolverGasTranSettings.GasTransSettingParamID.EstMaxTemp))
    End Sub

End Class
