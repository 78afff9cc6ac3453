' Reads junction results from the class's open transient output file into Single arrays with one
' entry per sampled time step, starting at index 1. GetRangeJunctionXStreamValues turns a time or
' step window into start and end steps, sizes the output arrays, and picks a units factor. It then
' either hands inlet/outlet quantities to GetRangeJctXStreamValuesFromPipes, or reads each step's
' record through GetTransWHRecord and converts the raw value. It relies on shared class state set
' up elsewhere: FileIsOpen, OutFileNum, ASCIIFile, Frequency, NumTimeSteps, DeltaTime, StartTime
' and FileVersion. GetListOfDerivationParamsNeeded maps a pipe output parameter to the derived
' quantities it depends on. GetRangeJunctionWHValues has an empty body.
Partial Friend Class TransientOutputFile

#Region " External Functions (Friend) Used for retrieving Data from Transient Output File "

    ''' <summary>
    ''' Builds the list of derived quantities a pipe output parameter needs. Parameters with no
    ''' matching Case get an empty list. The list can hold several entries, and their order follows
    ''' the Add calls.
    ''' </summary>
    Private Function GetListOfDerivationParamsNeeded(ByVal Param As GlobalDeclarations.transFilePipeEnum) As List(Of PipeOutputParamTransient_Derivations_XStream)
        Dim DerivationsNeeded As New List(Of PipeOutputParamTransient_Derivations_XStream)

        Select Case Param
            Case GlobalDeclarations.transFilePipeEnum.transFilePipePressureStatic
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.PressureStatic)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipePressureStag
                ' Each stagnation variant lists its static quantity and Gamma, then recurses once
                ' to append the Mach number list. PressureStag therefore yields PressureStatic,
                ' Gamma, Velocity, SonicVelocityStatic, MachNumber, with no duplicates.
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.PressureStatic, PipeOutputParamTransient_Derivations_XStream.Gamma}))
                DerivationsNeeded.AddRange(GetListOfDerivationParamsNeeded(GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeTemperature
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.TemperatureStatic)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeTemperatureStag
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.TemperatureStatic, PipeOutputParamTransient_Derivations_XStream.Gamma}))
                DerivationsNeeded.AddRange(GetListOfDerivationParamsNeeded(GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeEnthalpy
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.EnthalpyStatic)

            Case GlobalDeclarations.transFilePipeEnum.transFilePipeEnthalpyStag
                ' Stagnation enthalpy needs only static enthalpy and Velocity. Unlike the other
                ' stagnation cases, it does not pull in the Mach number chain.
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.EnthalpyStatic, PipeOutputParamTransient_Derivations_XStream.Velocity}))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeMassFlow, GlobalDeclarations.transFilePipeEnum.transFilePipeMassFlowIntegrated
                ' Both mass flow and integrated mass flow need density and velocity ahead of
                ' MassFlow itself.
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.DensityStatic, PipeOutputParamTransient_Derivations_XStream.Velocity}))

                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.MassFlow)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeVolFlow, GlobalDeclarations.transFilePipeEnum.transFilePipeVelocity, GlobalDeclarations.transFilePipeEnum.transFilePipeVolFlowIntegrated
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.Velocity)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.Velocity, PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic}))
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.MachNumber)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeDensity
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeDensityStag
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.DensityStatic, PipeOutputParamTransient_Derivations_XStream.Gamma}))
                DerivationsNeeded.AddRange(GetListOfDerivationParamsNeeded(GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeReynoldsNum
                ' Reynolds number lists MassFlow directly rather than recursing through the mass
                ' flow Case, so this list must be kept in step with that Case by hand.
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.DensityStatic, PipeOutputParamTransient_Derivations_XStream.Velocity, PipeOutputParamTransient_Derivations_XStream.MassFlow, PipeOutputParamTransient_Derivations_XStream.DynamicViscosity}))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeSonicVelocity
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.SonicVelocityStatic)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeBeta
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.Beta)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeGamma
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.Gamma)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeSpecHeat
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.SpecificHeat)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeDynamicViscosity
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.DynamicViscosity)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeTemperatureSaturation
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.SaturationTemperature)
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeTemperatureSuperheat
                DerivationsNeeded.AddRange(New List(Of PipeOutputParamTransient_Derivations_XStream)({PipeOutputParamTransient_Derivations_XStream.SaturationTemperature, PipeOutputParamTransient_Derivations_XStream.TemperatureStatic}))
            Case GlobalDeclarations.transFilePipeEnum.transFilePipeMassFluidStation
                DerivationsNeeded.Add(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
        End Select

        ' The caller receives a new list on every call, so it may modify the result without
        ' affecting later calls.
        Return DerivationsNeeded
    End Function

    ''' <summary>
    ''' The body is empty. Every ByRef argument, including NumPoints, RangeValues, RangeX, maxValue
    ''' and minValue, comes back exactly as the caller passed it.
    ''' </summary>
    Friend Sub GetRangeJunctionWHValues(ByVal Param As GlobalDeclarations.transJctOutEnum, ByVal JctTag As Integer, ByRef NumPoints As Long, _
                                       ByRef RangeValues() As Single, Optional ByVal timeStart As Single = 0.0!, Optional ByVal timeEnd As Single = -1.0!, _
                                       Optional ByVal timeStepStart As Long = -1, Optional ByVal timeStepEnd As Long = -1, _
                                       Optional ByVal Units As String = "None", Optional ByVal ReturnInBaseUnits As Boolean = False, _
                                       Optional ByRef ReturnXValues As Boolean = False, Optional ByRef RangeX() As Single = Nothing, _
                                       Optional ByVal GetOnlyMaxOrMinValue As Boolean = False, Optional ByVal MaxOrMin As GlobalDeclarations.MaxMinEnum = GlobalDeclarations.MaxMinEnum.MaxFlag, _
                                      Optional ByRef maxValue As Single = -1, Optional ByRef minValue As Single = -1)
        'Actually there no WH values for junctions. Those values were requested for the strip chart
    End Sub

    ''' <summary>
    ''' Fills RangeValues(1..NumPoints) with one junction parameter sampled every Frequency steps.
    ''' When ReturnXValues is set, it also fills RangeX with the matching times. If the file is
    ''' closed or the window is empty, it returns early and leaves every ByRef argument untouched.
    ''' </summary>
    Friend Sub GetRangeJunctionXStreamValues(ByVal Param As GlobalDeclarations.transJctOutEnum, ByVal JctTag As Integer, ByRef NumPoints As Long, _
                                       ByRef RangeValues() As Single, Optional ByVal timeStart As Single = 0.0!, Optional ByVal timeEnd As Single = -1.0!, _
                                       Optional ByVal timeStepStart As Long = -1, Optional ByVal timeStepEnd As Long = -1, _
                                       Optional ByVal Units As String = "None", Optional ByVal ReturnInBaseUnits As Boolean = False, _
                                       Optional ByRef ReturnXValues As Boolean = False, Optional ByRef RangeX() As Single = Nothing)
        Dim ii As Long
        Dim JctIndex As Integer
        Dim TimeStep As Long
        Dim rtn As Long
        Dim Value As Single
        Dim ValueNotInFile As Boolean = False
        Dim s1 As String
        Dim UnitsFactor As Single

        If Not FileIsOpen Then Exit Sub

        ' JctIndex locates this junction's slot in each record. It is also used further down to
        ' find the upstream pipe and the pump input data.
        JctIndex = GetObjIndexFromTag(GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctTag, 0)
        Dim startTimeStep, EndTimeStep As Long
        startTimeStep = timeStepStart
        ' A negative step argument means the caller supplied a time instead, so the nearest
        ' recorded step to timeStart is used.
        If startTimeStep < 0 Then startTimeStep = GetNearestTimeStepInFile(timeStart)
        EndTimeStep = timeStepEnd
        ' The end step is clipped to NumTimeSteps before the negative check. The default of -1
        ' therefore still falls through to the time lookup for timeEnd.
        If EndTimeStep > NumTimeSteps Then EndTimeStep = NumTimeSteps
        If EndTimeStep < 0 Then EndTimeStep = GetNearestTimeStepInFile(timeEnd)
        ' A start step after the end step gives nothing to read, so the sub exits without resizing
        ' any array.
        If startTimeStep > EndTimeStep Then Exit Sub

        'Load returned values
        NumPoints = CommonNumbers.NearLong((EndTimeStep - startTimeStep) / Frequency + 1, False)
        ' The arrays are dimensioned 0..NumPoints, and the loop fills only 1..NumPoints. For
        ' example, steps 0 to 100 with Frequency 10 give NumPoints = 11.
        ReDim RangeValues(NumPoints)
        If ReturnXValues Then
            ReDim RangeX(NumPoints)
        End If

        'get units factor.
        If ReturnInBaseUnits Then
            ' With base units, each raw value is stored unscaled.
            UnitsFactor = 1.0
        Else
            Select Case Param
                Case GlobalDeclarations.transJctOutEnum.transJctOutAllPStaticIn, GlobalDeclarations.transJctOutEnum.transJctOutAllPStaticOut, GlobalDeclarations.transJctOutEnum.transJctOutAllPStagIn, GlobalDeclarations.transJctOutEnum.transJctOutAllPStagOut
                    If Units_Mod.IsPressAbsolute(Units) Then
                        ' For absolute pressure units, converting 1 psia gives a multiplier that
                        ' is then applied to every value.
                        UnitsFactor = Units_Mod.ConvertPressure(1.0!, "psia", Units, -1.0!)
                    Else
                        ' For gauge or other non-absolute pressure units, no single multiplier is
                        ' taken. The -1 tells later code to convert each value one at a time.
                        UnitsFactor = -1.0
                    End If
                Case Else
                    ' For any other parameter, the factor is what ConvertValue returns for 1.0. If
                    ' that is not positive, each value is converted individually at the end of the
                    ' loop instead.
                    UnitsFactor = Units_Mod.ConvertValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, 1.0!, Units, "None", -1)
            End Select
        End If

        'These parameters are taken from the connecting pipes
        Select Case Param
            ' Inlet/outlet flows, pressures, velocities and temperatures, plus the total pressure
            ' rises, come from the connecting pipes. The precomputed UnitsFactor and the start
            ' step are passed along, and the sub then exits without entering the record loop
            ' below.
            Case GlobalDeclarations.transJctOutEnum.transJctOutPumpDPTotal, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllDPTotal, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllMdotIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllMdotOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllVolFlowIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllVolFlowOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllPStaticIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllPStaticOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllPStagIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllPStagOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllVelocityIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllVelocityOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllTStaticIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllTStaticOut, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllTStagIn, _
                    GlobalDeclarations.transJctOutEnum.transJctOutAllTStagOut
                If ReturnXValues Then
                    GetRangeJctXStreamValuesFromPipes(Param, JctTag, NumPoints, RangeValues, startTimeStep, UnitsFactor, Units, ReturnInBaseUnits, ReturnXValues, RangeX)
                Else
                    ' When X values are not wanted, RangeX is passed as Nothing so the pipe
                    ' routine does not see the caller's array.
                    GetRangeJctXStreamValuesFromPipes(Param, JctTag, NumPoints, RangeValues, startTimeStep, UnitsFactor, Units, ReturnInBaseUnits, False, Nothing)
                End If
                Exit Sub
        End Select

        Select Case Param
            Case GlobalDeclarations.transJctOutEnum.transJctOutCompressorDPTotal, _
                    GlobalDeclarations.transJctOutEnum.transJctOutCompressorDPFriction, _
                    GlobalDeclarations.transJctOutEnum.transJctOutCompressorDH
                ' Compressor pressure and enthalpy changes are absent from files older than
                ' version 10, so these values are reported as zero.
                If FileVersion < 10 Then
                    ValueNotInFile = True
                End If
            Case GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankTotalVolume
                ' Finite tank total volume is absent from files older than version 14, so those
                ' files also give zeros.
                If FileVersion < 14 Then
                    ValueNotInFile = True
                End If
        End Select

        ' Each iteration produces one sample. Even when the value is not in the file, the zero
        ' still passes through the units handling at the bottom of the loop.
        For ii = 1 To NumPoints

            If ValueNotInFile Then
                'This is necessary until the strip charts can handle parameters that
                'pre-v10 didn't record.
                Value = 0
            Else

                ' Samples are spaced Frequency steps apart from the start step. For example, with
                ' start 5 and Frequency 10, ii = 3 reads step 25.
                TimeStep = ((ii - 1) * Frequency) + startTimeStep

                'Get trans output file record of interest
                rtn = GetTransWHRecord(0, 0, JctIndex, TimeStep, -1, False)

                If ReturnXValues Then
                    ' The time of a step is its step number multiplied by DeltaTime, plus the
                    ' file's StartTime.
                    RangeX(ii) = ((TimeStep * DeltaTime) + StartTime)
                End If

                'position to recorded variable array is returned by GetTransWHRecord
                'Add offset to position in buffer
                Select Case Param
                    ' Some parameters are stored after the junction's first value. These Cases add
                    ' a slot offset of 1 to 4 to the position GetTransWHRecord returned. A
                    ' parameter with no Case here is read at offset 0.
                    Case GlobalDeclarations.transJctOutEnum.transJctOutValvePctOpen, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValvePctOpen, _
                            GlobalDeclarations.transJctOutEnum.transJctOutPumpPower, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankTemperatureStag
                        rtn += 1
                    Case GlobalDeclarations.transJctOutEnum.transJctOutPumpTorqueMotor, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankMass, _
                            GlobalDeclarations.transJctOutEnum.transJctOutValveXt, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValveXT
                        rtn += 2
                    Case GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankEnergy
                        rtn += 3
                    Case GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankTotalVolume
                        rtn += 4

                End Select

                'Get parameter value
                If ASCIIFile Then
                    ' ASCII files store one value per line. The reader seeks to the position and
                    ' parses that line.
                    Seek(OutFileNum, rtn)
                    s1 = LineInput(OutFileNum)
                    Value = CommonNumbers.CSingle(s1, False, False)
                Else
                    ' Binary files store each slot as a Single, read directly at the computed
                    ' position.
                    FileGet(OutFileNum, Value, rtn)
                End If

                'Code cleanliness : Converting values to what we want at the end
                Select Case Param
                    ' For these parameters, no Case body runs, so the value read from the file is
                    ' stored as it is.
                    Case GlobalDeclarations.transJctOutEnum.transJctOutPumpSpeed, _
                            GlobalDeclarations.transJctOutEnum.transJctOutSprayOutVolFlow, _
                            GlobalDeclarations.transJctOutEnum.transJctOutValveCv, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValveCv, _
                            GlobalDeclarations.transJctOutEnum.transJctOutCheckValveCv, _
                            GlobalDeclarations.transJctOutEnum.transJctOutReliefValveCv, _
                            GlobalDeclarations.transJctOutEnum.transJctOutValvePctOpen, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValvePctOpen, _
                            GlobalDeclarations.transJctOutEnum.transJctOutPumpPower, _
                            GlobalDeclarations.transJctOutEnum.transJctOutPumpTorqueMotor, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankPressureStag, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankTemperatureStag, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankMass, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankEnergy, _
                            GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankTotalVolume, _
                            GlobalDeclarations.transJctOutEnum.transJctOutValveXt, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValveXT
                    Case GlobalDeclarations.transJctOutEnum.transJctOutValveKv_Metric, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValveKv_Metric, _
                            GlobalDeclarations.transJctOutEnum.transJctOutCheckValveKv_Metric, _
                            GlobalDeclarations.transJctOutEnum.transJctOutReliefValveKv_Metric
                        ' Kv values are stored as Cv and converted here.
                        Value = Units_Mod.Cv_To_Kv(Value)
                    Case GlobalDeclarations.transJctOutEnum.transJctOutValveK, _
                            GlobalDeclarations.transJctOutEnum.transJctOutControlValveK, _
                            GlobalDeclarations.transJctOutEnum.transJctOutCheckValveK, _
                            GlobalDeclarations.transJctOutEnum.transJctOutReliefValveK ' Convert Cv to loss coefficient K
                        ' The loss coefficient is based on the flow area of the upstream pipe,
                        ' found through the junction's first connected pipe tag.
                        Dim JctUpPipeTag As Integer = GetJctUpOrDownPipeTag(JctIndex, 1)
                        Dim JctUpPipeIndex As Integer = GetObjIndexFromTag(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, JctUpPipeTag, 0)
                        ' K grows with the square of the upstream pipe area and falls with the
                        ' square of the stored Cv.
                        Value = 29926318.226984765 * PipeInputData(JctUpPipeIndex).Area ^ 2 / Value ^ 2 ' Kmetric = Kenglish
                    Case GlobalDeclarations.transJctOutEnum.transJctOutPumpTorqueHydraulic
                        Dim WS As Single
                        If ASCIIFile Then
                            ' Hydraulic torque combines the value at the record position with the
                            ' value in the next slot, read the same way for ASCII or binary files.
                            Seek(OutFileNum, rtn + 1)
                            s1 = LineInput(OutFileNum)
                            WS = CommonNumbers.CSingle(s1, False, False)
                        Else
                            FileGet(OutFileNum, WS, rtn + 1)
                        End If
                        ' The pump's rated speed is taken from the junction's input data, not from
                        ' the file.
                        Dim pumpSpeed! = GetJctSpecInputData(JctIndex, jctspecinputdataEnum.jctspecdatainputPumpRatedSpeed)
                        If Value <> 0.0 Then
                            ' Multiplying by 2π/60 turns rpm into rad/s. For example, WS = 1000,
                            ' Value = 0.5 and speed 1800 give 1000 / (0.5 × 1800 × 0.10472) ≈
                            ' 10.61.
                            Value = WS / (Value * pumpSpeed * 2 * 3.1415927 / 60.0)
                        Else
                            ' A zero stored value would divide by zero, so the torque is reported
                            ' as 0 instead.
                            Value = 0.0
                        End If
                    Case GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankDensity
                        Dim temperature As Single
                        If ASCIIFile Then
                            Seek(OutFileNum, rtn + 1)
                            s1 = LineInput(OutFileNum)
                            temperature = CommonNumbers.CSingle(s1, False, False)
                        Else
                            ' Finite tank density is not stored directly. The temperature in the
                            ' next slot and the value at the record position are passed to the
                            ' fluid property routine.
                            FileGet(OutFileNum, temperature, rtn + 1)
                        End If
                        ' The third argument, -1, is passed as given to XStream_Density_Static.
                        Value = SolverGasTransFluidProperties.XStream_Density_Static(Value, temperature, -1)
                    Case GlobalDeclarations.transJctOutEnum.transJctOutFiniteTankEnthalpy
                        Dim temperature As Single
                        If ASCIIFile Then
                            Seek(OutFileNum, rtn + 1)
                            s1 = LineInput(OutFileNum)
                            temperature = CommonNumbers.CSingle(s1, False, False)
                        Else
                            ' Finite tank enthalpy reads the same next-slot temperature as
                            ' density, but passes it as the third argument of the enthalpy
                            ' routine.
                            FileGet(OutFileNum, temperature, rtn + 1)
                        End If
                        Value = SolverGasTransFluidProperties.XStream_Enthalpy_Static(Value, -1, temperature)
                End Select
            End If

            'Save value in ValueArray
            If UnitsFactor > 0.0 Then
                ' A positive factor means a plain multiplier applies. This covers base units
                ' (1.0), absolute pressure, and any positive result from ConvertValue.
                RangeValues(ii) = Value * UnitsFactor
            Else
                ' With a factor of zero or less, each value goes through ConvertValue one at a
                ' time. This is the path for non-absolute pressure units.
                RangeValues(ii) = Units_Mod.ConvertValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, Value, Units, "None", -1)
            End If

        Next ii


    End Sub

#End Region

End Class
