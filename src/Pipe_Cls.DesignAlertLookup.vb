' Holds pipe calculations for flow area reduced by internal insulation, cumulative and
' intermediate lengths and elevations along the pipe's segments, impedance in the user's preferred
' units, and lookups of the design alerts attached to the pipe. The three design alert lookups
' share one pattern. Each walks the pipe's design alert set IDs, resolves each ID to a set through
' DesignAlertMgr, and scans that set's parameters for a parameter code that matches the requested
' graph quantity. A match is converted to base units: psia, lbm/s, deg. R, ft3/s, ft/s or feet.
' The first two lookups stop at the first match, while GetAllPipeDesignAlertsMatchingGraphParam
' collects every match into a list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class Pipe_Cls


    ''' <summary>
    ''' Starts from either the input or the solver area and diameter, chosen by diaChangeType, then
    ''' replaces the area according to mvarGeometry. Any computed area at or below zero is clamped
    ''' to 0.00001 and ErrorFlag is set True. ErrorFlag is ByRef and is never reset to False here,
    ''' so the caller must clear it before the call. If mvarGeometry is not handled, the starting
    ''' area is returned unchanged.
    ''' </summary>
    Private Function ReducedAreaForInternalInsulation(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver, Optional ByRef ErrorFlag As Boolean = False) As Single

        'Calculates and returns a pipe's flow area reduced for internal insulation

        If EXE_Mode Then On Error Resume Next

        Dim TmpArea As Single
        Dim TmpIDFeet As Single
        Dim TmpWidthFeet As Single
        Dim TmpHeightFeet As Single
        Dim L As Single
        Dim w As Single
        Dim i As Integer
        Dim TmpInsulationResistance As HeatTransferResistance

        'unmodified original values:
        Select Case diaChangeType
            ' The input variants read the stored input area and diameter, and the solver variants
            ' read the solver copies. A value outside these four leaves TmpArea at 0.
            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                TmpArea = mvarArea
                TmpIDFeet = mvarIDFeet
            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                TmpArea = mvarSolverAreaSqFt
                TmpIDFeet = mvarSolverIDFeet
        End Select

        'modify areas...
        Select Case mvarGeometry
            Case 0, 3
                'cylinder (0: pipe...3:Through-flow) (TANK is area not diameter based - don't allow this)

                For i = 3 To 5
                    ' Only HTResistance entries 3 to 5 are checked for internal insulation; other
                    ' indices never reduce the area here.
                    TmpInsulationResistance = mvarHTResistance(i)
                    ' An entry counts when its InternalResistanceFlag is -1 and Applied is
                    ' nonzero. If several entries count, the area is recomputed once for each,
                    ' with the same arguments every time.
                    If TmpInsulationResistance.InternalResistanceFlag = -1 And TmpInsulationResistance.Applied <> 0 Then
                        ' Circular area from the reduced hydraulic diameter, where 0.785398175 is
                        ' pi/4; for example, a reduced diameter of 0.5 ft gives 0.785398175 * 0.25
                        ' = 0.19635 sq ft.
                        TmpArea = 0.785398175 * ReducedHydraulicDiameterForInternalInsulation(diaChangeType, False) ^ 2
                    End If
                    TmpInsulationResistance = Nothing
                Next i

                ' Insulation thicker than the radius gives a zero reduced diameter. The 0.00001
                ' floor keeps the returned area positive for the caller, and ErrorFlag reports the
                ' case.
                If TmpArea <= 0 Then
                    'hydraulic area is reduced to zero.
                    'all internal area is taken up by insulation.
                    TmpArea = 0.00001

                    'note error
                    ErrorFlag = True
                End If

            ' The annular case is computed only when both dimension unit strings are recognized;
            ' otherwise TmpArea keeps the unmodified area chosen above.
            Case 1
                'insulation
                If UnitsExist(mvarNonCylinderDimension1Units) = True And UnitsExist(mvarNonCylinderDimension2Units) = True Then
                    ' Dimension 1 is converted to feet and then shrunk by twice the total internal
                    ' insulation thickness, because insulation lines both sides.
                    L = Convert_To_Feet(mvarNonCylinderDimension1Units) * mvarNonCylinderDimension1
                    L = L - 2 * InternalInsulationTotalThicknessFt()
                    w = Convert_To_Feet(mvarNonCylinderDimension2Units) * mvarNonCylinderDimension2
                    ' Annular area pi/4*(L^2 - w^2); for example, L = 1 ft with 0.1 ft of
                    ' insulation gives L = 0.8, and w = 0.4 gives 0.785398175 * (0.64 - 0.16) =
                    ' 0.377 sq ft.
                    TmpArea = 0.785398175 * (L ^ 2 - w ^ 2)
                    ' Insulation that closes the annulus makes L^2 - w^2 zero or negative, which
                    ' is floored and flagged as in the cylinder case.
                    If TmpArea <= 0 Then
                        TmpArea = 0.00001
                        ErrorFlag = True
                    End If
                End If

            ' Spiral duct geometry performs no reduction, so the unmodified area chosen above is
            ' returned.
            Case 2

                'spiral duct

            Case 4
                'rectangular duct
                'insulation
                TmpWidthFeet = ReducedDuctDimensionForInternalInsulation(mvarSolverDuctWidthFeet, False)
                ' Both duct dimensions come from the solver values whatever diaChangeType says,
                ' and each is reduced for insulation before the product is taken; for example, 2
                ' ft by 1 ft reduced to 1.8 by 0.8 gives 1.44 sq ft.
                TmpHeightFeet = ReducedDuctDimensionForInternalInsulation(mvarSolverDuctHeightFeet, False)
                TmpArea = TmpWidthFeet * TmpHeightFeet
                If TmpArea <= 0 Then
                    TmpArea = 0.00001
                    ErrorFlag = True
                End If

        End Select

        'return area...
        ReducedAreaForInternalInsulation = TmpArea

    End Function

    ''' <summary>
    ''' Returns the pipe length in feet from the inlet to the end of segment Index, summing segment
    ''' lengths in order.
    ''' </summary>
    Friend Function LengthCumulative(ByVal Index As Integer) As Single

        If EXE_Mode Then On Error Resume Next

        Dim TmpLen As Single
        Dim i As Integer

        TmpLen = 0

        ' An Index at or beyond the segment count returns LengthTotalFeet rather than summing
        ' segments, so the last segment's end always matches the total length.
        If Index >= mvarNumLengthSegments Then

            Index = mvarNumLengthSegments
            TmpLen = LengthTotalFeet()

        Else

            'start with the first length...
            For i = 1 To Index
                ' Sums segments 1 through Index; for example, segments of 10, 20 and 30 ft with
                ' Index 2 give 30 ft. An Index of 0 or less skips the loop and returns 0.
                TmpLen = TmpLen + mvarLengthSegmentLengthFeet(i)
            Next i

        End If

        LengthCumulative = TmpLen

    End Function

    ''' <summary>
    ''' Answers whether any pipe-type design alert set attached to this pipe holds a parameter with
    ''' the requested MaxMin that matches GraphParam, and returns its value converted to base units.
    ''' The search stops at the first match, so the order of the pipe's sets and of each set's
    ''' parameters decides which value wins. On no match it returns False with DesignAlertValue 0.
    ''' </summary>
    Friend Function DesignAlertExists_FathomArrow(ByRef GraphParam As GraphProfileEnum, ByRef MaxMin As MaxMinEnum, ByRef DesignAlertValue As Single, Optional ByRef DesignAlertName As String = "") As Boolean

        'returns the Design Alert Type value (GraphParam) and Max/Min (MinMax)

        'uses pipe's DesignAlertSetID
        'converts DesignAlertVal to base units by default

        'dim variables:
        Dim TmpDesignAlertVal As Single
        Dim DesignAlertSetIndex As Integer
        Dim DesignAlertValIndex As Integer
        Dim DANum As Integer
        Dim TempDesignAlert As DesignAlert

        ' DesignAlertValue is ByRef and is reset up front, so a caller reusing a variable never
        ' sees a stale value after a False result.
        DesignAlertValue = 0

        DesignAlertExists_FathomArrow = False

        ' DANum runs over the pipe's own list of set IDs, and each ID is turned into an index into
        ' DesignAlertMgr's set list.
        For DANum = 1 To NumDesignAlerts

            'compute DesignAlertSetIndex
            DesignAlertSetIndex = DesignAlertMgr.GetDAIndexFromSetID(mvarDesignAlertSetID(DANum))

            ' Sets defined for other object types are skipped even when they are assigned to this
            ' pipe.
            If DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DASetObjType = objtypesEnum.objtypePipe Then

                ' The name is written before any parameter matches. On a False result,
                ' DesignAlertName therefore holds the name of the last pipe-type set examined, or
                ' the caller's value if there was none.
                DesignAlertName = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DASetName

                'loop through all Design Alert Values
                For DesignAlertValIndex = 1 To DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).NumDesignAlertParams

                    ' Every parameter of the set is examined; only those whose MinMax equals the
                    ' requested MaxMin go on to the parameter code check.
                    TempDesignAlert = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DesignAlertParam(DesignAlertValIndex)

                    If TempDesignAlert.MinMax = MaxMin Then

                        ' Each graph quantity accepts exactly one parameter code. A quantity with
                        ' no Case here, or a code that is not in the set, never matches.
                        Select Case GraphParam
                            Case GraphProfileEnum.GraphProfilePressureStagnation 'transPipeStagprs = 13
                                If TempDesignAlert.Parameter = 13 Then
                                    'stagnation pressure
                                    DesignAlertExists_FathomArrow = True
                                    ' Pressures are converted to psia so the value can be compared
                                    ' directly against profile results in base units.
                                    DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfilePressureStatic 'transPipestatprs = 10
                                If TempDesignAlert.Parameter = 10 Then
                                    'static pressure
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileMassFlowrate 'transPipemdot = 4
                                If TempDesignAlert.Parameter = 4 Then
                                    'mass flow rate
                                    DesignAlertExists_FathomArrow = True
                                    ' Rates and speeds are multiplied by a unit factor; for
                                    ' example, a factor of 2 for the alert's unit turns a value of
                                    ' 3 into 6 base units.
                                    DesignAlertValue = TempDesignAlert.Value * Convert_To_lbm_s(TempDesignAlert.Units, -1, -1)
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileTemperatureStatic
                                If TempDesignAlert.Parameter = 34 Then
                                    'static temperature
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileTemperatureStagnation 'transPipeStagTemp = 37 
                                If TempDesignAlert.Parameter = 37 Then
                                    'stagnation temperature
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileVolumetricFlowrate 'transPipeVolFlow = 3
                                If TempDesignAlert.Parameter = 3 Then
                                    'volumetric flow rate
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = TempDesignAlert.Value * Convert_To_CFS(TempDesignAlert.Units)
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileVelocity 'transPipeVelocity = 7
                                If TempDesignAlert.Parameter = 7 Then
                                    'velocity
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = TempDesignAlert.Value * Convert_to_FPS(TempDesignAlert.Units)
                                    Return DesignAlertExists_FathomArrow
                                End If

                            Case GraphProfileEnum.GraphProfileTemperatureSaturation 'transPipeVapTemp = 123
                                If TempDesignAlert.Parameter = 123 Then
                                    'vapor temperature
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                                    Return DesignAlertExists_FathomArrow
                                End If


                            Case GraphProfileEnum.GraphProfileTemperatureSuperheat 'transPipeEstSuperHeat = 125 
                                If TempDesignAlert.Parameter = 125 Then
                                    'superheat
                                    DesignAlertExists_FathomArrow = True
                                    DesignAlertValue = TempDesignAlert.Value * Convert_To_DeltaRankine(TempDesignAlert.Units)
                                    Return DesignAlertExists_FathomArrow
                                End If

                        End Select

                    End If

                    ' The local copy is cleared before the next parameter is read.
                    TempDesignAlert = Nothing

                Next DesignAlertValIndex

            End If

        Next DANum

    End Function

    ''' <summary>
    ''' Works like DesignAlertExists_FathomArrow but takes transient results file quantities, and it
    ''' does not filter sets by object type. It adds grade line quantities in feet and a Mach number
    ''' under parameter code -38, which is returned unconverted. The Up, Down and plain variants of
    ''' flow and velocity all map to the same alert parameter.
    ''' </summary>
    Friend Function DesignAlertExists_Impulse(ByRef GraphParam As transFilePipeEnum, ByRef MaxMin As MaxMinEnum, ByRef DesignAlertValue As Single, Optional ByRef DesignAlertName As String = "") As Boolean
        'this method is called to see if there is a design alert defined for a pipe that matches the parameters
        '   at a point in the transient results file

        'returns the Design Alert Type value (GraphParam) and Max/Min (MinMax)

        'uses pipe's DesignAlertSetID
        'converts DesignAlertVal to base units by default

        'dim variables:
        Dim TmpDesignAlertVal As Single
        Dim DesignAlertSetIndex As Integer
        Dim DesignAlertValIndex As Integer
        Dim DANum As Integer
        Dim TempDesignAlert As DesignAlert

        DesignAlertValue = 0

        DesignAlertExists_Impulse = False

        ' Every set assigned to the pipe is scanned regardless of its object type, and the first
        ' MinMax and code match in set and parameter order is returned.
        For DANum = 1 To NumDesignAlerts

            'compute DesignAlertSetIndex
            DesignAlertSetIndex = DesignAlertMgr.GetDAIndexFromSetID(mvarDesignAlertSetID(DANum))

            'loop through all Design Alert Values
            For DesignAlertValIndex = 1 To DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).NumDesignAlertParams

                ' The name is set inside the parameter loop, so a set with no parameters never
                ' overwrites DesignAlertName.
                DesignAlertName = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DASetName
                TempDesignAlert = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DesignAlertParam(DesignAlertValIndex)


                ' Only parameters whose MinMax equals the requested one are candidates; the others
                ' are skipped before the code check.
                If TempDesignAlert.MinMax = MaxMin Then

                    Select Case GraphParam
                        Case transFilePipeEnum.transFilePipePressureStag
                            If TempDesignAlert.Parameter = 13 Then
                                'stagnation pressure
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                                Return DesignAlertExists_Impulse
                            End If

                        Case transFilePipeEnum.transFilePipePressureStatic
                            'static pressure
                            If TempDesignAlert.Parameter = 10 Then
                                'static pressure
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                                Return DesignAlertExists_Impulse
                            End If

                        Case transFilePipeEnum.transFilePipeHGL
                            If TempDesignAlert.Parameter = 141 Then
                                'hydraulic grade line
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_Feet(TempDesignAlert.Units)
                                Return DesignAlertExists_Impulse
                            End If
                        Case transFilePipeEnum.transFilePipeEGL
                            If TempDesignAlert.Parameter = 140 Then
                                'energy grade line
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_Feet(TempDesignAlert.Units)
                                Return DesignAlertExists_Impulse
                            End If
                        ' Upstream, downstream and plain mass flow columns all compare against the
                        ' single mass flow alert parameter, code 4.
                        Case transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown
                            If TempDesignAlert.Parameter = 4 Then
                                'mass flow
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_lbm_s(TempDesignAlert.Units, -1, -1)
                                Return DesignAlertExists_Impulse
                            End If

                        Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVolFlowDown
                            If TempDesignAlert.Parameter = 3 Then
                                'volumetric flow rate
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_CFS(TempDesignAlert.Units)
                                Return DesignAlertExists_Impulse
                            End If

                        Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeVelocityDown, transFilePipeEnum.transFilePipeVelocityUp
                            If TempDesignAlert.Parameter = 7 Then
                                'velocity
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_to_FPS(TempDesignAlert.Units)
                                Return DesignAlertExists_Impulse
                            End If

                        Case transFilePipeEnum.transFilePipeVmVsm
                            ' The Mach number alert is dimensionless, so its value is passed
                            ' through with no unit conversion.
                            If TempDesignAlert.Parameter = -38 Then
                                'mach number
                                DesignAlertExists_Impulse = True
                                DesignAlertValue = TempDesignAlert.Value
                                Return DesignAlertExists_Impulse
                            End If

                    End Select

                End If

                TempDesignAlert = Nothing

            Next DesignAlertValIndex

        Next DANum

    End Function

    ''' <summary>
    ''' Returns every design alert parameter on this pipe that maps to GraphParam, as tuples of set
    ''' name, the alert's own MinMax and its value in base units. Unlike the single lookups, it
    ''' neither filters by MaxMin nor stops at the first match, so one set can add both a max and a
    ''' min entry. The mapping from GraphParam to parameter code depends on FORMMDI.AnalysisType and
    ''' isProfile.
    ''' </summary>
    Friend Function GetAllPipeDesignAlertsMatchingGraphParam(ByRef GraphParam As transFilePipeEnum, Optional isProfile As Boolean = True) As List(Of Tuple(Of String, MaxMinEnum, Single))
        ' Stays empty when the pipe has no alert sets or nothing matches; the caller always
        ' receives a list, never Nothing.
        Dim DesignAlertList As New List(Of Tuple(Of String, MaxMinEnum, Single))
        Dim DANum As Integer
        Dim DesignAlertSetIndex As Integer
        Dim DesignAlertValIndex As Integer
        Dim DAHit As Boolean
        Dim DesignAlertName As String
        Dim DesignAlertMaxMin As MaxMinEnum
        Dim DesignAlertValue As Single

        For DANum = 1 To NumDesignAlerts
            ' DAHit is reset for every set and again for every parameter, so a match in one
            ' parameter cannot carry over to the next.
            DAHit = False
            'compute DesignAlertSetIndex
            DesignAlertSetIndex = DesignAlertMgr.GetDAIndexFromSetID(mvarDesignAlertSetID(DANum))
            'loop through all Design Alert Values
            For DesignAlertValIndex = 1 To DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).NumDesignAlertParams
                ' Reading the name per parameter keeps the tuple's name in step with the set that
                ' owns the matching parameter.
                DesignAlertName = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DASetName
                Dim TempDesignAlert As DesignAlert = DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DesignAlertParam(DesignAlertValIndex)
                DAHit = False

                ' Three mappings are used: one for analysisTypeTransientWH, one for
                ' analysisTypeTransientXTS when isProfile is False, and a third for every other
                ' case. The third also covers XTS calls made with isProfile True.
                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then

                    Select Case GraphParam
                        Case transFilePipeEnum.transFilePipePressureStag
                            If TempDesignAlert.Parameter = 13 Then
                                'stagnation pressure
                                DAHit = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                            End If

                        Case transFilePipeEnum.transFilePipePressureStatic
                            'static pressure
                            If TempDesignAlert.Parameter = 10 Then
                                'static pressure
                                DAHit = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                            End If

                        Case transFilePipeEnum.transFilePipeHGL
                            If TempDesignAlert.Parameter = 141 Then
                                'hydraulic grade line
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_Feet(TempDesignAlert.Units)
                            End If
                        Case transFilePipeEnum.transFilePipeEGL
                            If TempDesignAlert.Parameter = 140 Then
                                'energy grade line
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_Feet(TempDesignAlert.Units)
                            End If
                        Case transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown
                            If TempDesignAlert.Parameter = 4 Then
                                'mass flow
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_lbm_s(TempDesignAlert.Units, -1, -1)
                            End If

                        Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVolFlowDown
                            If TempDesignAlert.Parameter = 3 Then
                                'volumetric flow rate
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_CFS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeVelocityDown, transFilePipeEnum.transFilePipeVelocityUp
                            If TempDesignAlert.Parameter = 7 Then
                                'velocity
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_to_FPS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeVmVsm
                            If TempDesignAlert.Parameter = -38 Then
                                'mach number
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value
                            End If
                    End Select

                ElseIf FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And Not isProfile Then

                    ' Each Case in this branch pairs one transFilePipeEnum member with one
                    ' parameter code and its base-unit conversion. Editing a pairing here changes
                    ' only the XTS non-profile lookups.
                    Select Case GraphParam
                        Case transFilePipeEnum.transFilePipeVelocityDown
                            If TempDesignAlert.Parameter = 13 Then
                                'stagnation pressure
                                DAHit = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                            End If

                        Case transFilePipeEnum.transFilePipeHGL
                            If TempDesignAlert.Parameter = 4 Then
                                'mass flow
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_lbm_s(TempDesignAlert.Units, -1, -1)
                            End If

                        Case transFilePipeEnum.transFilePipeEnthalpy
                            'static temperature
                            If TempDesignAlert.Parameter = 34 Then
                                'static temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If

                        Case transFilePipeEnum.transFilePipeTemperatureStag
                            'stagnation temperature
                            If TempDesignAlert.Parameter = 37 Then
                                'stagnation temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If

                        Case transFilePipeEnum.transFilePipeEGL
                            If TempDesignAlert.Parameter = 3 Then
                                'volumetric flow rate
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_CFS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeMassFlowDown
                            'velocity
                            If TempDesignAlert.Parameter = 7 Then
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_to_FPS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeVaporTemperature
                            'vapor temperature
                            If TempDesignAlert.Parameter = 123 Then
                                'vapor temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If

                        Case transFilePipeEnum.transFilePipeEstimatedSuperheat
                            'superheat
                            If TempDesignAlert.Parameter = 125 Then
                                'superheat
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_DeltaRankine(TempDesignAlert.Units)
                            End If

                    End Select

                Else

                    ' Each Case in this branch likewise pairs an enum member with a parameter
                    ' code. This table is reached for any analysis type that is not WH, and for
                    ' XTS when isProfile is True.
                    Select Case GraphParam
                        Case transFilePipeEnum.transFilePipeVelocity
                            If TempDesignAlert.Parameter = 13 Then
                                'stagnation pressure
                                DAHit = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                            End If

                        Case transFilePipeEnum.transFilePipeVelocityUp
                            'static pressure
                            If TempDesignAlert.Parameter = 10 Then
                                'static pressure
                                DAHit = True
                                DesignAlertValue = ConvertPressure(TempDesignAlert.Value, TempDesignAlert.Units, "psia", -1)
                            End If

                        Case transFilePipeEnum.transFilePipeVolFlowDown
                            If TempDesignAlert.Parameter = 4 Then
                                'mass flow
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_lbm_s(TempDesignAlert.Units, -1, -1)
                            End If

                        Case transFilePipeEnum.transFilePipeCumLength
                            'static temperature
                            If TempDesignAlert.Parameter = 34 Then
                                'static temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If

                        Case transFilePipeEnum.transFilePipeElevation
                            'stagnation temperature
                            If TempDesignAlert.Parameter = 37 Then
                                'stagnation temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If


                        Case transFilePipeEnum.transFilePipeVolFlowUpIntegrated
                            If TempDesignAlert.Parameter = 3 Then
                                'volumetric flow rate
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_CFS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeMassFlowUpIntegrated
                            'velocity
                            If TempDesignAlert.Parameter = 7 Then
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_to_FPS(TempDesignAlert.Units)
                            End If

                        Case transFilePipeEnum.transFilePipeLiquidElevation
                            'vapor temperature
                            If TempDesignAlert.Parameter = 123 Then
                                'vapor temperature
                                DAHit = True
                                DesignAlertValue = ConvertTemperature(TempDesignAlert.Value, TempDesignAlert.Units, "deg. R")
                            End If

                        Case transFilePipeEnum.transFilePctLiquidFull
                            'superheat
                            If TempDesignAlert.Parameter = 125 Then
                                'superheat
                                DAHit = True
                                DesignAlertValue = TempDesignAlert.Value * Convert_To_DeltaRankine(TempDesignAlert.Units)
                            End If

                    End Select

                End If

                If DAHit Then
                    ' The tuple takes MinMax from the alert itself, cast to MaxMinEnum, so callers
                    ' must read it to tell upper limits from lower limits.
                    DesignAlertList.Add(Tuple.Create(Of String, MaxMinEnum, Single)(DesignAlertName, CType(TempDesignAlert.MinMax, MaxMinEnum), DesignAlertValue))
                End If

                TempDesignAlert = Nothing
            Next
        Next
        ' Tuples appear in order of the pipe's set IDs, then each set's parameter order.
        Return DesignAlertList
    End Function

    ''' <summary>
    ''' Builds the impedance unit label as the preferred unit of parameter 12 over the preferred
    ''' unit of parameter 5, in parentheses. These are the same two units that ImpedanceUserValue
    ''' converts into, so the label and the value agree.
    ''' </summary>
    Private Function ImpedanceUserUnits() As String
        ImpedanceUserUnits = GetCustomDisplayUnit(12, ParameterData.PreferredUnits(12)) & "/(" & GetCustomDisplayUnit(5, ParameterData.PreferredUnits(5)) & ")"
    End Function
    ''' <summary>
    ''' Converts the impedance B from base units to the user's preferred pressure per mass flow
    ''' units. It returns 0 when B is zero or negative.
    ''' </summary>
    Private Function ImpedanceUserValue() As Single

        Dim TmpBConversionFactor As Single
        Dim TmpMdotConversionFactor As Single

        ImpedanceUserValue = 0
        ' A non-positive B skips the conversion entirely, so the result stays at the 0 set above.
        If B <= 0 Then
            'return 0
        Else
            'get conversion factors:
            TmpBConversionFactor = ConvertPressure(1, "", ParameterData.PreferredUnits(12), -1)
            ' The pressure factor multiplies and the mass flow factor divides, because B is
            ' pressure per unit mass flow. For example, with a pressure factor of 2 and a mass
            ' flow factor of 4, B = 10 becomes 5.
            TmpMdotConversionFactor = Convert_from_lbm_s(ParameterData.PreferredUnits(5), -1, -1, -1)

            'convert B and return:
            ImpedanceUserValue = B * TmpBConversionFactor / TmpMdotConversionFactor
        End If

    End Function

    ''' <summary>
    ''' Returns the elevation in feet at LocationFt measured from the pipe inlet. Locations at or
    ''' before the inlet, or at or past the total length, return the end elevations, and points in
    ''' between are interpolated within the segment that contains them. LocationFt is ByRef but is
    ''' not changed.
    ''' </summary>
    Friend Function IntermedElevFt(ByRef LocationFt As Single) As Single
        'returns an intermed pipe location elevation when given the location

        IntermedElevFt = Nothing

        Dim CumulativeLenUpFeet As Single
        Dim CumulativeLenDownFeet As Single
        Dim LenElevDownFeet As Single
        Dim LenElevUpFeet As Single
        Dim LenIndex As Integer

        ' Clamping to the end elevations means locations outside 0 to LengthTotalFeet never reach
        ' the segment walk.
        If LocationFt <= 0 Then
            IntermedElevFt = PipeElevationFeet(1)
        ElseIf LocationFt >= LengthTotalFeet Then
            IntermedElevFt = PipeElevationFeet(2)
        Else
            CumulativeLenUpFeet = 0
            CumulativeLenDownFeet = 0

            ' CumulativeLenUpFeet tracks the far end of the current segment and
            ' CumulativeLenDownFeet its near end, so each pass covers the span from
            ' CumulativeLenDownFeet to CumulativeLenUpFeet.
            For LenIndex = 1 To mvarNumLengthSegments
                CumulativeLenUpFeet = CumulativeLenUpFeet + mvarLengthSegmentLengthFeet(LenIndex)
                ' The first segment whose end lies beyond the location contains it. A location
                ' exactly on a segment end falls to the next segment, where it sits at that
                ' segment's start.
                If LocationFt < CumulativeLenUpFeet Then
                    ' Segment 1 starts at the inlet elevation, and each later segment starts at
                    ' the end elevation of the segment before it.
                    If LenIndex = 1 Then
                        LenElevUpFeet = PipeElevationFeet(1)
                    Else
                        LenElevUpFeet = mvarLengthSegmentEndElevFeet(LenIndex - 1)
                    End If
                    LenElevDownFeet = mvarLengthSegmentEndElevFeet(LenIndex)
                    'interpolate
                    IntermedElevFt = Interpolate_Y(LocationFt, CumulativeLenDownFeet, CumulativeLenUpFeet, LenElevUpFeet, LenElevDownFeet)
                    Exit For
                Else
                    ' The segment does not contain the location, so its end becomes the near end
                    ' of the next span. For example, with segments of 100 and 50 ft, ending at 20
                    ' and 5 ft, a location of 125 moves on to segment 2. There it lies halfway
                    ' between 100 and 150 ft, and a linear interpolation from 20 to 5 ft gives
                    ' 12.5 ft.
                    CumulativeLenDownFeet = CumulativeLenUpFeet
                End If
            Next LenIndex
        End If

    End Function

    ''' <summary>
    ''' Reports whether the pipe should be drawn with extra symbols. That is the case when it has a
    ''' positive SpecialCondition, or when it is a GSC goal or variable while FORMMDI.gscAccess is
    ''' gscAccessUse.
    ''' </summary>
    Friend Function SpecialSymbolsExist() As Boolean

        SpecialSymbolsExist = False

        ' A PipeIndex of 0 or less always gives False, whatever the pipe's condition or GSC role.
        If PipeIndex > 0 Then
            If SpecialCondition > 0 Then
                Return True
            Else
                ' GSC goal and variable status only counts when GSC access is in use mode; in any
                ' other mode, such pipes return False unless a special condition is set.
                If IsGSCGoal And FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                    Return True
                ElseIf IsGSCVariable And FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                    Return True
                End If
            End If
        End If

    End Function




End Class
