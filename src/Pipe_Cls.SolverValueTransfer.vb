Option Strict Off
Option Explicit On

Imports xStrmOpsLib
Imports System.Math

Imports System.Drawing.Printing

Imports C1.Win.C1FlexGrid.Util
Imports DevExpress.XtraTab
Imports DevExpress.XtraRichEdit
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Data.OleDb
Imports GOSubs

Imports DevExpress.XtraNavBar
Imports DevExpress.XtraRichEdit.Model


Imports EGIS.ShapeFileLib
Imports System.Web
Imports System.ServiceModel
Imports Services
Imports DevExpress.XtraBars
Imports System.Configuration
Imports System.Xml.Schema

Partial Friend Class Pipe_Cls

#Region "XTS and GSC Methods Variables"
    'these are the "new" values calculated by XTS or provided by a GSC
#End Region


    Friend Sub TransferSolverValuesToUser(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ResetFlag As Boolean = False)

        'dblResetFlag = true if a GSC is being exited ... the value prior to initiation of the GSC must be set
        Dim UnitsText As String = "Unspecified"
        ' Only the "All" and "GSC" value types are handled. Any other type, or a GSC parameter not
        ' listed below, leaves the pipe unchanged.
        If solverValueType = solverValueTypeEnum.solverValueTypeAll Or solverValueType = solverValueTypeEnum.solverValueTypeGSC Then
            Select Case GSCParameter
                Case GSCvariableEnum.GSCvarDesignFactor
                    ' ResetFlag False saves the current user value and then applies the GSC value.
                    ' ResetFlag True restores the saved value. The False call must come first, or
                    ' the restore puts back whatever the stored field held before (zero for a new
                    ' object).
                    If ResetFlag = False Then
                        '   Input value passes from pnt_result_frm to the screen value solver variable
                        '   design factor is a pipe-specific GSC parameter ... hold onto the previous value
                        mvarStoredDesignFactor = DesignFactor()
                        ' When DesignFactorSolver is negative, the call returns DesignFactor(), so
                        ' the user value stays the same.
                        mvarDesignFactor = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCvariableEnum.GSCvarDesignFactor)
                    Else
                        'this will be executed when a GSC is exited ... reset the GSC storage value to the corresponding
                        'public user-specified value
                        mvarDesignFactor = mvarStoredDesignFactor
                    End If
                Case GSCvariableEnum.GSCvarepsorRoughnessorDesignFactor
                    '   Input value passes from pnt_result_frm to the screen value solver variable
                    If ResetFlag = False Then
                        '   eps is a pipe-specific GSC parameter ... hold onto the previous value
                        Select Case mvarRoughnessType
                            Case RoughnessTypeEpsDirect
                                mvarStoredRoughness = mvareps
                                mvareps = epsSolver
                                mvarRoughnessDB = "None"
                                mvarRoughness = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCvariableEnum.GSCvarepsorRoughnessorDesignFactor)
                                mvarSolverRoughness = mvarRoughness
                            Case RoughnessTypeEpsDirectOverIDFraction
                                '   This MUST be done for the update to have the correct ID because the
                                '   solver can update the ID from a GSC output calculation
                                mvarStoredRoughness = mvareps
                                mvareps = epsSolver
                                mvarRoughnessDB = "None"
                                ' The solver diameter is used here because a GSC run may have
                                ' changed the ID. Example: eps 0.00015 ft over a 0.5 ft ID gives a
                                ' fraction of 0.0003. A zero ID would divide by zero.
                                mvarRoughness = epsSolver / IDFeet(diaChangeEnum.diaSolver)
                                mvarSolverRoughness = mvarRoughness
                            Case RoughnessTypeAbsolute
                                mvarRoughnessDB = "None"
                                ' Absolute and relative types save the input-diameter roughness
                                ' and take the solver-diameter roughness as the new user value.
                                mvarStoredRoughness = RoughnessSelect(diaChangeEnum.diaInput)
                                mvarRoughness = RoughnessSelect()
                                mvarSolverRoughness = mvarRoughness
                            Case RoughnessTypeRelative
                                mvarStoredDesignFactor = DesignFactor()
                                mvarRoughnessDB = "None"
                                mvarStoredRoughness = RoughnessSelect(diaChangeEnum.diaInput)
                                mvarRoughness = RoughnessSelect()
                                mvarSolverRoughness = mvarRoughness
                            Case RoughnessTypeIgnore
                            Case RoughnessTypeEpsDirectUnits
                                mvarStoredRoughness = mvareps
                                mvareps = epsSolver
                                mvarRoughnessDB = "None"
                                mvarRoughness = mvarSolverRoughness * Convert_To_Feet(mvarSolverRoughnessUnits)
                                mvarSolverRoughness = mvarRoughness
                        End Select
                    Else
                        'this will be executed when a GSC is exited ... reset the GSC storage value to the corresponding
                        'public user-specified value
                        Select Case mvarRoughnessType
                            ' Eps-based types restore mvareps from the saved value, while absolute
                            ' and relative types restore mvarRoughness. mvarRoughnessDB stays
                            ' "None" after a reset.
                            Case RoughnessTypeEpsDirect, RoughnessTypeEpsDirectOverIDFraction, RoughnessTypeEpsDirectUnits
                                mvareps = mvarStoredRoughness
                            Case RoughnessTypeAbsolute
                                mvarRoughness = mvarStoredRoughness
                            Case RoughnessTypeRelative
                                mvarRoughness = mvarStoredRoughness
                            Case RoughnessTypeIgnore
                        End Select
                    End If

                Case GSCvariableEnum.GSCvarScalingFactor
                    If ResetFlag = False Then
                        '   for the scaling factor GSC parameter, hold the stored value .. the input is irrelevant
                        '   just the input value changes at close see modGSC_Mod.BuildModifiedInputArrays 
                        mvarStoredScalingFactor = ScalingFactor()
                        mvarScalingFactor = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCvariableEnum.GSCvarScalingFactor)
                    Else
                        ' The scaling factor saved before the GSC is put back.
                        mvarScalingFactor = mvarStoredScalingFactor
                    End If
                Case GSCvariableEnum.GSCvarInsulationThickness
                    If ResetFlag = False Then
                        '   for the pipe insulation thickness GSC parameter, hold the stored value.
                        '   The screen value is updated at run when the GSC is executed
                        mvarStoredInsulationThickness = HTResistance(HTResistanceConstants.HTR_insulation).Thickness
                        ' The previous thickness is saved before the GSC value is written, and a
                        ' reset writes it back.
                        HTResistance(HTResistanceConstants.HTR_insulation).Thickness = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCvariableEnum.GSCvarInsulationThickness)
                    Else
                        HTResistance(HTResistanceConstants.HTR_insulation).Thickness = mvarStoredInsulationThickness
                    End If

            End Select
        End If
    End Sub
    Friend Function GetSolverValueInUserUnits(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ReturnUnits As String = "", Optional ByRef SolverValue As Single = 0) As Single

        'returns the  value ... either XTS or solver ... in user units for a pipe element
        'used to display for PT and GSC circumstances
        'ReturnUnits is the units string.  Set it to blank string to get the default user-specified units

        ReturnUnits = ""

        Select Case solverValueType

            Case solverValueTypeEnum.solverValueTypeXTS
                'nothing for the moment

            Case solverValueTypeEnum.solverValueTypeGSC
                Select Case GSCParameter
                    Case GSCvariableEnum.GSCvarDesignFactor
                        SolverValue = DesignFactorSolver
                        ' A negative solver value means no GSC value has been set, so the user
                        ' value is returned. Zero counts as a set value here.
                        If SolverValue >= 0.0# Then
                            GetSolverValueInUserUnits = SolverValue
                        Else
                            GetSolverValueInUserUnits = DesignFactor()
                        End If
                        ReturnUnits = "None"
                    Case GSCvariableEnum.GSCvarepsorRoughnessorDesignFactor
                        Select Case mvarRoughnessType
                            Case RoughnessTypeEpsDirect
                                ' This reads eps(), not epsSolver. Stored values are in feet, so
                                ' they are converted only when roughness units exist.
                                SolverValue = eps() 'DDCconst code may have modified this
                                If SolverValue >= 0.0# And UnitsExist(RoughnessUnits) Then
                                    GetSolverValueInUserUnits = SolverValue * Convert_From_Feet(RoughnessUnits)
                                    ReturnUnits = RoughnessUnits
                                Else
                                    If UnitsExist(RoughnessUnits) Then
                                        GetSolverValueInUserUnits = eps() * Convert_From_Feet(RoughnessUnits)
                                    Else
                                        GetSolverValueInUserUnits = eps()
                                    End If
                                    ReturnUnits = "feet" 'values are always stored in feet
                                End If

                            Case RoughnessTypeEpsDirectOverIDFraction
                                SolverValue = epsSolver
                                If SolverValue >= 0.0# Then
                                    GetSolverValueInUserUnits = SolverValue / IDFeet(diaChangeEnum.diaInput)
                                    ReturnUnits = "None"
                                Else
                                    GetSolverValueInUserUnits = eps() / IDFeet(diaChangeEnum.diaInput)
                                    ReturnUnits = "None"
                                End If

                            Case RoughnessTypeAbsolute
                                SolverValue = DesignFactorSolver
                                If SolverValue > 0.0# Then
                                    ' Takes effect only for a positive solver factor. The stored
                                    ' roughness is scaled by (1/factor)^0.54 and set before
                                    ' RoughnessSelect(diaSolver) is read. Example: factor 0.5 and
                                    ' roughness 120 give 2^0.54 ≈ 1.454, so about 174.5.
                                    mvarSolverRoughness = (1.0# / SolverValue) ^ 0.54 * mvarRoughness
                                    GetSolverValueInUserUnits = RoughnessSelect(diaChangeEnum.diaSolver)
                                Else
                                    GetSolverValueInUserUnits = RoughnessSelect(diaChangeEnum.diaInput)
                                End If
                                ' DesignFactorSolver is overwritten with the user design factor
                                ' after every call. A later call therefore sees the user value,
                                ' not the GSC value just applied.
                                DesignFactorSolver = DesignFactor()
                                ReturnUnits = "None"

                            Case RoughnessTypeRelative
                                SolverValue = DesignFactorSolver
                                If SolverValue > 0.0# Then
                                    ' For relative roughness the solver roughness is the factor
                                    ' times the input roughness. Example: 0.8 × 100 gives 80. A
                                    ' factor of zero or less leaves mvarSolverRoughness unchanged.
                                    mvarSolverRoughness = SolverValue * RoughnessSelect(diaChangeEnum.diaInput)
                                    GetSolverValueInUserUnits = RoughnessSelect(diaChangeEnum.diaSolver)
                                Else
                                    GetSolverValueInUserUnits = RoughnessSelect(diaChangeEnum.diaInput)
                                End If
                                DesignFactorSolver = DesignFactor()
                                ReturnUnits = "None"

                            Case RoughnessTypeIgnore
                            Case RoughnessTypeEpsDirectUnits
                                SolverValue = epsSolver
                                If SolverValue > 0.0# And UnitsExist(RoughnessUnits) Then
                                    GetSolverValueInUserUnits = SolverValue * Convert_From_s2_ft5(RoughnessUnits)
                                    ReturnUnits = RoughnessUnits
                                Else
                                    If UnitsExist(RoughnessUnits) Then
                                        GetSolverValueInUserUnits = eps() * Convert_From_s2_ft5(RoughnessUnits)
                                    Else
                                        GetSolverValueInUserUnits = eps()
                                    End If
                                    ReturnUnits = "None"
                                End If

                        End Select
                    Case GSCvariableEnum.GSCvarScalingFactor
                        SolverValue = ScalingFactorSolver
                        If SolverValue >= 0.0# Then
                            GetSolverValueInUserUnits = SolverValue
                            ReturnUnits = "Percent"
                        Else
                            GetSolverValueInUserUnits = ScalingFactor()
                            ReturnUnits = "Percent"
                        End If

                    Case GSCvariableEnum.GSCvarInsulationThickness
                        ' A negative solver thickness falls back to the user thickness, and its
                        ' units are returned with it.
                        SolverValue = HTResistance(HTResistanceConstants.HTR_insulation).SolverThickness
                        If SolverValue >= 0.0# Then
                            GetSolverValueInUserUnits = SolverValue
                            ReturnUnits = HTResistance(HTResistanceConstants.HTR_insulation).SolverThicknessUnits
                        Else
                            GetSolverValueInUserUnits = HTResistance(HTResistanceConstants.HTR_insulation).Thickness
                            ReturnUnits = HTResistance(HTResistanceConstants.HTR_insulation).ThicknessUnits
                        End If
                End Select

        End Select

    End Function


    Friend Sub TransferXTSAndGSCValuesToSolver(ByVal solverValueType As solverValueTypeEnum, Optional ByVal GSCParameter As Integer = 0, Optional ByVal ValueToSet As Single = 1.0#)

        ' For pipes, set the appropriate XTS or GSC storage entries to the values set
        'by their respective input forms.

        If solverValueType = solverValueTypeEnum.solverValueTypeAll Or solverValueType = solverValueTypeEnum.solverValueTypeGSC Then
            Select Case GSCParameter
                Case GSCvariableEnum.GSCvarDesignFactor
                    ' The value is stored as given, with no unit conversion. The default is 1.0
                    ' when ValueToSet is omitted.
                    DesignFactorSolver = ValueToSet
                Case GSCvariableEnum.GSCvarScalingFactor
                    ScalingFactorSolver = ValueToSet
                Case GSCvariableEnum.GSCvarepsorRoughnessorDesignFactor
                    ' One GSC parameter covers both cases. Eps-based types fill epsSolver, while
                    ' absolute and relative types reuse DesignFactorSolver. RoughnessTypeIgnore
                    ' stores nothing.
                    Select Case RoughnessType
                        Case RoughnessTypeEpsDirect, RoughnessTypeEpsDirectOverIDFraction, RoughnessTypeEpsDirectUnits
                            'In this mode, we are setting the variables to be used for calculations,
                            'so conversion into feet needs to be performed within the routine
                            epsSolver = ValueToSet
                        Case RoughnessTypeAbsolute, RoughnessTypeRelative
                            DesignFactorSolver = ValueToSet
                        Case RoughnessTypeIgnore
                    End Select
                    Exit Sub
                Case GSCvariableEnum.GSCvarInsulationThickness
                    ' The insulation thickness is stored only when heat transfer is modelled with
                    ' one of these four models and the solver insulation resistance is positive.
                    ' In every other case the value is dropped without notice.
                    If IsHeatTransferModeled() = True Then
                        If HeatTransferModel = HT.Convection Or _
                            HeatTransferModel = HT.Convection_HeatFlux Or _
                            HeatTransferModel = HT.Convection_HeatTrace Or _
                            HeatTransferModel = HT.BuriedPipe Then
                            'the test is whether the heat transfer model calls for an insulation cover and resistance
                            If HTResistance(HTResistanceConstants.HTR_insulation)(diaChangeEnum.diaSolver) > 0 Then
                                HTResistance(HTResistanceConstants.HTR_insulation).SolverThickness = ValueToSet
                                Exit Sub
                            End If
                        End If
                    End If
            End Select
        End If

    End Sub

    Friend Property DesignFactor(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    DesignFactor = mvarDesignFactor
                Case Else
                    ' Outside the input modes, the solver value is used only when it is positive.
                    ' Zero or a negative value falls back to the user design factor.
                    If DesignFactorSolver > 0.0# Then
                        DesignFactor = DesignFactorSolver
                    Else
                        DesignFactor = mvarDesignFactor
                    End If
            End Select
        End Get
        Set(ByVal value As Single)
            mvarDesignFactor = value
        End Set
    End Property

    Friend Property ScalingFactor(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    ScalingFactor = mvarScalingFactor
                Case Else
                    ' Same rule as DesignFactor: a solver scaling factor of zero or less falls
                    ' back to the user value.
                    If ScalingFactorSolver > 0.0# Then
                        ScalingFactor = ScalingFactorSolver
                    Else
                        ScalingFactor = mvarScalingFactor
                    End If
            End Select
        End Get
        Set(ByVal value As Single)
            mvarScalingFactor = value
        End Set
    End Property


    Friend Function IsGSCVariableTypeUsed(ByRef GSCVarType As Integer) As Boolean

        'This function returns true if the general variable type is
        'used by the pipe element.

        IsGSCVariableTypeUsed = False
        Exit Function

    End Function

#Region "Design Alert Methods"
    Friend Sub UpdateDesignAlertUsage(ByRef DASetIndex As Integer, ByRef UseDASet As Boolean)

        'DASetIndex is the index of the DesignAlertSet in the DesignAlertMgr array.  UseDASet = true if the design alert
        'set is to be used ... false if the set is not to be used.  It manages the Design Alert arrays for the
        'object.  If the Design Alert Set is set to be used by the object

        Dim DASetID As Integer
        Dim DAIndexInObject As Integer

        'This pipe is associated with the Design Alert Set just defined ... make sure that the Design Alert is added to this pipe
        DASetID = ComponentData.DesignAlertMgr.DesignAlertSet(DASetIndex).DASetID
        DAIndexInObject = GetDesignAlertIndexInObject(DASetID)

        ' An alert is added only when absent and removed only when present, so repeated calls with
        ' the same flag change nothing.
        If UseDASet = True Then
            'add design alert ... set version to 2 to allow for any storage changes in the future
            If DAIndexInObject = 0 Then AddDesignAlert(DASetID, 2)
        Else
            'remove design alert
            If DAIndexInObject > 0 Then RemoveDesignAlert(DASetID)
        End If

    End Sub
    Friend Function GetDesignAlertIndexInObject(ByVal DASetID As Integer) As Integer

        'This function returns the index into the Design Alert array for the pipe, given the DASetID 
        'If the returned value is zero, the design alert is not tie to the pipe.

        Dim i As Integer

        'Go through the array of design alerts in the pipe and return the index of the matching one.
        For i = 1 To NumDesignAlerts
            ' Zero is returned when no entry matches, including when NumDesignAlerts is 0. Callers
            ' rely on 0 meaning "not attached".
            If mvarDesignAlertSetID(i) = DASetID Then
                GetDesignAlertIndexInObject = i
                Exit Function
            End If
        Next i

    End Function
    Friend Sub AddDesignAlert(ByVal DASetID As Integer, ByVal DASetVersion As Integer)

        'This procedure takes a design alert set object in the Design alert Manager object and associates it with the pipe.
        'If the object already has the design alert associated with it, then it will leave it alone.
        'If it does not, then the design alert will be associated with it

        Dim i As Integer

        'Go through the array of design alerts in the pipe.  IF the design alert
        'is already there, get out ... no change is required.
        For i = 1 To NumDesignAlerts
            ' A duplicate ID returns here, so each DASetID appears at most once in the arrays.
            If mvarDesignAlertSetID(i) = DASetID Then Exit Sub
        Next i

        ' The design alert arrays are 1-based and slot 0 is never used. After each change the
        ' upper bound equals NumDesignAlerts.
        NumDesignAlerts = NumDesignAlerts + 1

        ReDim Preserve mvarDesignAlertSetID(NumDesignAlerts)
        ReDim Preserve mvarDesignAlertVersion(NumDesignAlerts)

        mvarDesignAlertSetID(NumDesignAlerts) = DASetID
        mvarDesignAlertVersion(NumDesignAlerts) = DASetVersion

    End Sub
    Friend Sub ClearAllDesignAlerts()

        NumDesignAlerts = 0
        ' ReDim to 0 leaves just the unused slot 0, so a later AddDesignAlert can grow the arrays
        ' with Preserve.
        ReDim mvarDesignAlertSetID(NumDesignAlerts)
        ReDim mvarDesignAlertVersion(NumDesignAlerts)

    End Sub
    Friend Sub RemoveDesignAlert(ByVal DASetID As Integer)

        'This procedure removes a design alert from a pipe object.  It does not die on error and it does automatically
        'preserve the arrays.

        Dim i, idx As Integer

        'IF there are no design alerts then get out
        'This routine removes the design alert from the array by squeezing down all the design alert tags
        idx = GetDesignAlertIndexInObject(DASetID)
        If idx > 0 Then
            ' Later entries are shifted down one slot to close the gap before the arrays are
            ' shrunk. IDs and versions move together so they stay paired.
            For i = idx To NumDesignAlerts - 1
                mvarDesignAlertSetID(i) = mvarDesignAlertSetID(i + 1)
                mvarDesignAlertVersion(i) = mvarDesignAlertVersion(i + 1)
            Next i
            NumDesignAlerts = NumDesignAlerts - 1
            ReDim Preserve mvarDesignAlertSetID(NumDesignAlerts)
            ReDim Preserve mvarDesignAlertVersion(NumDesignAlerts)
        End If

    End Sub
#End Region

    Private Function PipeHasDynamicLosses() As Boolean

        Dim bHasDynamic As Boolean
        Dim i As Integer
        bHasDynamic = False

        With AddLossObj
            For i = 1 To .NumAddLosses
                ' A LossIndex of 0 or a missing manager item is skipped. The loop stops at the
                ' first dynamic loss.
                If .LossIndex(i) <> 0 Then
                    If AddLossMgr.AddLossItem(.LossIndex(i)) IsNot Nothing Then
                        If AddLossMgr.AddLossItem(.LossIndex(i)).IsDynamicK Then
                            bHasDynamic = True
                            Exit For
                        End If
                    End If
                End If
            Next i
        End With

        PipeHasDynamicLosses = bHasDynamic

    End Function
    Friend Function Update_Pipe_EquivLength_Total() As Single

        'This function takes the array Pipe_EquivLength_Table_Quantities and cranks total equivalent
        'length in distance units.  Nothing is sen out to the object or the grid.

        Dim TotalEquivLength As Single 'Variable used to accumulate total equivalent length

        Dim EuivLengthFT As Single

        Dim EquivLengthType As Integer
        Dim EquivLengthFittingType As equivLengthFittingTypeEnum
        Dim Diameter As Single
        Dim AddLength As Single
        Dim AddK As Single
        Dim Roughness As Single
        Dim i As Integer

        TotalEquivLength = 0.0#

        ' Fitting lookups take the diameter in inches. Any other ID unit uses the solver-reduced
        ' ID in feet times 12, for example 0.5 ft becomes 6 in.
        If IDUnits = "inches" Then
            Diameter = ID()
        Else
            Diameter = CSng(IDFeet(diaChangeEnum.diaSolverReduced) * 12.0#)
        End If
        ' Only roughness type 3 passes the pipe's own roughness to the fitting lookups. Every
        ' other type passes 120.
        If mvarRoughnessType = 3 Then
            Roughness = mvarRoughness
        Else
            Roughness = 120.0#
        End If
        ' Row 0 is a user-entered length in EquivLengthUnits, rows 1–3 are elbows, row 4 is a tee,
        ' and rows 5–7 are valves. The array must reach index 7. Rows with a quantity of zero or
        ' less add nothing.
        For i = 0 To 7
            If PipeEquivLengthTableQuantities(i) > 0 Then
                ' calculate total length:
                If i >= 1 And i <= 3 Then
                    EquivLengthFittingType = equivLengthFittingTypeEnum.equivLengthFittingTypeElbow
                    Select Case i
                        Case 1
                            EquivLengthType = equivLengthLossTypeElbow_Large_Screwed
                        Case 2
                            EquivLengthType = equivLengthLossTypeElbow_90_Reg_Welded
                        Case 3
                            EquivLengthType = equivLengthLossTypeElbow_45_Reg_Flanged
                    End Select
                ElseIf i = 4 Then
                    EquivLengthFittingType = equivLengthFittingTypeEnum.equivLengthFittingTypeTee
                    EquivLengthType = equivLengthLossTypeTee_Flow_Thru_Run_Screwed
                ElseIf i >= 5 And i <= 7 Then
                    EquivLengthFittingType = equivLengthFittingTypeEnum.equivLengthFittingTypeValve
                    Select Case i
                        Case 5
                            EquivLengthType = equivLengthLossTypeValve_Gate_Fullopen
                        Case 6
                            EquivLengthType = equivLengthLossTypeValve_Glove_Wide_Open
                        Case 7
                            EquivLengthType = equivLengthLossTypeValve_Plug_Cock_90Degree
                    End Select

                Else
                    EquivLengthFittingType = equivLengthFittingTypeEnum.equivLengthFittingTypeUserAdded
                End If
                Select Case EquivLengthFittingType
                    Case equivLengthFittingTypeEnum.equivLengthFittingTypeElbow
                        EquivLengthLossTypeValues_Elbows(CType(EquivLengthType, equivLengthLossTypeElbowEnum), Diameter, EuivLengthFT, AddLength, Roughness)
                        ' Each fitting adds its per-unit length times the quantity. Example: 3
                        ' elbows at 2.5 each add 7.5.
                        TotalEquivLength = TotalEquivLength + AddLength * PipeEquivLengthTableQuantities(i)
                    Case equivLengthFittingTypeEnum.equivLengthFittingTypeTee
                        EquivLengthLossTypeValues_Tees(CType(EquivLengthType, equivLengthLossTypeElbowEnum), Diameter, EuivLengthFT, AddLength, Roughness)
                        TotalEquivLength = TotalEquivLength + AddLength * PipeEquivLengthTableQuantities(i)
                    Case equivLengthFittingTypeEnum.equivLengthFittingTypeValve
                        EquivLengthLossTypeValues_Valves(CType(EquivLengthType, equivLengthLossTypeValveEnum), Diameter, EuivLengthFT, AddLength, Roughness)
                        TotalEquivLength = TotalEquivLength + AddLength * PipeEquivLengthTableQuantities(i)
                    Case equivLengthFittingTypeEnum.equivLengthFittingTypeUserAdded
                        ' The user row is a length, not a count, so it is only converted to feet.
                        TotalEquivLength = TotalEquivLength + PipeEquivLengthTableQuantities(i) * Convert_To_Feet(EquivLengthUnits)
                End Select
            End If
        Next i
        Update_Pipe_EquivLength_Total = TotalEquivLength

    End Function
    Friend Sub InitializeDDCPipe(ByVal iBasePipe As Integer, _
            Optional ByVal TagIncrement As Integer = 1000000, _
            Optional ByVal XOffset As Integer = 1000, _
            Optional ByVal YOffset As Integer = 1000)


        'This procedure initializes a netwok pipe to the default pipe specified by
        'DefaultPipeProps ...
        'iBasePipe is the tag of the network pipe used to initialize the pipe object.

    End Sub
    Friend Sub SetPipeAsJunctionConnector()

        'This procedure sets the pipe as a junction (node) connector

        Dim bIsDefined As Boolean
        ' Defined is saved before the copy and restored after it, so the copy cannot change
        ' whether the element counts as defined.
        bIsDefined = Me.Defined
        Dim pTemp As Pipe_Cls = New Pipe_Cls
        pTemp.NoSnap = Me.NoSnap 'We want to preserve the icon's NoSnap property when we copy the pipe properties.
        ' The pipe's properties go through a temporary pipe, and mode 5 copies them back onto this
        ' one.
        pTemp.CopyMeFromMST(Me, False)
        Me.CopyMeFrom(pTemp, 5)
        Me.isJctConnector = True

        Me.Defined = bIsDefined
        ' A connector keeps a single length segment of zero length and zero rise.
        Call Me.ClearAllLengthSegments()
        Call Me.AddLengthSegment(0.0#, 0.0#)
        'Set the end elevations the same as the junctions
        SetEndElevationsToJcts()
        Me.RoughnessType = 7
        Me.NSections = 1
        Me.IncludeInSectioning = False
        Me.TransientOutputType = 0

    End Sub
End Class
