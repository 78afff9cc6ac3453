Option Strict Off
Option Explicit On

Partial Friend Class TransientOutputFile


    'Multiple search nodes in the transient output - integrated mass flows
    Friend Sub UpdateTankOutput(ByRef CurrentTimeStep As Integer)
        'NOTES: Does not need to change when model changes

        If EXE_Mode Then
            ' Write errors are ignored only when running in EXE_Mode. Otherwise they raise.
            On Error Resume Next
        End If

        If FileIsOpen = False Then
            Return
        End If

        If XTSEnabled = False Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            Return
        End If

        ' With forward differencing nothing is written for tanks here.
        If ComponentData.TransientControl.DifferenceMethod = DiffMethodType.DiffForward Then
            'No backward difference terms are stored
            Return
        End If
        If ComponentData.NumberOfComponentTypes(ComponentTypeIndex.Tank) = 0 Then Exit Sub
        Dim DefaultNext As Integer
        Dim J As Integer
        Dim StartRec As Long

        ' The current write position is saved so the sequential output stream resumes from it
        ' after the tank block is written at its own record.
        DefaultNext = CInt(Seek(OutFileNum))
        If NumTanksInFile > 0 Then
            ' Index 0 of TankArray is not written. Tanks occupy indices 1 to NumTanksInFile.
            Dim TankArray(NumTanksInFile) As Double
            Dim J_Param As Integer
            'Get a pointer to the first tank entry in the file
            StartRec = GetRecord(TransObjTypeEnum.TransObjTypeTank, 1, -1, CurrentTimeStep, 0)
            Seek(OutFileNum, StartRec)
            ' All 16 tank summary parameters are checked, but only those with a record order are
            ' written.
            For J_Param = 1 To 16
                With ComponentData.TankSumOutputParams(J_Param)
                    ' A record order of 0 means the parameter is not in the file. Positive values
                    ' are one based, hence the minus 1 when indexing the zero-based display order.
                    If TankParamRecOrder(J_Param) > 0 Then
                        GetTankSumOutputVars(CommonNumbers.CInteger(NumTanksInFile, False), TankObjIndex, TankArray, J_Param, _
                                    ComponentData.OutputData.DisplayOrderTankSum(TankParamRecOrder(J_Param) - 1).OutputDisplayUnits, _
                                    0, False, -1, False)
                        For J = 1 To NumTanksInFile
                            If ASCIIFile = False Then
                                ' Values are stored as Single whether written binary or as text.
                                FilePut(OutFileNum, CType(TankArray(J), Single))
                            Else
                                PrintLine(OutFileNum, CType(TankArray(J), Single))
                            End If
                        Next J
                    End If
                End With
            Next J_Param
        End If
        'Set back to the position before writing the array
        Seek(OutFileNum, DefaultNext)
    End Sub

    Friend Function GetPAmbientTransValue(ByRef LocalElevation As Single) As Single
        Select Case PAmbientVariation
            Case 0
                GetPAmbientTransValue = PAmbient
            Case 1
                ' At or above zero elevation no head is added.
                If LocalElevation >= 0 Then
                    GetPAmbientTransValue = PAmbient
                Else
                    ' Below zero elevation the liquid head above the point is added to PAmbient.
                    ' With elevation -10 and SubZeroDensity 62.4 this adds 10 * 62.4 * 32.17404 *
                    ' 0.00021584 = 4.333.
                    GetPAmbientTransValue = CSng(-LocalElevation * SubZeroDensity * 32.17404 * 0.0002158399718807119)
                    GetPAmbientTransValue = GetPAmbientTransValue + PAmbient
                End If
            Case 2
                'Interpolate from computation table
                GetPAmbientTransValue = PAmbientTable.GetInterpolatedValueSolverUnits(LocalElevation, 1, True, 0, False, False, True)
        End Select
    End Function

    Private Function GetPipeSectionIndex(ByRef FilePipeIndex As Integer, ByRef nSec As Long) As Long
        Dim TransWHSectionType As Integer
        TransWHSectionType = PipeTransWHOutType(FilePipeIndex)

        Select Case TransWHSectionType
            Case 0  'All sections
                GetPipeSectionIndex = nSec
            Case 4 'Special case where no sections are output
                ' Multiplied below, this becomes the negative record width.
                GetPipeSectionIndex = -1
            Case 1  'Inlet and outlet only
                ' Any section other than 0 maps to the outlet slot 1.
                If nSec = 0 Then
                    GetPipeSectionIndex = 0
                Else
                    GetPipeSectionIndex = 1
                End If
            Case 2  'Outlet only
                GetPipeSectionIndex = 0
            Case 3  '1 more than outlet only, or last section
                GetPipeSectionIndex = 0
            Case 5  'Multiple search nodes - user selected up to 5 nodes per pipe
                'Find which node is requested
                Dim J As Integer
                ' Columns 1 to 5 of PipeSecNums hold the selected nodes, and the slot is the
                ' column minus 1. If nSec matches no column, the slot stays 0.
                For J = 1 To 5
                    If PipeSecNums(FilePipeIndex, J) = nSec Then
                        'Due to multiple search nodes occurring for only 1 object type - pipe,
                        'Must define a new object number offset for pipes based on local file information
                        GetPipeSectionIndex = J - 1
                        Exit For
                    End If
                Next J
        End Select

        ' The result is a record offset, not a slot number. Each output section occupies the fixed
        ' parameters plus this pipe's radial temperatures. With 3 radial temps, slot 2 gives 2 *
        ' (12 + 3) = 30 records.
        Dim LocalObjNum As Long = NUM_PIPE_TRANSOUT_XSTREAM + PipeNumRadialTemps(FilePipeIndex)
        GetPipeSectionIndex = GetPipeSectionIndex * LocalObjNum
    End Function

    Private Function GetIntegratedXStreamVolFlow(ByRef FilePipeIndex As Integer, ByRef nSection As Long, _
                                                Optional ByRef EndTime As Single = -1, Optional ByRef EndTimeStep As Long = -1) As Single
        Dim LastTimeStep As Long = EndTimeStep
        Dim ThisTimeStep, ThisRec As Long
        Dim varSum As Single
        'For use with new derivation calculation method - USE DICTIONARY
        Dim outputParamDerivationsNeeded As List(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream)
        Dim paramValueDict As Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
        Dim singleValVolFlow As Single, singleValDens As Single

        If LastTimeStep < 0 Then
            LastTimeStep = GetNearestTimeStepInFile(EndTime)
        End If
        ' When the end step resolves to 0 or less, the block is skipped and the function returns
        ' its default of 0.
        If LastTimeStep > 0 Then
            varSum = 0

            For ThisTimeStep = 0 To LastTimeStep Step Frequency
                ThisRec = GetTransWHRecord(FilePipeIndex, nSection, 0, ThisTimeStep, -1, False)
                'Load the derivation of values needed
                outputParamDerivationsNeeded = GetListOfDerivationParamsNeeded(transFilePipeEnum.transFilePipeMassFlow)
                paramValueDict = New Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
                For Each derivedParam As CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream In outputParamDerivationsNeeded
                    'Load the values into the derivation dictionary
                    LoadPipeOutputDerivationParamValueTransient_XStream(derivedParam, paramValueDict, ThisRec, FilePipeIndex)
                Next derivedParam
                'Use the results from the derivation to get the outgoing value(s)
                singleValDens = paramValueDict(PipeOutputParamTransient_Derivations_XStream.DensityStatic)
                singleValVolFlow = paramValueDict(PipeOutputParamTransient_Derivations_XStream.MassFlow)
                ' The end-point half weight only applies when ThisTimeStep lands exactly on step 0
                ' or LastTimeStep.
                If ThisTimeStep = 0 Or ThisTimeStep = LastTimeStep Then
                    ' Volume flow is taken as mass flow divided by static density at each sample,
                    ' before the trapezoidal sum.
                    varSum = varSum + singleValVolFlow / singleValDens / 2
                Else
                    varSum = varSum + singleValVolFlow / singleValDens
                End If
            Next ThisTimeStep

            ' Trapezoidal rule over samples taken every Frequency steps. The two end samples are
            ' weighted by half and the sum is scaled by the sample spacing DeltaTime * Frequency.
            ' With Frequency 2 and DeltaTime 0.01 up to step 4, samples a, b, c give (a/2 + b +
            ' c/2) * 0.02.
            GetIntegratedXStreamVolFlow = varSum * DeltaTime * Frequency
        End If

    End Function

    Private Function GetIntegratedXStreamMassFlow(ByRef FilePipeIndex As Integer, ByRef nSection As Long, _
                                                Optional ByRef EndTime As Single = -1, Optional ByRef EndTimeStep As Long = -1) As Single
        Dim LastTimeStep As Long = EndTimeStep
        Dim ThisTimeStep, ThisRec As Long
        Dim varSum As Single
        'For use with new derivation calculation method - USE DICTIONARY
        Dim outputParamDerivationsNeeded As List(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream)
        Dim paramValueDict As Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
        Dim singleVal1 As Single

        If LastTimeStep < 0 Then
            LastTimeStep = GetNearestTimeStepInFile(EndTime)
        End If
        If LastTimeStep > 0 Then
            varSum = 0

            For ThisTimeStep = 0 To LastTimeStep Step Frequency
                ThisRec = GetTransWHRecord(FilePipeIndex, nSection, 0, ThisTimeStep, -1, False)
                'Load the derivation of values needed
                outputParamDerivationsNeeded = GetListOfDerivationParamsNeeded(transFilePipeEnum.transFilePipeMassFlow)
                paramValueDict = New Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
                For Each derivedParam As CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream In outputParamDerivationsNeeded
                    'Load the values into the derivation dictionary
                    LoadPipeOutputDerivationParamValueTransient_XStream(derivedParam, paramValueDict, ThisRec, FilePipeIndex)
                Next derivedParam
                'Use the results from the derivation to get the outgoing value(s)
                singleVal1 = paramValueDict(PipeOutputParamTransient_Derivations_XStream.MassFlow)
                If ThisTimeStep = 0 Or ThisTimeStep = LastTimeStep Then
                    varSum = varSum + singleVal1 / 2
                Else
                    varSum = varSum + singleVal1
                End If
            Next ThisTimeStep

            ' Same trapezoidal weighting and scaling as the volume flow integration, applied
            ' directly to the mass flow sample.
            GetIntegratedXStreamMassFlow = varSum * DeltaTime * Frequency
        End If
    End Function

    Private Function GetIntegratedMassFlowUp(ByRef FilePipeIndex As Integer, ByRef nSec As Long, _
                                        Optional ByRef EndTime As Single = -1, Optional ByRef EndTimeStep As Long = -1) As Single
        'Returns up-flow integrated mass flow
        'NOTES: Does not change when model changes
        Dim LastTimeStep As Long = EndTimeStep
        Dim ThisTimeStep, ThisRec As Long
        Dim VarValue As Single
        Dim varSum As Single

        If LastTimeStep < 0 Then
            LastTimeStep = GetNearestTimeStepInFile(EndTime)
        End If
        If LastTimeStep > 0 Then
            varSum = 0

            For ThisTimeStep = 0 To LastTimeStep Step Frequency
                ThisRec = GetTransWHRecord(FilePipeIndex, nSec, 0, ThisTimeStep, -1, False)
                ' Up-flow mass flow is read from the fourth slot of the section record, offset 3.
                FileGet(OutFileNum, VarValue, ThisRec + 3)
                If ThisTimeStep = 0 Or ThisTimeStep = LastTimeStep Then
                    varSum = varSum + VarValue / 2
                Else
                    varSum = varSum + VarValue
                End If
            Next ThisTimeStep

            GetIntegratedMassFlowUp = varSum * DeltaTime * Frequency
        End If

    End Function

    Private Function GetIntegratedMassFlowDown(ByRef FilePipeIndex As Integer, ByRef nSec As Long, _
                                            Optional ByRef EndTime As Single = -1, Optional ByRef EndTimeStep As Long = -1) As Single
        'Returns down-flow integrated mass flow
        'NOTES: Does not change when model changes

        Dim ThisTimeStep, ThisRec As Long
        Dim VarValue As Single
        Dim varSum As Single

        ' Without a cavitation model the down-flow integral is identical to the up-flow one, so it
        ' is delegated.
        If CavitationModelUsed = DynamicCavitationEnum.None Then
            GetIntegratedMassFlowDown = GetIntegratedMassFlowUp(FilePipeIndex, nSec, EndTime, EndTimeStep)
        Else
            Dim LastTimeStep As Long = EndTimeStep
            If LastTimeStep < 0 Then
                LastTimeStep = GetNearestTimeStepInFile(EndTime)
            End If

            If LastTimeStep > 0 Then
                varSum = 0

                For ThisTimeStep = 0 To LastTimeStep Step Frequency
                    ThisRec = GetTransWHRecord(FilePipeIndex, nSec, 0, ThisTimeStep, -1, False)
                    ' With cavitation, down-flow mass flow is read from offset 2 instead of the
                    ' up-flow offset 3.
                    FileGet(OutFileNum, VarValue, ThisRec + 2)
                    If ThisTimeStep = 0 Or ThisTimeStep = LastTimeStep Then
                        varSum = varSum + VarValue / 2
                    Else
                        varSum = varSum + VarValue
                    End If
                Next ThisTimeStep

                GetIntegratedMassFlowDown = varSum * DeltaTime * Frequency
            End If
        End If
    End Function
    Friend Function GetPipeWHValuesForEntirePipe_XStream(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef AtTimeStep As Long, ByRef NumPoints As Integer, ByRef PipeValues() As Single, Optional ByVal FilePipeIndex As Integer = -1) As Boolean
        'Gets transient values for this parameter at this time step at points along the pipe
        'Assumes that the ends are always the first and last section, so section 0 = position 0, and last section = position 1
        Dim PipeValue As Single
        Dim TimeStepNum As Long
        Dim SectionNum As Long
        Dim RecInterval As Long
        Dim ParamValue As Single
        Dim FilePipeIndx As Integer
        'Local variables for derivations and point calcs
        Dim ThisTimeStepRec, ThisSectionRec As Long
        'For use with new derivation calculation method - USE DICTIONARY
        Dim outputParamDerivationsNeeded As List(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream)
        Dim paramValueDict As Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)

        If FileIsOpen = False Then
            GetPipeWHValuesForEntirePipe_XStream = False
            Exit Function
        End If

        Try
            If FilePipeIndex < 0 Then
                ' Without an explicit file index, the pipe is looked up by its tag.
                FilePipeIndx = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
            Else
                FilePipeIndx = FilePipeIndex
            End If

            'Get Number of Points and section record intervals
            Select Case PipeTransWHOutType(FilePipeIndx)
                Case 0  'All sections
                    NumPoints = PipeNumComputeSec(FilePipeIndx) + 1
                    SectionNum = 0
                Case 1  'Inlet and outlet only
                    NumPoints = 2
                    SectionNum = 0
                Case 2  'Outlet only
                    NumPoints = 1
                    SectionNum = 0
                Case 3  '1 more than outlet only or last section
                    NumPoints = 1
                    ' The single stored point for this type is the last compute section.
                    SectionNum = PipeNumComputeSec(FilePipeIndx)
                ' Types 4 and 5 return before PipeValues is resized, so the caller's array is left
                ' untouched.
                Case 4  'No sections or overall outputs in Transient Output file
                    NumPoints = 0
                    GetPipeWHValuesForEntirePipe_XStream = False 'No values for any param in transient output
                    Exit Function 'Exit now, no offset computation, no need to load transient values
                Case 5  'Multiple search nodes - user selected up to 5 nodes per pipe
                    NumPoints = 0
                    GetPipeWHValuesForEntirePipe_XStream = False 'No values for any param in transient output
                    Exit Function 'Exit now, no offset computation, no need to load transient values
            End Select

            ' The array is zeroed on resize, so an absent parameter still yields NumPoints zero
            ' values.
            ReDim PipeValues(NumPoints - 1)
            If Param < 0 Then
                'If the parameter is not in this file then return now, the 0 values are correct
                GetPipeWHValuesForEntirePipe_XStream = True
                Exit Function
            End If

            'Get all the record pointers
            TimeStepNum = AtTimeStep
            ThisTimeStepRec = GetTransWHRecord(FilePipeIndx, 0, 0, TimeStepNum, -1, False)
            If NumPoints > 1 Then
                ' Points are assumed equally spaced in the file. The spacing is measured once as
                ' the record distance between section 0 and section 1 at this step.
                RecInterval = GetTransWHRecord(FilePipeIndx, 1, 0, TimeStepNum, -1, False) - ThisTimeStepRec 'In records, difference from inlet one to outlet one
            Else
                RecInterval = 0
            End If

            ParamValue = 0
            outputParamDerivationsNeeded = GetListOfDerivationParamsNeeded(Param)
            'Loop over the pipe sections
            Dim indexPoint As Long
            For indexPoint = 0 To NumPoints - 1
                'Get this point record
                ThisSectionRec = ThisTimeStepRec + indexPoint * RecInterval
                ' For an inlet-and-outlet-only pipe, the second stored point is the last compute
                ' section, not section 1.
                If SectionNum = 0 AndAlso NumPoints = 2 AndAlso indexPoint = 1 AndAlso PipeTransWHOutType(FilePipeIndx) = 1 Then
                    'Outlet of an inlet and outlet only pipe
                    SectionNum = PipeNumComputeSec(FilePipeIndx)
                ElseIf indexPoint > 0 Then
                    'Increasing the section number
                    SectionNum = indexPoint
                End If

                paramValueDict = New Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
                For Each derivedParam As CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream In outputParamDerivationsNeeded
                    'Load the values into the derivation dictionary
                    LoadPipeOutputDerivationParamValueTransient_XStream(derivedParam, paramValueDict, ThisSectionRec, FilePipeIndx)
                Next derivedParam
                'Call the function with the dictionary as param
                PipeValue = GetPipeOutputParamValueTransient_XStream(Param, paramValueDict, FilePipeIndx, SectionNum, -1, NumPoints, -1)
                PipeValues(CInt(indexPoint)) = PipeValue
            Next indexPoint

            'This should be the default return
            GetPipeWHValuesForEntirePipe_XStream = True
        Catch ex As Exception
            ' Errors are reported to the user and the call returns False.
            ShowMessage(ex, Nothing, "")
            GetPipeWHValuesForEntirePipe_XStream = False
        End Try
    End Function

    Friend Function GetPipeWHValuesForEntirePipe(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef AtTimeStep As Long, ByRef NumPoints As Integer, ByRef PipeValues() As Single, Optional ByVal FilePipeIndex As Integer = -1) As Boolean
        'Calls the function that returns the xstream pipe values
        GetPipeWHValuesForEntirePipe = GetPipeWHValuesForEntirePipe_XStream(Param, PipeTag, AtTimeStep, NumPoints, PipeValues, FilePipeIndex)
    End Function

    Friend Sub GetRangePipeWHValues(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef nSec As Long, ByRef NumPoints As Long, ByRef RangeValues() As Single, Optional ByRef timeStart As Single = 0, Optional ByRef timeEnd As Single = -1, Optional ByRef timeStepStart As Long = -1, Optional ByRef timeStepEnd As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False, Optional ByRef ReturnXValues As Boolean = False, Optional ByRef RangeX() As Single = Nothing)
        'This simply calls the function GetRangePipeXStreamValues for now
        GetRangePipeXStreamValues(Param, PipeTag, nSec, NumPoints, RangeValues, timeStart, timeEnd, timeStepStart, timeStepEnd, Units, ReturnInBaseUnits, ReturnXValues, RangeX)

    End Sub
    Friend Function GetSinglePipeXStreamValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef nSection As Long, _
            Optional ByRef Time As Single = 0, Optional ByRef localTimeStep As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single
        'Returns value for data associated with a pipe
        Dim TimeStepNum As Long
        Dim VarValue As Single
        Dim FilePipeIndx As Integer
        'Local variables for derivations and point calcs
        Dim ThisTimeStepRec As Long
        Dim singleVal1 As Single, singleVal2 As Single
        'For use with new derivation calculation method - USE DICTIONARY
        Dim outputParamDerivationsNeeded As List(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream)
        Dim paramValueDict As Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)

        If FileIsOpen = False Then
            ' With no file open the function returns its default of 0.
            Exit Function
        End If

        Try
            TimeStepNum = localTimeStep
            ' Requested steps beyond the last step in the file are clamped to NumTimeSteps.
            If TimeStepNum > Me.NumTimeSteps Then
                TimeStepNum = Me.NumTimeSteps
            End If

            ' A negative step means the time argument is used instead.
            If TimeStepNum < 0 Then   'Get the time step from the time
                TimeStepNum = GetNearestTimeStepInFile(Time)
            End If
            FilePipeIndx = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
            ' An index of 0 is treated the same as not found and returns 0.
            If FilePipeIndx <= 0 Then
                GetSinglePipeXStreamValue = 0
                Exit Function
            End If
            If Param = transFilePipeEnum.transFilePipeMassFlowIntegrated Then
                ' Integrated and temperature results take the end time step directly, so the time
                ' argument is not used again.
                VarValue = GetIntegratedXStreamMassFlow(FilePipeIndx, nSection, , TimeStepNum)
            ElseIf Param = transFilePipeEnum.transFilePipeVolFlowIntegrated Then
                VarValue = GetIntegratedXStreamVolFlow(FilePipeIndx, nSection, , TimeStepNum)
            ElseIf Param = transFilePipeEnum.transFilePipeTemperatureInnerSurface Or _
                Param = transFilePipeEnum.transFilePipeTemperatureOuterSurface Or _
                Param = transFilePipeEnum.transFilePipeTemperatureSelectLoc Then
                VarValue = GetXStreamRadialTemperature(Param, FilePipeIndx, nSection, , TimeStepNum)
            ElseIf Param = transFilePipeEnum.transFilePipeMassFluidPipeTotal Then
                Dim pipeArea As Single
                Dim lenFluidPipeElemSearchNode As Single
                Dim sectionRec As Long
                pipeArea = GetPipeInputValue(FilePipeIndx, TransientOutputFile.PipeInputDataEnum.pipeinputArea, 0)
                ' Segment length is the total pipe length split evenly across the compute
                ' sections.
                lenFluidPipeElemSearchNode = GetPipeInputValue(FilePipeIndx, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0) / Me.PipeNumComputeSec(FilePipeIndx)
                Dim localMassFlow As Single
                localMassFlow = 0
                Dim I As Integer
                ' The loop runs over nodes 0 to PipeNumComputeSec inclusive, one more node than
                ' there are sections.
                For I = 0 To Me.PipeNumComputeSec(FilePipeIndx)
                    sectionRec = GetTransWHRecord(FilePipeIndx, I, 0, TimeStepNum, GetPipeSectionIndex(FilePipeIndx, I), False)
                    ThisTimeStepRec = sectionRec
                    paramValueDict = New Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
                    LoadPipeOutputDerivationParamValueTransient_XStream(PipeOutputParamTransient_Derivations_XStream.DensityStatic, paramValueDict, ThisTimeStepRec, FilePipeIndx)
                    singleVal1 = GetPipeOutputParamValueTransient_XStream(PipeOutputParamTransient_Derivations_XStream.DensityStatic, paramValueDict, FilePipeIndx, I, -1, -1, -1)
                    If I = 0 OrElse I = Me.PipeNumComputeSec(FilePipeIndx) Then
                        singleVal2 = lenFluidPipeElemSearchNode / 2
                    Else
                        singleVal2 = lenFluidPipeElemSearchNode
                    End If
                    ' Total fluid mass sums density * area * segment length over all nodes, with
                    ' the two end nodes covering half a segment. With 4 compute sections over 100
                    ' ft, weights are 12.5, 25, 25, 25, 12.5, totalling 100 ft.
                    localMassFlow += singleVal1 * pipeArea * singleVal2
                Next I
                VarValue = localMassFlow
            Else
                'This part of the function determines the point values in these cases
                ThisTimeStepRec = GetTransWHRecord(FilePipeIndx, nSection, 0, TimeStepNum, -1, False)
                outputParamDerivationsNeeded = GetListOfDerivationParamsNeeded(Param)
                paramValueDict = New Dictionary(Of CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream, Single)
                For Each derivedParam As CodeBase.TransientOutputFile.PipeOutputParamTransient_Derivations_XStream In outputParamDerivationsNeeded
                    'Load the values into the derivation dictionary
                    LoadPipeOutputDerivationParamValueTransient_XStream(derivedParam, paramValueDict, ThisTimeStepRec, FilePipeIndx)
                Next derivedParam
                'Get the value of this parameter
                VarValue = GetPipeOutputParamValueTransient_XStream(Param, paramValueDict, FilePipeIndx, nSection, -1, -1, -1)
            End If

            ' Values at or below the special flag threshold are flag markers and are returned
            ' without unit conversion.
            If VarValue > GetSpecialOutputFlags(0, True) Then
                'Convert back from transient file units to this parameter units
                Dim ObjType As TransObjTypeEnum
                ObjType = TransObjTypeEnum.TransObjTypePipe
                GetSinglePipeXStreamValue = ConvertValue(ObjType, VarValue, Units, "None", -1)
            Else
                'Use the get special output values if not going to convert back
                GetSinglePipeXStreamValue = VarValue
                Exit Function
            End If
        Catch ex As Exception
            ' Any failure while reading returns 0 with no message.
            GetSinglePipeXStreamValue = 0
        End Try

    End Function
    Private Function GetXStreamRadialTemperature(ByRef Param As transFilePipeEnum, ByRef FilePipeIndex As Integer, ByRef nSection As Long, _
        Optional ByRef EndTime As Single = -1, Optional ByRef EndTimeStep As Long = -1) As Single
        Dim LastTimeStep As Long = EndTimeStep
        Dim rec As Long

        If LastTimeStep < 0 Then 'Get the time step from the time
            LastTimeStep = GetNearestTimeStepInFile(EndTime)
        End If
        ' A time that resolves to no step in the file returns 0 rather than the no-values flag.
        If LastTimeStep < 0 Then
            Return 0
        End If
        ' Mode 0, or a pipe with no stored radial temps, yields the no-values flag rather than 0.
        If Me.FilePipeRadialTempMode = 0 OrElse Me.PipeNumRadialTemps(FilePipeIndex) = 0 Then
            'No temps stored in file - return special no values flag
            Return GetSpecialOutputFlags(3, False)
        Else
            ' Radial temperatures are stored directly after the fixed parameters of each section
            ' record.
            rec = GetTransWHRecord(FilePipeIndex, nSection, 0, LastTimeStep, -1, False) + NUM_PIPE_TRANSOUT_XSTREAM
            'Add to this record to indicate which radial temp
            Select Case Param
                Case transFilePipeEnum.transFilePipeTemperatureInnerSurface
                    'First position is inner
                    ReadRecord(rec, GetXStreamRadialTemperature)
                Case transFilePipeEnum.transFilePipeTemperatureOuterSurface
                    'Last position is always outer
                    rec = rec + PipeNumRadialTemps(FilePipeIndex) - 1
                    ReadRecord(rec, GetXStreamRadialTemperature)
                Case transFilePipeEnum.transFilePipeTemperatureSelectLoc
                    'If PipeRadLocForTemperature is greater than the number of temps stored at this location, return no values
                    If PipeRadLocForTemperature > (PipeNumRadialTemps(FilePipeIndex) - 1) Then
                        Return GetSpecialOutputFlags(3, False)
                    Else
                        'Offset the record by the user selected radial location for output
                        rec = rec + PipeRadLocForTemperature
                        ReadRecord(rec, GetXStreamRadialTemperature)
                    End If
            End Select
            'Load the value if we get this far
            Return GetXStreamRadialTemperature
        End If
    End Function
End Class
