' Prepares a pipe's working state before an analysis runs, builds its size and schedule label
' text, and sizes and seeds its per-section transient arrays. SetupInitialSolverData resets the
' solver-side copies and cached factors to reset values. It also recomputes the slurry flag, the
' equivalent length and the Rankine override temperature. DimensionTransientPropertyArrays
' reallocates every per-section array with indexes 0 to NSections, and this clears their contents.
' ResetMaxMinToStepZero then seeds the max/min trackers from the New arrays, so it must run after
' the arrays are dimensioned and the New values are filled. GetSizeSchedText reads display bits in
' ShowNameNum through IsTextShownOnWksp.
#Region "Imports"
Imports Microsoft.VisualBasic.ControlChars
Imports xstream3VB

Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Management
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraNavBar.ViewInfo
Imports DevExpress.XtraBars.ToolbarForm
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraBars.Ribbon

#End Region

#Region "Pipe Object Model"

Partial Friend Class Pipe_Cls 'subscript are generally time step, then section
#Region "Member Variables"
	'thermodynamic variables

	'New 9/2004 Thermo Variables - TSat, Temp Superheat, Enthalpy Static and Stag



#End Region


#Region "Setup Initial Solver Data"


    ''' <summary>
    '''sets up necessary workspace information before system analysis.
    ''' </summary>
    ''' <param name="SolverType"></param>
    ''' <remarks></remarks>
    Friend Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)

        ' These are reset to -1 before each analysis, so no factor left from an earlier run is
        ' reused; OutputFlowPipe and SpecialCondition are copied into solver-side fields as they
        ' stand at this moment.
        Me.DesignFactorSolver = -1
        Me.ScalingFactorSolver = -1
        Me.epsSolver = -1
        Me.OutputFlowPipeSteady = Me.OutputFlowPipe
        Me.SpecialConditionSolver = Me.SpecialCondition

        ' Clearing these to -1 means no friction factor, K correction or flow from an earlier run
        ' is taken as the previous value.
        Me.PreviousFfactor = -1
        Me.PreviousKCorrection = -1
        Me.PreviousFlow = -1


        ' A correction multiplier of 1 leaves a value unchanged, and the flag records that no
        ' laminar or non-Newtonian correction has been applied yet.
        Me.LaminarOrNonNewtonianCorrectionValue = 1
        Me.LaminarOrNonNewtonianCorrectionWasApplied = False


        ' Only for VariableProperties 1 or 3, and only when ViscosityData.zs is 6, the pipe's
        ' fluid rebuilds its NSLScaleData arrays in solver units; every other combination does
        ' nothing here.
        Select Case ComponentData.SystemData.VariableProperties
            Case 1, 3
                If Me.ViscosityData.zs = 6 Then ComponentData.SystemData.ProjectFluid(Me.FluidIndex).NSLScaleData.SetupArraysInSolverUnits(-1, -1, -1, False, -1)
        End Select


        If Me.HeatTransferModel = HT.Convection_HeatFlux Then
            With Me
                Select Case .ResistanceGeometry
                    Case GeoType.Cylinder
                        Dim OuterRadius As Single
                        Dim total, InnerRadius As Single
                        Dim i As Integer
                        InnerRadius = CSng(Me.IDFeet(diaChangeEnum.diaSolverReduced) / 2)
                        total = InnerRadius
                        For i = 2 To 5
                            If Me.HTResistance(HTResistanceOrder(i)).Applied Then
                                OuterRadius = total
                                total = total + Me.HTResistance(HTResistanceOrder(i))(diaChangeEnum.diaSolver)
                            End If
                        Next
                    Case GeoType.HalfSpace
                        Dim OuterRadius As Single
                        Dim InnerRadius, total As Single
                        Dim i As Integer
                        InnerRadius = CSng(Me.IDFeet(diaChangeEnum.diaSolverReduced) / 2)
                        total = InnerRadius
                        For i = 2 To 5
                            If Me.HTResistance(HTResistanceOrder(i)).Applied Then
                                OuterRadius = total
                                total = total + Me.HTResistance(HTResistanceOrder(i))(diaChangeEnum.diaSolver)
                            End If
                        Next
                End Select
            End With
        End If

        ' The flag is cleared on every setup and set again only when settling slurry mode is on,
        ' FluidIndex is above 0, and the fluid has at least one solid added (the Not ... < 1 test
        ' means NumSolidsAdded >= 1).
        Me.IsPipeUsingSlurry = False
        If IsSettlingSlurryMode() And Me.FluidIndex > 0 Then
            If Not ComponentData.SystemData.ProjectFluid(Me.FluidIndex).NumSolidsAdded < 1 Then
                Me.IsPipeUsingSlurry = True
            End If
        End If

        ' When the access level is Use and variable type 3 is in use, the solver thickness of
        ' resistance 3 is taken from its entered Thickness.
        If FORMMDI.gscAccess = GlobalDeclarations.gscAccessEnum.gscAccessUse Then
            If Me.IsGSCVariableTypeUsed(3) Then
                Me.HTResistance(3).SolverThickness = Me.HTResistance(3).Thickness
            End If
        End If
        ' The total is zeroed and then fully recomputed, so it is refreshed only when equivalent
        ' lengths are shown and is otherwise left untouched.
        If Me.ShowEquivalentLengths Then
            PipeTotalEquivLengthFeet = 0.0
            PipeTotalEquivLengthFeet = Me.Update_Pipe_EquivLength_Total
        End If
        ' The override is converted to Rankine so the solver works on an absolute scale; for
        ' example, an override of 60 in deg. F becomes 519.67 deg. R.
        If UseTemperatureOverride = True Then
            TemperatureOverrideRankine = ConvertTemperature(TemperatureOverride, TemperatureOverrideUnits, "deg. R")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' When UseShownPassedIn is False, the two flags come from the pipe's own display bits (codes 4
    ''' and 8 of IsTextShownOnWksp); otherwise the caller's ShowSize and ShowSched are used as
    ''' given.
    ''' </summary>
    Friend Function GetSizeSchedText(Optional ByRef UseShownPassedIn As Boolean = False, Optional ByRef ShowSize As Boolean = False, _
            Optional ByRef ShowSched As Boolean = False) As String
        Dim SizeIsShown As Boolean
        Dim SchedIsShown As Boolean
        Dim ModifiedMaterialType As String
        Dim ModifiedSize As String
        If UseShownPassedIn = False Then
            SizeIsShown = Me.IsTextShownOnWksp(4)
            SchedIsShown = Me.IsTextShownOnWksp(8)
        Else
            SizeIsShown = ShowSize
            SchedIsShown = ShowSched
        End If

        If SizeIsShown Then
            ' Character 34 is the double quote, so a size such as "2 inch" becomes 2" followed by
            ' trimmed whitespace.
            ModifiedSize = ReplaceStringWithString(Me.Size, "inch", Convert.ToChar(34), True)
        End If
        If SchedIsShown Then
            ' Anything from the first "(" onward is dropped before "schedule" is shortened to
            ' "sch"; for example, "Steel schedule 40 (ANSI)" becomes "Steel sch 40".
            Dim iParen As Integer = Me.MaterialType.IndexOf("(")
            If iParen >= 0 Then
                ModifiedMaterialType = Me.MaterialType.Substring(0, iParen)
            Else
                ModifiedMaterialType = Me.MaterialType
            End If
            ModifiedMaterialType = ReplaceStringWithString(ModifiedMaterialType, "schedule", "sch", False)
        End If
        ' Both parts are trimmed and joined with one space. If neither part is shown, the result
        ' is never assigned, and the function returns Nothing.
        If SizeIsShown And SchedIsShown Then
            GetSizeSchedText = ModifiedSize.Trim & " " & ModifiedMaterialType.Trim
        ElseIf SizeIsShown = True Then
            GetSizeSchedText = ModifiedSize.Trim
        ElseIf SchedIsShown = True Then
            GetSizeSchedText = ModifiedMaterialType.Trim
        End If
    End Function




#Region "Is Text Shown On Workspace Function"
    ''' <summary>
    ''' Codes 1, 2, 4 and 8 are single flags that map to bit positions 1 to 4 of ShowNameNum. Code 0
    ''' is True only when ShowNameNum is exactly 0, and any other code returns False because the
    ''' result is never assigned.
    ''' </summary>
    Friend Function IsTextShownOnWksp(ByRef textType As Integer) As Boolean
        Select Case textType
            Case 0
                If Me.ShowNameNum = 0 Then
                    IsTextShownOnWksp = True
                Else
                    IsTextShownOnWksp = False
                End If
            Case 1
                IsTextShownOnWksp = CBool(CommonNumbers.GetBit(1, Me.ShowNameNum))
            Case 2
                IsTextShownOnWksp = CBool(CommonNumbers.GetBit(2, Me.ShowNameNum))
            Case 4
                IsTextShownOnWksp = CBool(CommonNumbers.GetBit(3, Me.ShowNameNum))
            Case 8
                IsTextShownOnWksp = CBool(CommonNumbers.GetBit(4, Me.ShowNameNum))
        End Select
    End Function

#End Region


#Region "Reset Midpoint ContinousConstraintStatus() on Steady State Solution"

    ''' <summary>
    ''' ReDim without Preserve discards any earlier status values. With no constraints or MaxParams
    ''' of 0, a small 0..1 by 0..1 array is still allocated so the field is never Nothing, and the
    ''' stored max parameter count becomes 0.
    ''' </summary>
    Friend Sub ResetContinousConstraintStatus(ByRef MaxParams As Integer)
        If Me.mvarNumConstraints = 0 Or MaxParams = 0 Then
            ReDim mvarContinousConstraintStatus(1, 1)
            mvarMaxNumConstParams = 0
        Else
            ReDim mvarContinousConstraintStatus(Me.mvarNumConstraints, MaxParams)
            mvarMaxNumConstParams = MaxParams
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets bit 4 of ShowOnVR in every case, and bit 5 only when ShowOnWorkspace is 5. Bits 1 and 2
    ''' follow ShowNameNum: 1 sets bit 1, 2 sets bit 2, 3 sets both, and any other value sets
    ''' neither.
    ''' </summary>
    Private Sub SetShowOnVRDefault()
        CommonNumbers.PutBit(1, 4, Me.ShowOnVR)
        If Me.ShowOnWorkspace = 5 Then CommonNumbers.PutBit(1, 5, Me.ShowOnVR)
        If Me.ShowNameNum = 1 Then
            'then only name is shown on workspace
            CommonNumbers.PutBit(1, 1, Me.ShowOnVR)
        ElseIf Me.ShowNameNum = 2 Then
            'then only number is shown on workspace
            CommonNumbers.PutBit(1, 2, Me.ShowOnVR)
        ElseIf Me.ShowNameNum = 3 Then
            'then both name and num are shown on workspace
            CommonNumbers.PutBit(1, 1, Me.ShowOnVR)
            CommonNumbers.PutBit(1, 2, Me.ShowOnVR)
        End If
    End Sub


#Region "DimArray"

	''' <summary>
	''' Requires DimensionTransientPropertyArrays to have run and the New arrays to hold the
	''' step-zero state. k3 turns a mass flow into a Reynolds number, because Re = (flow/Area)·D/mu.
	''' For example, with D = 1 ft, Area = 0.785 ft² and mu = 0.001, k3 is about 1274.
	''' </summary>
	Friend Sub ResetMaxMinToStepZero()
        Dim i As Long
		Dim k3 As Single 'temporary variable

        k3 = CSng(Me.mvarIDFeet / (Me.Area(diaChangeEnum.diaSolverReduced) * Me.mvarmu))

        ' The loop is inclusive of NSections, matching the 0..NSections bounds used by the ReDim
        ' calls below.
        For i = 0 To NSections
            Me.mvarPStagSecMax(i) = Me.mvarPStagSecNew(i)
            ' Max is assigned first, so Min receives the same step-zero value.
            Me.mvarPStagSecMin(i) = Me.mvarPStagSecMax(i)

            Me.mvarFlowUpSecMax(i) = Me.mvarFlowUpSecNew(i)
            Me.mvarFlowUpSecMin(i) = Me.mvarFlowUpSecNew(i)

            Me.mvarFlowDnSecMax(i) = Me.mvarFlowDnSecNew(i)
            Me.mvarFlowDnSecMin(i) = Me.mvarFlowDnSecNew(i)

            Me.mvarPStaticSecMax(i) = Me.mvarPStaticSecNew(i)
            Me.mvarPStaticSecMin(i) = Me.mvarPStaticSecNew(i)

            ' The VV maximum starts at 0 rather than at the current value, and no VV minimum is
            ' kept here.
            Me.mvarVVSecMax(i) = 0

            ' Abs makes the Reynolds number non-negative whichever way the flow runs; the up and
            ' down ends of each section get separate values.
            Me.mvarREUpSecMax(i) = Math.Abs(Me.mvarFlowUpSecNew(i)) * k3
            Me.mvarREUpSecMin(i) = Me.mvarREUpSecMax(i)
            Me.mvarREDnSecMax(i) = Math.Abs(Me.mvarFlowDnSecNew(i)) * k3
            Me.mvarREDnSecMin(i) = Me.mvarREDnSecMax(i)

            ' All extreme times start at 0, which is the step the seeded values belong to. Only
            ' PStag, PStatic, flow, VV and Reynolds trackers are reseeded here; the other Max/Min
            ' arrays keep the zeros left by dimensioning.
            Me.mvarPStagSecMaxTime(i) = 0
            Me.mvarPStagSecMinTime(i) = 0
            Me.mvarPStaticSecMaxTime(i) = 0
            Me.mvarPStaticSecMinTime(i) = 0
            Me.mvarFlowUpSecMaxTime(i) = 0
            Me.mvarFlowUpSecMinTime(i) = 0
            Me.mvarFlowDnSecMaxTime(i) = 0
            Me.mvarFlowDnSecMinTime(i) = 0
            Me.mvarVVSecMaxTime(i) = 0
            Me.mvarREUpSecMaxTime(i) = 0
            Me.mvarREUpSecMinTime(i) = 0
            Me.mvarREDnSecMaxTime(i) = 0
            Me.mvarREDnSecMinTime(i) = 0
        Next i
    End Sub


    '---------------------------------------------------------------------------------------
    ' Procedure : DimensionTransientPropertyArrays
    ' DateTime  : 10/09/2006
    ' Purpose   : This routine initializes the arrays used to hold the transient pipe and
    '           : compress data. These arrays are sized different than the arrays used to
    '           : hold the initial flow data in both the compressor control unit and the
    '           : pipe data structures. the issues are:
    '           :
    '           : Array Sizes and Units
    '           : 1. initial pipe array sizes are the same as the number of sections.
    '           : 2. the transient end point pipe array sizes are 1 larger than the number of sections
    '           : 3. the pump and compressor control unit data is sized the same all system data points
    '           :    whereas the pipe data is sized the same as the node data point for each end
    '           :    of the pipe. These endpoint data are in the node data structure, whereas the
    '           :    sectionally dependent initial and transient flow data is within the pipe data block.
    '           : 4. Pipe data is stored in the database in seconds conversion units. This can cause the
    '           :    database to not reflect the proper number of sections for the pipe array sizing
    '           :    if a property, such as IDFeet is changed during transients. Hence, the array resizing
    '           :    in the transient solver.
    ' Inputs to :
    ' Outputs   : none
    '---------------------------------------------------------------------------------------
    '
    Friend Sub DimensionTransientPropertyArrays()

		' Every ReDim here lacks Preserve, so each array becomes a new zero-filled array of
		' NSections+1 elements and its earlier contents are lost. Because of this, the arrays must
		' be dimensioned before any initial data is loaded into them or ResetMaxMinToStepZero is
		' called.
		ReDim mvarPStaticSecNew(NSections)
		ReDim mvarPStaticSecOld(NSections)
		ReDim mvarPStagSecNew(NSections)
		ReDim mvarPStagSecOld(NSections)
		ReDim mvarVelSecNew(NSections)
		ReDim mvarVelSecOld(NSections)
		ReDim mvarTStaticSecNew(NSections)
		ReDim mvarTStaticSecOld(NSections)
		ReDim mvarSonicVelStaticSecNew(NSections)
		ReDim mvarSonicVelStaticSecOld(NSections)
		ReDim mvarRhoStaticSecNew(NSections)
		ReDim mvarRhoStaticSecOld(NSections)
		ReDim mvarRhoStagSecNew(NSections)
		ReDim mvarRhoStagSecOld(NSections)
		ReDim mvarREUpSecNew(NSections)
		ReDim mvarREUpSecOld(NSections)
		ReDim mvarBetaSecNew(NSections)
		ReDim mvarBetaSecOld(NSections)
		ReDim mvarGammaSecNew(NSections)
		ReDim mvarGammaSecOld(NSections)
		ReDim mvarCpSpecificHeatSecNew(NSections)
		ReDim mvarCpSpecificHeatSecOld(NSections)
		ReDim mvarTStagSecNew(NSections)
		ReDim mvarTStagSecOld(NSections)
		ReDim mvarGammaSecNew(NSections)
		ReDim mvarGammaSecOld(NSections)
		ReDim mvarMachSecNew(NSections)
		ReDim mvarMachSecOld(NSections)
		ReDim mvarEnthalpyStaticSecNew(NSections)
		ReDim mvarEnthalpyStaticSecOld(NSections)
		ReDim mvarEnthalpyStagSecNew(NSections)
		ReDim mvarEnthalpyStagSecOld(NSections)
		ReDim mvarFlowUpSecNew(NSections)
		ReDim mvarFlowUpSecOld(NSections)
		ReDim mvarFlowDnSecNew(NSections)
		ReDim mvarFlowDnSecOld(NSections)
		ReDim mvarVVSecOld(NSections)
		ReDim mvarVVSecNew(NSections)

		' Running maximum and minimum of each property over the transient, seeded at step zero and
		' one-to-one with the New/Old pairs above.
		ReDim mvarPStaticSecMax(NSections)
		ReDim mvarPStaticSecMin(NSections)
		ReDim mvarPStagSecMax(NSections)
		ReDim mvarPStagSecMin(NSections)
		ReDim mvarVelSecMax(NSections)
		ReDim mvarVelSecMin(NSections)
		ReDim mvarTStaticSecMax(NSections)
		ReDim mvarTStaticSecMin(NSections)
		ReDim mvarSonicVelStaticSecMax(NSections)
		ReDim mvarSonicVelStaticSecMin(NSections)
		ReDim mvarFlowUpSecMax(NSections)
		ReDim mvarFlowUpSecMin(NSections)
		ReDim mvarFlowDnSecMax(NSections)
		ReDim mvarFlowDnSecMin(NSections)
		ReDim mvarTStagSecMax(NSections)
		ReDim mvarTStagSecMin(NSections)
		ReDim mvarMachSecMax(NSections)
		ReDim mvarMachSecMin(NSections)
		ReDim mvarRhoStaticSecMax(NSections)
		ReDim mvarRhoStaticSecMin(NSections)
		ReDim mvarRhoStagSecMax(NSections)
		ReDim mvarRhoStagSecMin(NSections)
		ReDim mvarREUpSecMax(NSections)
		ReDim mvarREUpSecMin(NSections)
		ReDim mvarBetaSecMax(NSections)
		ReDim mvarBetaSecMin(NSections)
		ReDim mvarGammaSecMax(NSections)
		ReDim mvarGammaSecMin(NSections)
		ReDim mvarCpSpecificHeatSecMax(NSections)
		ReDim mvarCpSpecificHeatSecMin(NSections)
		ReDim mvarEnthalpyStaticSecMax(NSections)
		ReDim mvarEnthalpyStaticSecMin(NSections)
		ReDim mvarEnthalpyStagSecMax(NSections)
		ReDim mvarEnthalpyStagSecMin(NSections)

		' These arrays hold the time at which each maximum or minimum above was reached, with the
		' same indexes as the value arrays.
		ReDim mvarPStaticSecMaxTime(NSections)
		ReDim mvarPStaticSecMinTime(NSections)
		ReDim mvarPStagSecMaxTime(NSections)
		ReDim mvarPStagSecMinTime(NSections)
		ReDim mvarVelSecMaxTime(NSections)
		ReDim mvarVelSecMinTime(NSections)
		ReDim mvarTStaticSecMaxTime(NSections)
		ReDim mvarTStaticSecMinTime(NSections)
		ReDim mvarSonicVelStaticSecMaxTime(NSections)
		ReDim mvarSonicVelStaticSecMinTime(NSections)
		ReDim mvarFlowUpSecMaxTime(NSections)
		ReDim mvarFlowUpSecMinTime(NSections)
		ReDim mvarFlowDnSecMaxTime(NSections)
		ReDim mvarFlowDnSecMinTime(NSections)
		ReDim mvarTStagSecMaxTime(NSections)
		ReDim mvarTStagSecMinTime(NSections)
		ReDim mvarMachSecMaxTime(NSections)
		ReDim mvarMachSecMinTime(NSections)

		ReDim mvarRhoStaticSecMaxTime(NSections)
		ReDim mvarRhoStaticSecMinTime(NSections)
		ReDim mvarRhoStagSecMaxTime(NSections)
		ReDim mvarRhoStagSecMinTime(NSections)
		ReDim mvarREUpSecMaxTime(NSections)
		ReDim mvarREUpSecMinTime(NSections)
		ReDim mvarBetaSecMaxTime(NSections)
		ReDim mvarBetaSecMinTime(NSections)
		ReDim mvarGammaSecMaxTime(NSections)
		ReDim mvarGammaSecMinTime(NSections)
		ReDim mvarCpSpecificHeatSecMaxTime(NSections)
		ReDim mvarCpSpecificHeatSecMinTime(NSections)
		ReDim mvarEnthalpyStaticSecMaxTime(NSections)
		ReDim mvarEnthalpyStaticSecMinTime(NSections)
		ReDim mvarEnthalpyStagSecMaxTime(NSections)
		ReDim mvarEnthalpyStagSecMinTime(NSections)

		' Viscosity, saturation and superheat temperature each get a full set of New, Old, Max,
		' Min and time arrays.
		ReDim mvarDynamicViscositySecNew(NSections)
		ReDim mvarDynamicViscositySecOld(NSections)
        ReDim mvarDynamicViscositySecMax(NSections)
		ReDim mvarDynamicViscositySecMin(NSections)
		ReDim mvarDynamicViscositySecMaxTime(NSections)
		ReDim mvarDynamicViscositySecMinTime(NSections)
		ReDim mvarTemperatureSaturationSecNew(NSections)
		ReDim mvarTemperatureSaturationSecOld(NSections)
		ReDim mvarTemperatureSaturationSecMax(NSections)
		ReDim mvarTemperatureSaturationSecMin(NSections)
		ReDim mvarTemperatureSaturationSecMaxTime(NSections)
		ReDim mvarTemperatureSaturationSecMinTime(NSections)
		ReDim mvarTemperatureSuperheatSecNew(NSections)
		ReDim mvarTemperatureSuperheatSecOld(NSections)
		ReDim mvarTemperatureSuperheatSecMax(NSections)
		ReDim mvarTemperatureSuperheatSecMin(NSections)
		ReDim mvarTemperatureSuperheatSecMaxTime(NSections)
		ReDim mvarTemperatureSuperheatSecMinTime(NSections)

		' Inner and outer surface temperatures are given only extreme value and time arrays here,
		' with no New/Old pair.
		ReDim mvarTemperatureInnerSurfSecMax(NSections)
		ReDim mvarTemperatureInnerSurfSecMin(NSections)
		ReDim mvarTemperatureInnerSurfSecMinTime(NSections)
		ReDim mvarTemperatureInnerSurfSecMaxTime(NSections)

		ReDim mvarTemperatureOuterSurfSecMin(NSections)
		ReDim mvarTemperatureOuterSurfSecMax(NSections)
		ReDim mvarTemperatureOuterSurfSecMinTime(NSections)
		ReDim mvarTemperatureOuterSurfSecMaxTime(NSections)

		' The remaining per-section arrays share the 0..NSections bounds. VmVsm and Im get New,
		' Max, Min and time arrays but no Old array.
		ReDim mvarRSec(NSections)
		ReDim mvarRTM(NSections)
		ReDim mvarREDnSecMax(NSections)
		ReDim mvarREDnSecMin(NSections)
		ReDim mvarREDnSecMaxTime(NSections)
		ReDim mvarREDnSecMinTime(NSections)
		ReDim mvarVVSecMax(NSections)
		ReDim mvarVVSecMaxTime(NSections)
		ReDim mvarVmVsmSecNew(NSections)
		ReDim mvarVmVsmSecMin(NSections)
		ReDim mvarVmVsmSecMax(NSections)
		ReDim mvarVmVsmSecMinTime(NSections)
		ReDim mvarVmVsmSecMaxTime(NSections)
		ReDim mvarImSecNew(NSections)
		ReDim mvarImSecMin(NSections)
		ReDim mvarImSecMax(NSections)
		ReDim mvarImSecMinTime(NSections)
		ReDim mvarImSecMaxTime(NSections)
		ReDim mvarffactorSecNew(NSections)
		ReDim mvarPInteriorOld(NSections)
		ReDim mvarPInteriorNew(NSections)
		'section pipe X, now mvarZSec() (replacing volNum array)'
		ReDim mvarDZ(NSections)
		ReDim mvarZSec(NSections)

		' Dim the wavespeed corrections element arrays

		ReDim mvarWaveCP(NSections)
		' All eight wavespeed correction and path arrays follow the same section indexing, so each
		' one has an entry for every section end from 0 to NSections.
		ReDim mvarWaveBP(NSections)
		ReDim mvarWaveCM(NSections)
		ReDim mvarWaveBM(NSections)
		ReDim mvarPathCP(NSections)
		ReDim mvarPathBP(NSections)
		ReDim mvarPathCM(NSections)
		ReDim mvarPathBM(NSections)
	End Sub

#End Region

End Class

#End Region
