' Reads a time history of one pipe quantity at one section from the open transient output file and
' fills a caller-supplied array, with matching times if asked. GetRangePipeXStreamValues turns the
' requested window into sampled time steps. For each step it finds the pipe's record and loads the
' basic values it needs into a fresh dictionary through
' LoadPipeOutputDerivationParamValueTransient_XStream. It then hands that dictionary to
' GetPipeOutputParamValueTransient_XStream, which returns a stored value or derives one such as a
' stagnation or integrated quantity. Derived loader entries read earlier entries from the same
' dictionary, and integrated quantities keep a running total passed by reference across points.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Collections.Generic
Partial Friend Class TransientOutputFile


	'input values

    '*********************************************************************
    'GetRangePipeXStreamValues
    '*********************************************************************
    ''' <summary>
    ''' Gets xstream value for pipe over range of values (and all time values or selected time values)
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <param name="PipeTag"></param>
    ''' <param name="nSection"></param>
    ''' <param name="NumPoints"></param>
    ''' <param name="RangeValues"></param>
    ''' <param name="timeStart"></param>
    ''' <param name="timeEnd"></param>
    ''' <param name="timeStepStart"></param>
    ''' <param name="timeStepEnd"></param>
    ''' <param name="Units"></param>
    ''' <param name="ReturnInBaseUnits"> True: return values in base units in array
    ''' </param>
    ''' <param name="ReturnXValues"> True: time values will be returned
    ''' False: x values will not be returned
    ''' </param>
    ''' <remarks>
    ''' use NumTimeSteps to get maxnumber of data points
    '''</remarks>
    ''' <history>
    '''    11/16/2011	Created
    ''' </history>
    '*********************************************************************
    Friend Sub GetRangePipeXStreamValues(ByRef Param As transFilePipeEnum,
                                ByRef PipeTag As Integer, ByRef nSection As Long,
                                ByRef NumPoints As Long, ByRef RangeValues As Single(), Optional ByRef timeStart As Single = 0.0, Optional ByRef timeEnd As Single = -1.0, Optional ByRef timeStepStart As Long = -1, Optional ByRef timeStepEnd As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False, Optional ByRef ReturnXValues As Boolean = False,
                                Optional ByRef RangeX As Single() = Nothing)

        ' Without an open file the call returns at once and leaves NumPoints and RangeValues
        ' exactly as the caller passed them.
        If FileIsOpen = False Then
            Exit Sub
        End If


        ' Any exception ends the fill and is swallowed by the Catch at the end, leaving the arrays
        ' filled only up to the point that failed.
        Try

            Dim TimeStep1 As Long
            Dim TimeStep2 As Long
            Dim TimeStepIndex As Long
            Dim value As Single
            Dim FilePipeIndex As Integer
            Dim NodeIndex As Long
            Dim TransPipeStartRecordIndex As Long
            Dim PipeInputAreaValue As Single
            Dim LinkLength As Single
            Dim SectionAreaScale As Single
            Dim PipeFluidMass As Single
            Dim i As Long
            Dim nSec As Integer
            ' A new dictionary is built for every sampled point or station because Dictionary.Add
            ' throws on a repeated key. Reusing one would raise into the Catch and end the whole
            ' fill.
            Dim DerivationParameterValues As Dictionary(Of PipeOutputParamTransient_Derivations_XStream, Single)
            Dim value2 As Single
            Dim ParamList As List(Of PipeOutputParamTransient_Derivations_XStream)

            ' Converts the caller's pipe tag to the pipe's index within the file; every later
            ' lookup uses this index, not the tag.
            FilePipeIndex = (GetObjIndexFromTag(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, PipeTag, 0))

            'set time steps to correct value
            TimeStep1 = timeStepStart
            ' An explicit start step wins; only a negative step (the default -1) falls back to the
            ' step nearest timeStart.
            If TimeStep1 < 0 Then
                TimeStep1 = GetNearestTimeStepInFile(timeStart)
            End If
            TimeStep2 = timeStepEnd
            ' The end step is clamped to the file's last step before the negative check, so -1
            ' still means the step nearest timeEnd.
            If TimeStep2 > NumTimeSteps Then
                TimeStep2 = NumTimeSteps
            End If
            If TimeStep2 < 0 Then
                TimeStep2 = GetNearestTimeStepInFile(timeEnd)
            End If
            ' An inverted window returns without touching NumPoints or the arrays.
            If TimeStep1 > TimeStep2 Then
                Exit Sub
            End If

            ' Fetched once for the requested section and reused at every point by the general
            ' branch; the total-mass branch overwrites it for each station.
            NodeIndex = GetPipeSectionIndex(FilePipeIndex, nSection)
            ' One point per Frequency steps, counting both ends: steps 0 to 100 with Frequency 10
            ' give 100/10 + 1 = 11 points, at steps 0, 10, ..., 100. NearLong turns the quotient
            ' into a whole count.
            NumPoints = NearLong(((TimeStep2 - TimeStep1) / Frequency) + 1.0, False)
            ' ReDim gives indices 0 to NumPoints, but the loops fill 1 to NumPoints, so results
            ' start at index 1 and element 0 stays zero.
            ReDim RangeValues(NumPoints)
            If ReturnXValues = True Then
                ReDim RangeX(NumPoints)
            End If

            'determine conversion factor for the time range
            If ReturnInBaseUnits = True Then
                SectionAreaScale = 1.0F
            Else
                ' The factor is the converted size of one base unit, so each value can later be
                ' scaled by a single multiply. A factor of -1 means each value goes through
                ' ConvertValue on its own instead.
                Select Case Param
                    Case transFilePipeEnum.transFilePipePressureStatic, transFilePipeEnum.transFilePipePressureStag
                        ' Only absolute pressure units get a psia-based factor; other pressure
                        ' units get -1, so each value is converted separately in the loop.
                        If IsPressAbsolute(Units) Then
                            SectionAreaScale = ConvertPressure(1.0F, "psia", Units, -1.0F)
                        Else
                            SectionAreaScale = -1
                        End If
                    Case Else
                        SectionAreaScale = ConvertValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, 1.0F, Units, "None", -1)
                End Select
            End If
            ' Running total for integrated parameters, passed by reference as TotalFlow at every
            ' point. It must start at zero before the first point and is not reset between points.
            value2 = 0.0F
            ' Surface and selected-location temperatures come from GetXStreamRadialTemperature
            ' rather than the record dictionary. Values in this branch are stored without the unit
            ' factor computed above.
            If Param = transFilePipeEnum.transFilePipeTemperatureInnerSurface Or Param = transFilePipeEnum.transFilePipeTemperatureOuterSurface Or Param = transFilePipeEnum.transFilePipeTemperatureSelectLoc Then
                'get temperature grid
                For i = 1 To NumPoints
                    ' Sampled step for point i: with TimeStep1 = 20 and Frequency 10, point 1 is
                    ' step 20 and point 3 is step 40. RangeX is that step's simulated time,
                    ' StartTime plus step times DeltaTime.
                    TimeStepIndex = ((i - 1) * Frequency) + TimeStep1
                    If ReturnXValues Then
                        RangeX(i) = (TimeStepIndex * DeltaTime) + StartTime
                    End If
                    ' -1.0F is passed as the location argument, while nSection picks the section
                    ' along the pipe.
                    RangeValues(i) = GetXStreamRadialTemperature(Param, FilePipeIndex, nSection, -1.0F, TimeStepIndex)
                Next i

            ElseIf Param = transFilePipeEnum.transFilePipeMassFluidPipeTotal Then
                'for Total Mass Fluid, Add up values for all stations along length
                PipeInputAreaValue = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)
                ' Length between adjacent stations, taking the compute sections as evenly spaced.
                LinkLength = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputLenTotFeet, 0) / PipeNumComputeSec(FilePipeIndex)
                For i = 1 To NumPoints
                    TimeStepIndex = ((i - 1) * Frequency) + TimeStep1
                    If ReturnXValues = True Then
                        RangeX(i) = (TimeStepIndex * DeltaTime) + StartTime
                    End If
                    PipeFluidMass = 0.0F
                    ' Stations run from 0 through PipeNumComputeSec inclusive, one more station
                    ' than there are sections.
                    For nSec = 0 To PipeNumComputeSec(FilePipeIndex)
                        NodeIndex = GetPipeSectionIndex(FilePipeIndex, nSec)
                        ' Each station has its own record for the sampled step, so the node index
                        ' and record are looked up inside the station loop.
                        TransPipeStartRecordIndex = GetTransWHRecord(FilePipeIndex, nSec, 0, TimeStepIndex, NodeIndex, False)

                        'Read the Derivation Parameters:
                        DerivationParameterValues = New Dictionary(Of PipeOutputParamTransient_Derivations_XStream, Single)
                        ' Only static density is needed for mass, so it is the only value loaded
                        ' here.
                        LoadPipeOutputDerivationParamValueTransient_XStream(PipeOutputParamTransient_Derivations_XStream.DensityStatic, DerivationParameterValues, TransPipeStartRecordIndex, FilePipeIndex)

                        'Get Static Density
                        value = GetPipeOutputParamValueTransient_XStream(transFilePipeEnum.transFilePipeDensity, DerivationParameterValues, FilePipeIndex, nSec, i, NumPoints, TotalFlow:=value2)

                        'multiply by linklength and section area
                        If nSec = 0 OrElse nSec = PipeNumComputeSec(FilePipeIndex) Then
                            ' End stations count half a link, giving a trapezoidal sum: 100 ft
                            ' over 4 sections is 25 ft per link, and weights 12.5, 25, 25, 25,
                            ' 12.5 add to the full 100 ft. SectionAreaScale is reused here as that
                            ' weight, so no unit factor applies in this branch.
                            SectionAreaScale = LinkLength / 2
                        Else
                            SectionAreaScale = LinkLength
                        End If
                        ' Station mass is density times flow area times the station's length
                        ' weight, summed over all stations for this time point.
                        PipeFluidMass = PipeFluidMass + (value * PipeInputAreaValue * SectionAreaScale)
                    Next nSec
                    'add to array
                    RangeValues(i) = PipeFluidMass
                Next i

            Else
                ' The list names which stored or derived basics the requested parameter reads. It
                ' depends only on Param, so it is fetched once before the loop.
                ParamList = GetListOfDerivationParamsNeeded(Param)
                'get Param for all Output Stations:
                For i = 1 To NumPoints
                    TimeStepIndex = ((i - 1) * Frequency) + TimeStep1
                    ' Start of this section's record at the sampled step; the loader reads fixed
                    ' offsets from it.
                    TransPipeStartRecordIndex = GetTransWHRecord(FilePipeIndex, nSection, 0, TimeStepIndex, NodeIndex, False)

                    If ReturnXValues = True Then
                        RangeX(i) = (TimeStepIndex * DeltaTime) + StartTime
                    End If

                    'Read the Derivation Parameters:
                    DerivationParameterValues = New Dictionary(Of PipeOutputParamTransient_Derivations_XStream, Single)
                    ' Loaded in list order. MachNumber and MassFlow are computed from Velocity,
                    ' SonicVelocityStatic and DensityStatic already in the dictionary, and they
                    ' store 0 if those inputs come later in the list.
                    For Each DerivationParam As PipeOutputParamTransient_Derivations_XStream In ParamList
                        LoadPipeOutputDerivationParamValueTransient_XStream(DerivationParam, DerivationParameterValues, TransPipeStartRecordIndex, FilePipeIndex)
                    Next

                    'Calculate the requested Output Parameter
                    value = GetPipeOutputParamValueTransient_XStream(Param, DerivationParameterValues, FilePipeIndex, nSection, i, NumPoints, TotalFlow:=value2)

                    'convert units
                    If value > GetSpecialOutputFlags(0, True) Then
                        ' Only values above the GetSpecialOutputFlags threshold reach here;
                        ' anything at or below it is stored unchanged. A positive factor, which is
                        ' 1 when base units are requested, scales the value. The -1 set for
                        ' non-absolute pressure units sends the value through ConvertValue.
                        If SectionAreaScale > 0 Then
                            value = value * SectionAreaScale
                        Else
                            value = ConvertValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, value, Units, "None", -1)
                        End If
                    End If
                    'save to array
                    RangeValues(i) = value
                Next i

            End If
        Catch e As System.Exception
            'just catch problems
        End Try

    End Sub


    '*********************************************************************
    'GetPipeOutputParamValueTransient_XStream
    '*********************************************************************
    ''' <summary>Gets transient Param value for specified pipe object
    ''' </summary>
    ''' <param name="Param">Integer parameter value
    ''' </param>
    ''' <param name="DerivationParameterValues"></param>
    ''' <param name="FilePipeIndex"></param>
    ''' <param name="nSection"></param>
    ''' <param name="nPoint"></param>
    ''' <param name="NumPoints"></param>
    ''' <param name="TotalFlow"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''
    ''' </remarks>
    ''' <history>
    '''	11/09/2010	Created from GetPipeOutputValueTransient
    ''' </history>
    '*********************************************************************
    Private Function GetPipeOutputParamValueTransient_XStream(ByVal Param As transFilePipeEnum, ByRef DerivationParameterValues As Dictionary(Of PipeOutputParamTransient_Derivations_XStream, Single), ByVal FilePipeIndex As Integer, ByVal nSection As Long, Optional ByVal nPoint As Long = -1, Optional ByVal NumPoints As Long = -1, Optional ByRef TotalFlow As Single = -1) As Single

        ' Value starts at 0 and is returned unchanged for unhandled parameters, and when a
        ' dictionary lookup throws before Value is set.
        Dim Value As Single
        Try
            Dim Pressure As Single
            Dim Gamma As Single
            Dim MachNum As Single
            Dim flux As Single


            ' Each case reads its inputs from DerivationParameterValues by key, so a key the
            ' caller did not load throws KeyNotFoundException, which is logged below. Derived
            ' cases compute only when their main input is above the GetSpecialOutputFlags
            ' threshold and otherwise pass that input through.
            Select Case Param
                Case transFilePipeEnum.transFilePipePressureStatic
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.PressureStatic)


                Case transFilePipeEnum.transFilePipePressureStag
                    Pressure = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.PressureStatic)
                    Gamma = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Gamma)
                    MachNum = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MachNumber)
                    If Pressure > GetSpecialOutputFlags(0, True) Then
                        ' Isentropic stagnation pressure P0 = P(1 + (gamma-1)/2
                        ' M^2)^(gamma/(gamma-1)). With gamma 1.4 and Mach 0.5 the base is 1.05 and
                        ' the exponent 3.5, so P = 100 gives about 118.6.
                        Value = Pressure * ((1.0F + (((Gamma - 1.0F) * (MachNum ^ 2)) / 2.0F)) ^ (Gamma / (Gamma - 1.0F)))
                    Else
                        Value = Pressure
                    End If


                Case transFilePipeEnum.transFilePipeTemperature
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.TemperatureStatic)


                Case transFilePipeEnum.transFilePipeTemperatureStag
                    Dim Temperature As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.TemperatureStatic)
                    Gamma = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Gamma)
                    MachNum = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MachNumber)
                    If Temperature > GetSpecialOutputFlags(0, True) Then
                        ' Stagnation temperature T0 = T(1 + (gamma-1)/2 M^2); with gamma 1.4 and
                        ' Mach 0.5, T = 500 gives 525.
                        Value = Temperature * (1.0F + (((Gamma - 1.0F) * (MachNum ^ 2)) / 2.0F))
                    Else
                        Value = Temperature
                    End If


                Case transFilePipeEnum.transFilePipeEnthalpy
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.EnthalpyStatic)


                Case transFilePipeEnum.transFilePipeEnthalpyStag
                    Dim EnthalpyStatic As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.EnthalpyStatic)
                    Dim Velocity As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)
                    If EnthalpyStatic > GetSpecialOutputFlags(0, True) Then
                        ' Adds a kinetic term, velocity squared times a fixed scale factor, to the
                        ' static enthalpy.
                        Value = EnthalpyStatic + 1.997056415669279E-05 * (Velocity ^ 2)
                    Else
                        Value = EnthalpyStatic
                    End If


                Case transFilePipeEnum.transFilePipeMassFlow
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MassFlow)


                Case transFilePipeEnum.transFilePipeMassFlowIntegrated
                    ' Flow over one sampled interval: mass flow times DeltaTime times Frequency,
                    ' which is the time between two sampled points.
                    flux = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MassFlow) * DeltaTime * Frequency
                    'for first and last point, integrate over half the points
                    If nPoint = 1 Or nPoint = NumPoints Then
                        flux = flux / 2.0F
                    End If
                    ' TotalFlow is the caller's running total, so each point returns the
                    ' cumulative amount. With a steady flow of 2 and a 0.1 interval over 3 points,
                    ' the half-weighted ends give 0.1, 0.3 and 0.4, the trapezoidal rule.
                    TotalFlow = TotalFlow + flux

                    Value = TotalFlow


                Case transFilePipeEnum.transFilePipeVelocity
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)


                Case transFilePipeEnum.transFilePipeVolFlow
                    Dim Velocity As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)
                    If Velocity > GetSpecialOutputFlags(0, True) Then
                        ' Volumetric flow is velocity times the pipe's input flow area.
                        Value = Velocity * GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)
                    Else
                        Value = Velocity
                    End If


                Case transFilePipeEnum.transFilePipeVolFlowIntegrated
                    ' Same half-weighted accumulation as the integrated mass flow, with velocity
                    ' times area in place of mass flow.
                    flux = (DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity) * GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)) * DeltaTime * Frequency
                    If nPoint = 1 Or nPoint = NumPoints Then
                        flux = flux / 2.0F
                    End If
                    TotalFlow = TotalFlow + flux
                    Value = TotalFlow


                Case transFilePipeEnum.transFilePipeMachNumber
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MachNumber)


                Case transFilePipeEnum.transFilePipeDensity
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DensityStatic)


                Case transFilePipeEnum.transFilePipeDensityStag
                    Dim Density As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
                    Gamma = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Gamma)
                    MachNum = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MachNumber)
                    If Density > GetSpecialOutputFlags(0, True) Then
                        ' Isentropic stagnation density rho0 = rho(1 + (gamma-1)/2
                        ' M^2)^(1/(gamma-1)). With gamma 1.4 and Mach 0.5 that is rho times
                        ' 1.05^2.5, about 1.13 rho.
                        Value = Density * ((1.0F + ((Gamma - 1) * (MachNum ^ 2)) / 2) ^ (1 / (Gamma - 1)))
                    Else
                        Value = Density
                    End If


                Case transFilePipeEnum.transFilePipeReynoldsNum
                    Dim MassFlow As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.MassFlow)
                    Dim Density As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
                    Dim Velocity As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)
                    Dim ViscD As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DynamicViscosity)
                    If MassFlow > GetSpecialOutputFlags(0, True) Then
                        ' Reynolds number rho V D / mu, with the diameter taken from mass flow =
                        ' rho V pi D^2 / 4. This reduces to 2/mu times sqrt(rho V mdot / pi), and
                        ' the threshold test is on mass flow rather than velocity.
                        Value = 2 / ViscD * Sqrt(Density * Velocity * MassFlow / 3.1415927)
                    Else
                        Value = MassFlow
                    End If

                Case transFilePipeEnum.transFilePipeSonicVelocity
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic)


                Case transFilePipeEnum.transFilePipeBeta
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Beta)


                Case transFilePipeEnum.transFilePipeGamma
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Gamma)


                Case transFilePipeEnum.transFilePipeSpecHeat
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.SpecificHeat)

                Case transFilePipeEnum.transFilePipeElevation '-- added 3/22/2012
                    ' Elevation comes from the pipe geometry and does not use the dictionary.
                    Value = GetPipeZSecElev(FilePipeIndex, nSection)


                ' Takes the sections as evenly spaced: 100 ft over 4 sections gives 75 ft at
                ' section 3.
                Case transFilePipeEnum.transFilePipeCumLength
                    'Value = Add up all lengths for comp sections from node 1 to current node (cumulative length to that point)
                    Value = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputLenTotFeet, 0) * nSection / PipeNumComputeSec(FilePipeIndex)


                Case transFilePipeEnum.transFilePipeDynamicViscosity
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DynamicViscosity)

                Case transFilePipeEnum.transFilePipeTemperatureSaturation
                    Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.SaturationTemperature)

                Case transFilePipeEnum.transFilePipeTemperatureSuperheat
                    Dim ActTemp As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.TemperatureStatic)
                    Dim TSat As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.SaturationTemperature)

                    If ActTemp > GetSpecialOutputFlags(0, True) Then
                        ' Superheat is actual minus saturation temperature, so a negative result
                        ' means the fluid is below saturation.
                        Value = ActTemp - TSat
                    Else
                        Value = ActTemp
                    End If

                Case GlobalDeclarations.transFilePipeEnum.transFilePipeMassFluidStation
                    Dim Density As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
                    Dim PipeInputAreaValue As Single = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)
                    ' Uses the same half-link weighting at the end stations as the total-mass
                    ' branch of GetRangePipeXStreamValues, so station masses add up to that total
                    ' for the same densities.
                    Dim LinkLength As Single = (GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputLenTotFeet, 0) / PipeNumComputeSec(FilePipeIndex))
                    If (nSection = 0) OrElse (nSection = PipeNumComputeSec(FilePipeIndex)) Then
                        LinkLength = LinkLength / 2.0F
                    End If
                    Value = (Density * PipeInputAreaValue) * LinkLength 'Value is in Mass (lbm)


                Case Else
                    'invalid param for this object

            End Select
        Catch ex As Exception

            ' The error is only written to debug output; the function still returns whatever Value
            ' held, 0 if the failure came before it was set.
            System.Diagnostics.Debug.WriteLine("Calculation Error: " + Param.ToString)

        End Try
        Return Value

    End Function

    ''' <summary>
    ''' Adds one basic value for a pipe record to DerivationParameterValues. Stored values are read
    ''' at a fixed offset from PipeStartingRecord, while MachNumber and MassFlow are computed from
    ''' entries already in the dictionary. The Add at the end throws if Param is already present, so
    ''' each key can be loaded only once per dictionary.
    ''' </summary>
    Private Sub LoadPipeOutputDerivationParamValueTransient_XStream(ByVal Param As PipeOutputParamTransient_Derivations_XStream, ByRef DerivationParameterValues As Dictionary(Of PipeOutputParamTransient_Derivations_XStream, Single), ByVal PipeStartingRecord As Long, ByVal FilePipeIndex As Integer)

        Dim Value As Single
        Select Case Param
            Case PipeOutputParamTransient_Derivations_XStream.PressureStatic
                ' Record layout from the start record: 0 static pressure, 1 temperature, 2
                ' enthalpy, 3 velocity, 4 density, 5 sonic velocity, 6 Beta, 7 gamma, 8 specific
                ' heat, 9 dynamic viscosity, 10 saturation temperature.
                ReadRecord(PipeStartingRecord + 0, Value)
            Case PipeOutputParamTransient_Derivations_XStream.TemperatureStatic
                ReadRecord(PipeStartingRecord + 1, Value)
            Case PipeOutputParamTransient_Derivations_XStream.EnthalpyStatic
                ReadRecord(PipeStartingRecord + 2, Value)
            Case PipeOutputParamTransient_Derivations_XStream.Velocity
                ReadRecord(PipeStartingRecord + 3, Value)
            Case PipeOutputParamTransient_Derivations_XStream.DensityStatic
                ReadRecord(PipeStartingRecord + 4, Value)
            Case PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic
                ReadRecord(PipeStartingRecord + 5, Value)
            Case PipeOutputParamTransient_Derivations_XStream.Beta
                ReadRecord(PipeStartingRecord + 6, Value)
            Case PipeOutputParamTransient_Derivations_XStream.Gamma
                ReadRecord(PipeStartingRecord + 7, Value)
            Case PipeOutputParamTransient_Derivations_XStream.SpecificHeat
                ReadRecord(PipeStartingRecord + 8, Value)
            Case PipeOutputParamTransient_Derivations_XStream.MachNumber
                'calculate
                If DerivationParameterValues.ContainsKey(PipeOutputParamTransient_Derivations_XStream.Velocity) = False Or DerivationParameterValues.ContainsKey(PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic) = False Then
                    ' A missing input still adds MachNumber with 0, so later lookups succeed but
                    ' see 0 instead of failing.
                    System.Diagnostics.Debug.WriteLine("Static Velocity or Sonic Velocity not found. They are both required to calculate Mach Number.")
                    Value = 0
                Else
                    Dim Velocity As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)
                    If Velocity > GetSpecialOutputFlags(0, True) Then
                        ' Mach number is velocity over sonic velocity, e.g. 300 / 1200 = 0.25.
                        Value = Velocity / DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic)
                    Else
                        Value = Velocity
                    End If
                End If
            Case PipeOutputParamTransient_Derivations_XStream.MassFlow
                'calculate
                If DerivationParameterValues.ContainsKey(PipeOutputParamTransient_Derivations_XStream.Velocity) = False Or DerivationParameterValues.ContainsKey(PipeOutputParamTransient_Derivations_XStream.DensityStatic) = False Then
                    ' As with Mach number, a missing input still adds MassFlow with 0 rather than
                    ' failing.
                    System.Diagnostics.Debug.WriteLine("Static Velocity or Static Density not found. They are both required to calculate Mass Flow.")
                    Value = 0
                Else
                    Dim Velocity As Single = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.Velocity)
                    If Velocity > GetSpecialOutputFlags(0, True) Then
                        ' Mass flow is density times velocity times the pipe's input flow area,
                        ' e.g. 0.05 x 20 x 2 = 2.0.
                        Value = DerivationParameterValues(PipeOutputParamTransient_Derivations_XStream.DensityStatic) * Velocity * GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)
                    Else
                        Value = Velocity
                    End If
                End If
            Case PipeOutputParamTransient_Derivations_XStream.DynamicViscosity
                ReadRecord(PipeStartingRecord + 9, Value)
            Case PipeOutputParamTransient_Derivations_XStream.SaturationTemperature
                ReadRecord(PipeStartingRecord + 10, Value)
        End Select
        ' Any Param not matched above still gets an entry, with Value left at 0.
        DerivationParameterValues.Add(Param, Value)

    End Sub

End Class
