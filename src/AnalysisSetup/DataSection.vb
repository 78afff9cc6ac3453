Namespace AnalysisSetup

    ''' <summary>
    ''' The parts of the Analysis Setup. Each group's sections lie in one run of values, because a
    ''' group's Status walks its range; ALL_SECTIONS_IN_GROUP lies outside every range.
    ''' </summary>
    Friend Enum Section
        ALL_SECTIONS_IN_GROUP = 0
        NFPA = 1
        HeatTransferSectioning = 2
        ArtificialTransientDetection = 3
        Threading = 4
        AdvancedParameters = 5
        TransientSolverAdvancedParameters = 6
        EnvironmentalProperties = 7
        SimulationDuration = 10
        Cavitation = 11
        TransientFriction = 12
        TransientCheckpoint = 13
        PipeSectioning = 14
        OutputStations = 15
        OutputJunctions = 16
        SolutionMethod = 17
        Tolerance = 18
        Iterations = 19
        PressureTemperatureLimits = 20
        TransientSolverInitiation = 21
        PFA_PulseSetup = 22
        PFA_PDPumpSettings = 23
        GSC_Variables = 24
        GSC_Goals = 25
        GSC_NumericalControls = 26
    End Enum

    ''' <summary>How complete a section is; Defined is the zero value a section without a rule gives.</summary>
    Friend Enum Status
        Defined = 0
        Undefined = 1
        OptionalDefault = 2
        OptionalUserDefined = 3
    End Enum

    ''' <summary>
    ''' A working copy of one group of the model's analysis settings: taken from ComponentData
    ''' when made, compared with and copied from another copy, and written back on demand.
    ''' </summary>
    Friend MustInherit Class DataSection

        Friend MustOverride Sub CopyMeFrom(ByVal DataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
        Friend MustOverride Function IsEquivalentTo(ByVal DataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
        ''' <summary>One line per difference from DataIn (the reference), with a leading line break when there is any.</summary>
        Friend MustOverride Function GetMyDifferencesListRelativeTo(ByVal DataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder
        Friend MustOverride Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
        Friend MustOverride Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status

        ''' <summary>The text of one difference: the input's label, its old value and its new value.</summary>
        Friend Shared Function GetDifferenceStringForInput(ByVal Label As String, ByVal OldValue As Object, ByVal NewValue As Object) As String
            Return Label & " changed from: '" & CStr(OldValue) & "' to '" & CStr(NewValue) & "'"
        End Function

    End Class

    ''' <summary>
    ''' The fluid values the sectioning estimate works out once per dialog: the gas constant
    ''' (Btu/lbm-R) and the largest sonic velocity (ft/s).
    ''' </summary>
    Friend Class FluidPropertiesData
        Friend FluidInitialized As Boolean
        Friend FluidRg As Double
        Friend EstimatedSonicVel As Double

        Friend Sub CopyMeFrom(ByVal FluidDataIn As FluidPropertiesData, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            If FluidDataIn Is Nothing Then Exit Sub
            FluidInitialized = FluidDataIn.FluidInitialized
            FluidRg = FluidDataIn.FluidRg
            EstimatedSonicVel = FluidDataIn.EstimatedSonicVel
        End Sub
    End Class

End Namespace
