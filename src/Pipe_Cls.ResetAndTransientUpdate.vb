' Resets and maintains per-pipe bookkeeping and advances the pipe's transient state by one step.
' Cost-type arrays are resized and refilled for either the pipe or its additional losses. The
' make-data parameter list is a 1-based array that SetMDParam grows and shrinks, and that
' SetMDDefaults and ResetMDToTempSettings rebuild as a whole. ResetPipeIDandArea copies input
' geometry into the solver fields and then recomputes the area, and TransientOutputSection maps an
' output slot to a section number. TransientUpdate first shifts every section's New values into
' the Old arrays, then runs the thermal update, then builds per-section wave and path coefficients
' from the Old values alone.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DevExpress.XtraCharts
Imports Northwoods.Go
Imports EGIS.ShapeFileLib
Imports NationalInstruments
Imports NationalInstruments.Analysis.Dsp.Filters
Imports System.ServiceModel
Imports Northwoods.Go.Draw
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports AFT.AFTStreamUtils

Imports DevExpress.XtraSpreadsheet

Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.DataVisualization

Partial Friend Class Pipe_Cls

#Region " Set and Reset "
  ''' <summary>
  ''' Resizes one family of cost arrays to hold NumCostTypes entries, chosen by LocalPipeCostType;
  ''' any other object type leaves every array untouched. ReDim without Preserve discards earlier
  ''' contents, so the type array is left at its defaults. Slot 0 exists but is never filled, and
  ''' with NumCostTypes = 0 the arrays hold only that slot and the loop does not run.
  ''' </summary>
  Friend Sub ResetCostTypeAmounts(ByRef NumCostTypes As Integer, Optional ByRef LocalPipeCostType As objtypesEnum = objtypesEnum.objtypePipe)
    ' When EXE_Mode is set, a runtime error inside this method is skipped and execution continues
    ' at the next statement.
    If EXE_Mode Then On Error Resume Next

    Dim i As Integer             'local looping integer

    Select Case LocalPipeCostType

      Case objtypesEnum.objtypePipe
        ReDim mvarCostTypeAmount(NumCostTypes)          'array for amount of costs for count
        ReDim mvarCostType(NumCostTypes)
        ReDim mvarCostTypeDBDesc(NumCostTypes)
        mvarNumCostTypeAmounts = NumCostTypes
        For i = 1 To NumCostTypes
          ' Every amount starts from the same value returned by GetSpecialOutputFlags(3, False),
          ' and every description starts empty.
          mvarCostTypeAmount(i) = GetSpecialOutputFlags(3, False)
          mvarCostTypeDBDesc(i) = ""
        Next i

      Case objtypesEnum.objtypeAddLoss
        ReDim mvarAddLossCostTypeAmount(NumCostTypes)          'array for amount of costs for count
        ReDim mvarAddLossCostType(NumCostTypes)
        ReDim mvarAddLossCostTypeDBDesc(NumCostTypes)
        ' Same layout as the pipe branch, applied to the additional-loss arrays and their count.
        mvarNumAddLossCostTypeAmounts = NumCostTypes
        For i = 1 To NumCostTypes
          mvarAddLossCostTypeAmount(i) = GetSpecialOutputFlags(3, False)
          mvarAddLossCostTypeDBDesc(i) = ""
        Next i
    End Select

  End Sub


  ''' <summary>
  ''' With ClearTempOnly the stored make-data set is dropped and the active list is left as it is;
  ''' otherwise the active list is rebuilt to match the codes in mvarMDStore.
  ''' </summary>
  Friend Sub ResetMDToTempSettings(Optional ByRef ClearTempOnly As Boolean = False)
    If EXE_Mode Then On Error Resume Next

    Dim i As Integer

    If ClearTempOnly Then
      'clean up the make data values stored in the pipe class
      mvarMDStore = Nothing
    Else
      'clear out all of the make data flags in the pipe object
      ClearAllMDParams()

      'now, we'll assume running from Temp (All Case) settings
      'step through the stored temp make data parameters and mark them as used here
      With mvarMDStore
        ' Clearing first matters: SetMDParam only appends codes it does not find, so without the
        ' clear, active codes that are missing from the store would survive. A code stored twice
        ' ends up in the list once.
        For i = 1 To .NumElements
          Call Me.SetMDParam(.Elem(i), True)
        Next i
      End With
    End If
  End Sub

  ''' <summary>
  ''' Copies the input size, material, inner diameter and duct dimensions into the solver fields,
  ''' then recomputes wall thickness, convection coefficients, area and roughness for the input
  ''' diameter. The solver area is copied from mvarArea as the final step, after CalcPipeArea and
  ''' RoughnessChange have run.
  ''' </summary>
  Friend Sub ResetPipeIDandArea()
    SolverSize = Size
    SolverMaterialType = MaterialType
    mvarSolverIDFeet = mvarIDFeet
    mvarSolverDuctWidthFeet = mvarDuctWidthFeet
    mvarSolverDuctHeightFeet = mvarDuctHeightFeet
    Call UpdateHTWallThickness(diaChangeEnum.diaInput)
    Call UpdateConvCoefficients(0)
    Call CalcPipeArea(diaChangeEnum.diaInput, False)

    Call Me.RoughnessChange()
    mvarSolverAreaSqFt = mvarArea
  End Sub

  Friend Sub SetDataOrigin(ByRef SlotNumber As Integer, ByRef ScenarioName As String)
    'used to establish the 'side' (scenario name) of the DBTimeVariant variable for a SlotNumber.
    Exit Sub

    If EXE_Mode Then On Error Resume Next

    Select Case SlotNumber
      Case 2 'mvarISA
        mvarDataOrigin(1) = ScenarioName
      Case 3, 4, 5, 6, 7 'mvarPhysicalProperties, mvarInitialFlow, mvarInitialPressure, mvarInitialTemperature, mvarDensity
        mvarDataOrigin(7) = ScenarioName
      Case 8, 9, 10

      Case 14, 15
        mvarDataOrigin(40) = ScenarioName
      Case 16, 17
        mvarDataOrigin(9) = ScenarioName
      Case 18, 19
        mvarDataOrigin(55) = ScenarioName
        mvarDataOrigin(57) = ScenarioName
        mvarDataOrigin(59) = ScenarioName
      Case 20, 21
        mvarDataOrigin(56) = ScenarioName
        mvarDataOrigin(58) = ScenarioName
      Case 22, 23, 24, 25
        mvarDataOrigin(11) = ScenarioName
      Case 26
        mvarDataOrigin(60) = ScenarioName
      Case 27
        mvarDataOrigin(8) = ScenarioName
      Case 28
        mvarDataOrigin(4) = ScenarioName
      Case 29
        mvarDataOrigin(5) = ScenarioName
      Case 30
        mvarDataOrigin(6) = ScenarioName
      Case 31, 32
        mvarDataOrigin(13) = ScenarioName
      Case 33
        mvarDataOrigin(53) = ScenarioName
      Case 34
        mvarDataOrigin(54) = ScenarioName
      Case 35, 36, 37
        mvarDataOrigin(28) = ScenarioName
      Case 38, 39
        mvarDataOrigin(14) = ScenarioName
      Case 40, 41
        mvarDataOrigin(15) = ScenarioName
      Case 42, 43
        mvarDataOrigin(16) = ScenarioName
      Case 44, 45
        mvarDataOrigin(17) = ScenarioName
      Case 46, 47
        mvarDataOrigin(18) = ScenarioName
      Case 48, 49
        mvarDataOrigin(19) = ScenarioName
      Case 50
        mvarDataOrigin(3) = ScenarioName

      Case 66
        mvarDataOrigin(25) = ScenarioName
      Case 67, 68
        mvarDataOrigin(21) = ScenarioName
      Case 69
        mvarDataOrigin(22) = ScenarioName
      Case 70, 71
        mvarDataOrigin(26) = ScenarioName
      Case 72
        mvarDataOrigin(24) = ScenarioName
      Case 73, 74
        mvarDataOrigin(52) = ScenarioName
      Case 75, 76
        mvarDataOrigin(98) = ScenarioName

      Case 77
        mvarDataOrigin(51) = ScenarioName

      Case 84                            'GetPipeK1  temperature set to high
        mvarDataOrigin(30) = ScenarioName
      Case 85                            'GetPipeK2  temperature set to avg
        mvarDataOrigin(31) = ScenarioName
      Case 86                            'GetPipeK3  temperature set to low
        mvarDataOrigin(33) = ScenarioName
      Case 87, 88                        'GetPipeAF1
        mvarDataOrigin(32) = ScenarioName

      Case 89, 100, 101                  'GetPipeROCHL and GetPipeROCTL, and GetPipeROCMT
        mvarDataOrigin(69) = ScenarioName
      Case 90                            'GetPipeAvgSpecHtCP
        mvarDataOrigin(71) = ScenarioName
      Case 91
        mvarDataOrigin(72) = ScenarioName
      Case 92                            'GetPipeAvgBTUFt2NSec
        mvarDataOrigin(73) = ScenarioName
      Case 93, 94
        mvarDataOrigin(70) = ScenarioName

      Case 102
        mvarDataOrigin(104) = ScenarioName
      Case 104
        mvarDataOrigin(12) = ScenarioName

    End Select


  End Sub

  ''' <summary>
  ''' Adds (Selected) or removes (not Selected) one make-data code in the 1-based list
  ''' mvarMDParameters, keeping mvarNumMDParameters equal to the last used index. Adding is skipped
  ''' when MDParamIndex reports a nonzero position, and removing is skipped when it reports zero.
  ''' </summary>
  Friend Sub SetMDParam(ByRef Param As Integer, ByRef Selected As Boolean, Optional ByRef OrigFileAppNum As appNumbers = appNumbers.appNumberCurrent, Optional ByRef OrigFileVer As Single = 0)
    If EXE_Mode Then On Error Resume Next

    Dim ID As Integer

    ' Codes from Impulse files with a version above 0.5 and up to 4 are translated first; because
    ' Param is ByRef, the caller's variable is also changed to the translated code.
    If OrigFileAppNum = appNumbers.appNumberImpulse And OrigFileVer > 0.5 And OrigFileVer <= 4 Then
      Param = ConvertI4MDParam(Param)
    End If

    'return the ordinal location at which this make data param appears
    ID = MDParamIndex(Param)
    ' New codes are appended at the end, so the list keeps the order in which codes were added.
    If Selected And ID = 0 Then
      mvarNumMDParameters = mvarNumMDParameters + 1
      ReDim Preserve mvarMDParameters(mvarNumMDParameters)
      mvarMDParameters(mvarNumMDParameters) = Param
    ElseIf Not Selected And ID > 0 Then
      Dim J As Integer
      ' Removal shifts every later code down one slot and then trims the array. Example: the list
      ' 1, 10, 150 with 10 at position 2 removed copies 150 into slot 2, the count drops to 2, and
      ' the list becomes 1, 150.
      For J = ID + 1 To mvarNumMDParameters
        mvarMDParameters(J - 1) = mvarMDParameters(J)
      Next J
      mvarNumMDParameters = mvarNumMDParameters - 1
      ReDim Preserve mvarMDParameters(mvarNumMDParameters)
    End If

  End Sub

  ''' <summary>
  ''' Maps older make-data codes to the current numbering: 21 becomes 121, 30 through 37 each gain
  ''' 100, 100 becomes 104 and 101 becomes 105. Every other code, including 22 through 29, passes
  ''' through unchanged.
  ''' </summary>
  Private Function ConvertI4MDParam(ByVal OldI4Param As Integer) As Integer
    'this procedure changes an I4 Make Data flag value to be consistent with the I5 imbedded pipe data 
    'tree structure

    Select Case OldI4Param
      Case 21 : ConvertI4MDParam = 121
      Case 30 : ConvertI4MDParam = 130
      Case 31 : ConvertI4MDParam = 131
      Case 32 : ConvertI4MDParam = 132
      Case 33 : ConvertI4MDParam = 133
      Case 34 : ConvertI4MDParam = 134
      Case 35 : ConvertI4MDParam = 135
      Case 36 : ConvertI4MDParam = 136
      Case 37 : ConvertI4MDParam = 137
      Case 100 : ConvertI4MDParam = 104
      Case 101 : ConvertI4MDParam = 105
      Case 22, 23, 24, 25, 26, 27, 28, 29 : ConvertI4MDParam = OldI4Param

      Case Else
        ConvertI4MDParam = OldI4Param
    End Select

  End Function


  ''' <summary>
  ''' Replaces any existing make-data list with a fixed set of 16 codes in a fixed order; the ReDim
  ''' without Preserve discards the previous contents. Slot 0 stays unused, matching the 1-based
  ''' list that SetMDParam maintains.
  ''' </summary>
  Friend Sub SetMDDefaults()
    If EXE_Mode Then On Error Resume Next


    mvarNumMDParameters = 16
    ReDim mvarMDParameters(mvarNumMDParameters)
    mvarMDParameters(1) = 1
    mvarMDParameters(2) = 10
    mvarMDParameters(3) = 150
    mvarMDParameters(4) = 7
    mvarMDParameters(5) = 9
    mvarMDParameters(6) = 11
    mvarMDParameters(7) = 13
    mvarMDParameters(8) = 28
    mvarMDParameters(9) = 40
    mvarMDParameters(10) = 8
    mvarMDParameters(11) = 4
    mvarMDParameters(12) = 5
    mvarMDParameters(13) = 6
    mvarMDParameters(14) = 25
    mvarMDParameters(15) = 26
    mvarMDParameters(16) = 3

  End Sub

  ''' <summary>
  ''' Maps an output slot Index to a section number from 0 to NSections according to
  ''' TransientOutputType, or returns -1 when the slot has no section. Type 0 returns Index - 1 with
  ''' no range check, so slot 1 is section 0. Types 1 to 3 answer only for the pipe ends, and type 5
  ''' looks up the user's list for slots up to 5.
  ''' </summary>
  Friend Function TransientOutputSection(ByVal Index As Long) As Long
    'if this returns -1, no match was found, so don't set Index for a section
    Dim RetVal As Long

    ' Starts at -1 so any type or slot not matched below reports no section.
    RetVal = -1

    Select Case TransientOutputType
      Case 0 'all
        RetVal = Index - 1
      Case 1 'end points
        ' End points: slot 1 is the upstream end (section 0) and slot 2 is the downstream end
        ' (section NSections); any other slot gives -1.
        If Index = 1 Then
          RetVal = 0
        ElseIf Index = 2 Then
          RetVal = NSections
        End If
      Case 2 'upstream end point
        If Index = 1 Then RetVal = 0
      Case 3 'downstream end point
        If Index = 1 Then RetVal = NSections
      Case 4 'central location
      Case 5 'user specifies
        If Index <= 5 Then
          ' A user entry outside 0..NSections is rejected: with NSections = 10, an entry of 12
          ' yields -1 while an entry of 10 yields 10.
          If mvarTransientOutputSectionsUser(Index) >= 0 And mvarTransientOutputSectionsUser(Index) <= NSections Then
            RetVal = mvarTransientOutputSectionsUser(Index)
          End If
        End If
    End Select

    TransientOutputSection = RetVal

  End Function

  ''' <summary>
  ''' Advances the pipe one transient step. Each section's New state is copied into the Old arrays
  ''' and the thermal update runs. Each section's compatibility coefficients are then derived from
  ''' the Old state of that section and its neighbours. Junction connector pipes return at once and
  ''' keep their state.
  ''' </summary>
  Friend Sub TransientUpdate()
    'UPDATE THE CURRENT NEW VALUES TO THE CURRENT VALUES AND PAST NEW VALUES TO THE OLD VALUES
    If isJctConnector Then Exit Sub

    Dim sect As Long
    Dim flagSettlingSlurry As Boolean
    Dim FlowUpPrev(NSections) As Double
    Dim FlowDnPrev(NSections) As Double
    Dim PStagPrev(NSections) As Double

    Dim toleranceRelative As Double
    If TVSimpleType And RoughnessTypeSelect(diaChangeEnum.diaSolver) = 0 Then
      toleranceRelative = RSecTriggerRelTolerance
    Else
      toleranceRelative = 0
    End If

    Dim viscmod As viscModelConsts

    Dim flagStartEndTrigger As Boolean = False
    If InfiniteJctConnected = True Then
      flagStartEndTrigger = True
    End If

    Dim IntDsts As Double
    Dim PInterp As Double
    Dim VelInterp As Double
    Dim RhoInterp As Double
    Dim SonicInterp As Double
    Dim TempInterp As Double
    Dim MFR As Double
    Dim wavefricfactor As Double
    Dim waverhoourho As Double
    Dim wavetempTcurr As Double
    Dim simple_coeffF As Double
    Dim simple_coeffG As Double
    Dim simple_coeffB As Double
    Dim dtMaxStable As Double

    ' Every coefficient below uses the base time step as its time increment.
    dtMaxStable = GasTranSettings.GasTranBaseTimeStep

    flagSettlingSlurry = Workspace_Mod.IsSettlingSlurryMode()

    If flagSettlingSlurry Then
      If ComponentData.SystemData.VariableProperties = 0 Then
        viscmod = ComponentData.SystemData.ViscosityData.zs
      Else
        viscmod = ViscosityData.zs
      End If
    End If

    Dim HEATFLUX As Double

    'save the old values and take the new values
    For sect = 0 To NSections
      ' Sections run from 0 to NSections inclusive, so each per-section array has NSections + 1
      ' entries.
      FlowUpPrev(sect) = mvarFlowUpSecOld(sect)
      FlowDnPrev(sect) = mvarFlowDnSecOld(sect)
      PStagPrev(sect) = mvarPStagSecOld(sect)
      mvarPStagSecOld(sect) = mvarPStagSecNew(sect)
      mvarFlowUpSecOld(sect) = mvarFlowUpSecNew(sect)
      mvarFlowDnSecOld(sect) = mvarFlowDnSecNew(sect)
      mvarVVSecOld(sect) = mvarVVSecNew(sect)
      ' The interior pressure is shifted only under cavitation model 2; under other models its Old
      ' array is left as it was.
      If TransientControl.CavitationModel = 2 Then
        mvarPInteriorOld(sect) = mvarPInteriorNew(sect)
      End If
    Next

    Dim ThermalNodeLast As Integer
    Dim ThermalNode As Integer

    'transfer information from the current values to the old values

    For sect = 0 To NSections

      mvarPStaticSecOld(sect) = mvarPStaticSecNew(sect)
      mvarPStagSecOld(sect) = mvarPStagSecNew(sect)

      mvarTStaticSecOld(sect) = mvarTStaticSecNew(sect)
      mvarTStagSecOld(sect) = mvarTStagSecNew(sect)

      mvarEnthalpyStaticSecOld(sect) = mvarEnthalpyStaticSecNew(sect)
      mvarEnthalpyStagSecOld(sect) = mvarEnthalpyStagSecNew(sect)

      mvarFlowUpSecOld(sect) = mvarFlowUpSecNew(sect)  'Flow Up (positive)
      mvarVelSecOld(sect) = mvarVelSecNew(sect)
      mvarMachSecOld(sect) = mvarMachSecNew(sect)
      mvarRhoStaticSecOld(sect) = mvarRhoStaticSecNew(sect)
      mvarRhoStagSecOld(sect) = mvarRhoStagSecNew(sect)

      mvarREUpSecOld(sect) = mvarREUpSecNew(sect)

      mvarSonicVelStaticSecOld(sect) = mvarSonicVelStaticSecNew(sect)

      mvarBetaSecOld(sect) = mvarBetaSecNew(sect)

      mvarGammaSecOld(sect) = mvarGammaSecNew(sect)

      mvarCpSpecificHeatSecOld(sect) = mvarCpSpecificHeatSecNew(sect)

      mvarDynamicViscositySecOld(sect) = mvarDynamicViscositySecNew(sect)

      mvarTemperatureSaturationSecOld(sect) = mvarTemperatureSaturationSecNew(sect)

      mvarTemperatureSuperheatSecOld(sect) = mvarTemperatureSuperheatSecNew(sect)


      ' Radial wall temperatures exist only for heat transfer models beyond constant surface;
      ' nodes 0 to mvarThermal_NumberRadialThermalNodes - 1 of this section are shifted.
      If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
        ThermalNodeLast = mvarThermal_NumberRadialThermalNodes - 1
        For ThermalNode = 0 To ThermalNodeLast
          mvarThermal_TemperatureOld(ThermalNode, sect) = mvarThermal_TemperatureNew(ThermalNode, sect)
        Next ThermalNode
      End If   'HeatTransferModel
    Next sect


    ' Runs only after every section has been shifted, and before the loop below reads
    ' mvarThermal_NetHeatToNode to form the heat flux.
    TransientUpdateThermal()


    For sect = 0 To NSections

      If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
        ' Net heat into node 0 is divided by that node's volume and then by a fixed constant. A
        ' zero volume skips the division and leaves HEATFLUX at the previous section's value, or 0
        ' if none was set; under constant-surface models it stays 0 for every section.
        If mvarThermal_ComputationVolume(0, sect) <> 0.0 Then
          HEATFLUX = (mvarThermal_NetHeatToNode(0, sect) / mvarThermal_ComputationVolume(0, sect)) / 0.00128506746
        End If
      End If


      ' The plus-side coefficients need section sect - 1, so section 0 gets none; likewise the
      ' minus-side block below needs sect + 1, so section NSections gets none.
      If sect > 0 Then
        ' Fraction for interpolating between sections sect - 1 and sect for the wave moving at
        ' velocity plus sound speed, using that sum at both sections. Example: Gridspeed 1100 with
        ' V + a = 1010 at both sections gives 1 - 1010/1100, about 0.082.
        IntDsts = 1.0 - (Me.VelSecOld(sect) + Me.SonicVelStaticSecOld(sect)) / (Gridspeed + Me.VelSecOld(sect) + Me.SonicVelStaticSecOld(sect) - (Me.VelSecOld(sect - 1) + Me.SonicVelStaticSecOld(sect - 1)))

        ' Only the first fraction above 1 is recorded with its time, pipe and section; once the
        ' flag is set, later cases record nothing and add no message.
        If GasTranSettings.Warn_InterpolationDistanceWasAboveOne = False Then
          If IntDsts > 1 Then
            GasTranSettings.Warn_InterpolationDistanceWasAboveOne = True
            GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime = GasTranSettings.GasTranDebug_CurrentTime
            GasTranSettings.Warn_InterpolationDistanceWasAboveOnePipe = Me.Number
            GasTranSettings.Warn_InterpolationDistanceWasAboveOneSection = sect
            GasTranSettings.GasTranDebug_AddMessage(String.Format("CRITICAL WARNING: Interpolation Distance Exceeded 1, time={0:F} seconds, Pipe={1}, Sec={2}", GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime, Me.Number, sect), -1, -1, False, True)
          End If
        End If
        VelInterp = CompatibilityInterpolation(Me.VelSecOld(sect - 1), Me.VelSecOld(sect), IntDsts)
        ' The values read through the class's default indexer at the two sections are interpolated
        ' as the pressure.
        PInterp = CompatibilityInterpolation(Me(sect - 1), Me(sect), IntDsts)
        RhoInterp = CompatibilityInterpolation(Me.RhoStaticSecOld(sect - 1), Me.RhoStaticSecOld(sect), IntDsts)
        SonicInterp = CompatibilityInterpolation(Me.SonicVelStaticSecOld(sect - 1), Me.SonicVelStaticSecOld(sect), IntDsts)
        TempInterp = CompatibilityInterpolation(Me.TStaticSecOld(sect - 1), Me.TStaticSecOld(sect), IntDsts)
        ' Mass flow is interpolated density times interpolated velocity times the reduced solver
        ' area, so its sign follows the velocity.
        MFR = RhoInterp * VelInterp * Area(diaChangeEnum.diaSolverReduced)

        'CALCULATE FRICTION, Cp, WAVE SPEED, AND BETA
        wavefricfactor = SolveMod.f_factor(Me.PipeIndex, MFR, SOLVMOD2.Re_Arrow(Me.PipeIndex, MFR, TempInterp, PInterp, False, False, 0, 0, 0, 0), False, -1, True, -1) + SolveMod.GetPipeKFactor(Me.PipeIndex, MFR) * Me.IDFeet(diaChangeEnum.diaSolverReduced) / Me.LengthTotalFeet
        ' On the line above, the K factor times inner diameter over total length is added to the
        ' f_factor result, spreading fitting losses evenly along the pipe.
        waverhoourho = SolverGasTransFluidProperties.XStream_Beta(PInterp, RhoInterp)
        ' The specific heat is converted from Btu/lbm-R to ft-lbf/lbm-R before it reaches the
        ' coefficient.
        wavetempTcurr = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(PInterp, RhoInterp) * Units_Mod.Convert_From_Btu_p_lbm_R("ft-lbf/lbm-R")

        ' Uses this section's elevation change dz(sect) and a uniform section length equal to the
        ' total length divided by NSections.
        simple_coeffF = CompatibilityF(wavefricfactor, waverhoourho, wavetempTcurr, RhoInterp, VelInterp, Me.IDFeet(diaChangeEnum.diaSolverReduced), SonicInterp, Me.dz(sect), LengthTotalFeet / NSections, HEATFLUX)

        ' Plus-side wave coefficients for this section, both built from the state interpolated at
        ' the fraction above.
        Me.mvarWaveCP(sect) = CompatibilityWaveCP(PInterp, simple_coeffF, dtMaxStable, RhoInterp, SonicInterp, VelInterp)
        Me.mvarWaveBP(sect) = CompatibilityWaveBP(RhoInterp, SonicInterp)

        'We have everything for Path if velocity is positive.  We need the hold back if velocity is -
        If (Me.VelSecOld(sect) >= 0) Then
          ' This plus-side path block runs only when the velocity at this section is zero or
          ' positive, so at zero velocity both path sides are computed. The path fraction uses
          ' velocity alone. Example: V = 10 at both sections and Gridspeed 1100 give 1 - 10/1100,
          ' about 0.991.
          IntDsts = 1.0 - Me.VelSecOld(sect) / (Gridspeed + Me.VelSecOld(sect) - Me.VelSecOld(sect - 1))
          If GasTranSettings.Warn_InterpolationDistanceWasAboveOne = False Then
            If IntDsts > 1 Then
              GasTranSettings.Warn_InterpolationDistanceWasAboveOne = True
              GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime = GasTranSettings.GasTranDebug_CurrentTime
              GasTranSettings.Warn_InterpolationDistanceWasAboveOnePipe = Me.Number
              GasTranSettings.Warn_InterpolationDistanceWasAboveOneSection = sect
              GasTranSettings.GasTranDebug_AddMessage(String.Format("CRITICAL WARNING: Interpolation Distance Exceeded 1, time={0:F} seconds, Pipe={1}, Sec={2}", GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime, Me.Number, sect), -1, -1, False, True)
            End If
          End If
          VelInterp = CompatibilityInterpolation(Me.VelSecOld(sect - 1), Me.VelSecOld(sect), IntDsts)
          PInterp = CompatibilityInterpolation(Me(sect - 1), Me(sect), IntDsts)
          RhoInterp = CompatibilityInterpolation(Me.RhoStaticSecOld(sect - 1), Me.RhoStaticSecOld(sect), IntDsts)
          SonicInterp = CompatibilityInterpolation(Me.SonicVelStaticSecOld(sect - 1), Me.SonicVelStaticSecOld(sect), IntDsts)
          TempInterp = CompatibilityInterpolation(Me.TStaticSecOld(sect - 1), Me.TStaticSecOld(sect), IntDsts)
          MFR = RhoInterp * VelInterp * Area(diaChangeEnum.diaSolverReduced)

          wavefricfactor = SolveMod.f_factor(Me.PipeIndex, MFR, SOLVMOD2.Re_Arrow(Me.PipeIndex, MFR, TempInterp, PInterp, False, False, 0, 0, 0, 0), False, -1, True, -1) + SolveMod.GetPipeKFactor(Me.PipeIndex, MFR) * Me.IDFeet(diaChangeEnum.diaSolverReduced) / Me.LengthTotalFeet
          waverhoourho = SolverGasTransFluidProperties.XStream_Beta(PInterp, RhoInterp)
          wavetempTcurr = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(PInterp, RhoInterp) * Units_Mod.Convert_From_Btu_p_lbm_R("ft-lbf/lbm-R")

          ' CompatibilityH receives VelInterp unchanged here, while the minus-side call below
          ' passes it negated.
          simple_coeffB = CompatibilityH(wavefricfactor, waverhoourho, wavetempTcurr, RhoInterp, VelInterp, Me.IDFeet(diaChangeEnum.diaSolverReduced), HEATFLUX)

          Me.mvarPathCP(sect) = CompatibilityPathC(PInterp, simple_coeffB, dtMaxStable, RhoInterp, SonicInterp)
          Me.mvarPathBP(sect) = CompatibilityPathB(SonicInterp)

        Else
          ' With negative velocity no plus-side path is formed, and its coefficients are set to 0
          ' rather than kept from the last step.
          Me.mvarPathCP(sect) = 0.0
          Me.mvarPathBP(sect) = 0.0
        End If
      End If      'sect > 0


      'down stream
      If (sect < NSections) Then
        ' Fraction between sect and sect + 1 for the wave moving at sound speed minus velocity.
        ' Example: Gridspeed 1100 with a - V = 990 at both sections gives 990/1100 = 0.9; unlike
        ' the plus side, it is not subtracted from 1.
        IntDsts = (-Me.VelSecOld(sect) + Me.SonicVelStaticSecOld(sect)) / (Gridspeed - Me.VelSecOld(sect) + Me.SonicVelStaticSecOld(sect) - (-Me.VelSecOld(sect + 1) + Me.SonicVelStaticSecOld(sect + 1)))

        If GasTranSettings.Warn_InterpolationDistanceWasAboveOne = False Then
          If IntDsts > 1 Then
            GasTranSettings.Warn_InterpolationDistanceWasAboveOne = True
            GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime = GasTranSettings.GasTranDebug_CurrentTime
            GasTranSettings.Warn_InterpolationDistanceWasAboveOnePipe = Me.Number
            GasTranSettings.Warn_InterpolationDistanceWasAboveOneSection = sect
            GasTranSettings.GasTranDebug_AddMessage(String.Format("CRITICAL WARNING: Interpolation Distance Exceeded 1, time={0:F} seconds, Pipe={1}, Sec={2}", GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime, Me.Number, sect), -1, -1, False, True)
          End If
        End If
        VelInterp = CompatibilityInterpolation(Me.VelSecOld(sect), Me.VelSecOld(sect + 1), IntDsts)
        PInterp = CompatibilityInterpolation(Me(sect), Me(sect + 1), IntDsts)
        RhoInterp = CompatibilityInterpolation(Me.RhoStaticSecOld(sect), Me.RhoStaticSecOld(sect + 1), IntDsts)
        SonicInterp = CompatibilityInterpolation(Me.SonicVelStaticSecOld(sect), Me.SonicVelStaticSecOld(sect + 1), IntDsts)
        TempInterp = CompatibilityInterpolation(Me.TStaticSecOld(sect), Me.TStaticSecOld(sect + 1), IntDsts)
        MFR = RhoInterp * VelInterp * Area(diaChangeEnum.diaSolverReduced)

        'CALCULATE FRICTION, Cp, WAVE SPEED, AND BETA
        wavefricfactor = SolveMod.f_factor(Me.PipeIndex, MFR, SOLVMOD2.Re_Arrow(Me.PipeIndex, MFR, TempInterp, PInterp, False, False, 0, 0, 0, 0), False, -1, True, -1) + SolveMod.GetPipeKFactor(Me.PipeIndex, MFR) * Me.IDFeet(diaChangeEnum.diaSolverReduced) / Me.LengthTotalFeet
        waverhoourho = SolverGasTransFluidProperties.XStream_Beta(PInterp, RhoInterp)
        wavetempTcurr = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(PInterp, RhoInterp) * Units_Mod.Convert_From_Btu_p_lbm_R("ft-lbf/lbm-R")

        ' Uses the downstream neighbour's elevation change dz(sect + 1), where the plus side used
        ' dz(sect).
        simple_coeffG = CompatibilityG(wavefricfactor, waverhoourho, wavetempTcurr, RhoInterp, VelInterp, Me.IDFeet(diaChangeEnum.diaSolverReduced), SonicInterp, Me.dz(sect + 1), LengthTotalFeet / NSections, HEATFLUX)

        Me.mvarWaveCM(sect) = CompatibilityWaveCM(PInterp, simple_coeffG, dtMaxStable, RhoInterp, SonicInterp, VelInterp)
        Me.mvarWaveBM(sect) = CompatibilityWaveBM(RhoInterp, SonicInterp)


        'We have everything for Path if velocity is -.  We need the holdback if velocity is +
        If (Me.VelSecOld(sect) <= 0) Then
          ' Path fraction for zero or negative velocity. Example: V = -10 at both sections and
          ' Gridspeed 1100 give 10/1100, about 0.0091.
          IntDsts = -Me.VelSecOld(sect) / (Gridspeed - Me.VelSecOld(sect) + Me.VelSecOld(sect + 1))
          If GasTranSettings.Warn_InterpolationDistanceWasAboveOne = False Then
            If IntDsts > 1 Then
              GasTranSettings.Warn_InterpolationDistanceWasAboveOne = True
              GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime = GasTranSettings.GasTranDebug_CurrentTime
              GasTranSettings.Warn_InterpolationDistanceWasAboveOnePipe = Me.Number
              GasTranSettings.Warn_InterpolationDistanceWasAboveOneSection = sect
              GasTranSettings.GasTranDebug_AddMessage(String.Format("CRITICAL WARNING: Interpolation Distance Exceeded 1, time={0:F} seconds, Pipe={1}, Sec={2}", GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime, Me.Number, sect), -1, -1, False, True)
            End If
          End If
          VelInterp = CompatibilityInterpolation(Me.VelSecOld(sect), Me.VelSecOld(sect + 1), IntDsts)
          PInterp = CompatibilityInterpolation(Me(sect), Me(sect + 1), IntDsts)
          RhoInterp = CompatibilityInterpolation(Me.RhoStaticSecOld(sect), Me.RhoStaticSecOld(sect + 1), IntDsts)
          SonicInterp = CompatibilityInterpolation(Me.SonicVelStaticSecOld(sect), Me.SonicVelStaticSecOld(sect + 1), IntDsts)
          TempInterp = CompatibilityInterpolation(Me.TStaticSecOld(sect), Me.TStaticSecOld(sect + 1), IntDsts)
          MFR = RhoInterp * VelInterp * Area(diaChangeEnum.diaSolverReduced)

          wavefricfactor = SolveMod.f_factor(Me.PipeIndex, MFR, SOLVMOD2.Re_Arrow(Me.PipeIndex, MFR, TempInterp, PInterp, False, False, 0, 0, 0, 0), False, -1, True, -1) + SolveMod.GetPipeKFactor(Me.PipeIndex, MFR) * Me.IDFeet(diaChangeEnum.diaSolverReduced) / Me.LengthTotalFeet
          waverhoourho = SolverGasTransFluidProperties.XStream_Beta(PInterp, RhoInterp)
          wavetempTcurr = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(PInterp, RhoInterp) * Units_Mod.Convert_From_Btu_p_lbm_R("ft-lbf/lbm-R")

          ' The velocity is negated so the path term sees the flow measured in the reverse
          ' direction.
          simple_coeffB = CompatibilityH(wavefricfactor, waverhoourho, wavetempTcurr, RhoInterp, -VelInterp, Me.IDFeet(diaChangeEnum.diaSolverReduced), HEATFLUX)

          Me.mvarPathCM(sect) = CompatibilityPathC(PInterp, simple_coeffB, dtMaxStable, RhoInterp, SonicInterp)
          Me.mvarPathBM(sect) = CompatibilityPathB(SonicInterp)

        Else
          ' With positive velocity no minus-side path is formed, and its coefficients are set to
          ' 0.
          Me.mvarPathCM(sect) = 0.0
          Me.mvarPathBM(sect) = 0.0
        End If
      End If      'sect<Nsecs
    Next sect


  End Sub

#End Region 'Set and Reset

End Class
