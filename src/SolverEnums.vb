''' <summary>
''' Codes of the junction inputs the solver and the output file test. The junction classes
''' (Junction*.vb) hold them as plain Integers; one number means one thing in every enum here.
''' </summary>
Partial Module GlobalDeclarations

    ''' <summary>LossType of loss components: 0 discharge coefficient (times the flow area), 1 K factor, 2 Cv, 3 general pressure loss curve, 4 Kv.</summary>
    Friend Enum LossTypeEnum
        Cd = 0
        CdA = 0
        KFactor = 1
        Cv = 2
        GeneralPressureLoss = 3
        Kv = 4
    End Enum

    Friend Enum JValveTypeEnum
        FixedCvKnown = LossTypeEnum.Cv
        FixedKvKnown = LossTypeEnum.Kv
    End Enum

    Friend Enum JLSSTypeEnum
        jlssFixedCV = LossTypeEnum.Cv
        jlssFixedKV = LossTypeEnum.Kv
    End Enum

    Friend Enum ValveLossCalculation
        Cv_user_input = LossTypeEnum.Cv
    End Enum

    ''' <summary>Control valve loss computed from a valve-sizing method (codes above the LossTypeEnum ones).</summary>
    Friend Enum LossCalcMethodEnum
        CalculateBelanger = 5
        CalculateCCI = 6
    End Enum

    ''' <summary>LossType of the general component: 3 is its resistance (polynomial) curve.</summary>
    Friend Enum lossModelEnum
        lossModelPolynomial = LossTypeEnum.GeneralPressureLoss
    End Enum

    ''' <summary>FlowType of a resistance curve's flow axis.</summary>
    Friend Enum FlowTypeEnum
        TYPE_MASSFLOW = 0
        TYPE_VOLFLOW = 1
        TYPE_VELOCITY = 2
        TYPE_REYNOLDS = 3
    End Enum

    ''' <summary>Control valve ValveType: 0 pressure reducing, 1 pressure sustaining, 2 flow control, 3 differential pressure.</summary>
    Friend Enum ControlValveTypeEnum
        ControlValveTypeFullOpening = 0
        ControlValveTypeRelief = 1
        ControlValveTypeThrottle = 2
        ControlValveTypeDPCV = 3
    End Enum

    ''' <summary>Control valve ControlType of a flow control valve, as JctCalc_ControlValve reads it: 1 mass flow, 0 volumetric flow (velocity set point times the pipe area).</summary>
    Friend Enum FlowControlTypeEnum
        FlowControlTypeVel = 0
        FlowControlTypeMass = 1
    End Enum

    ''' <summary>Whether a set pressure is compared as static (0) or stagnation (1).</summary>
    Friend Enum StagOption
        GSSStag_OptionNotUsed = 0
        GSSStag_OptionUsed = 1
    End Enum

    Friend Enum JctTankEnum
        openend = 0
        ullage = 1
    End Enum

    ''' <summary>Pump curve pressure: 0 pressure rise, 1 dynamic head.</summary>
    Friend Enum PumpPressureTypeEnum
        PumpPressureTypeCorrected = 0
        PumpPressureTypeDynamic = 1
    End Enum

    ''' <summary>AbsoluteTime of transient data: 0 time from the start of the run, 1 time from the event (TransientTypeEnum.TransientTypeSingleEvent).</summary>
    Friend Enum TimeFlag
        timeAbsolute = 0
        timeRelative = TransientTypeEnum.TransientTypeSingleEvent
    End Enum

    Friend Enum PercentDependentFlag
        ValuesNotPercent = 0
        ValuesPercent = 1
    End Enum

    Friend Enum Periodic_Calcs
        flgFalse = 0
        flgTrue = 1
    End Enum

    Friend Enum DampedFlag
        flgFalse = 0
        flgTrue = 1
    End Enum

    ''' <summary>Pipe ends of a compressor (PipeIndex 1 is the inflowing pipe).</summary>
    Friend Enum e_PipeNumber
        SuctionPipe = 1
        DischargePipe = 2
    End Enum

    ''' <summary>How an exit junction's boundary is given: 1 the boundary condition is at the exit (its one pipe is the outlet side).</summary>
    Friend Enum ExitSpecEnum
        ExitSpecNone = 0
        ExitSpecBC = 1
    End Enum

    ''' <summary>Which analysis wrote an output file section: 3 the transient run.</summary>
    Friend Enum CallType
        WHAnalysisCall = 3
    End Enum

    ''' <summary>Where the fluid's identity in an output file comes from.</summary>
    Friend Enum FluidSource
        FluidSource_Own = 0
        FluidSource_IR = 1
        FluidSource_RefProp = 2
    End Enum

    ''' <summary>Pipe geometry values an output file reader asks for.</summary>
    Friend Enum PipeParam
        pipeparamTotalArea = 1
        pipeparamBundleNetArea = 2
        pipeparamUsableDiam = 3
    End Enum

    ''' <summary>How a component's loss curve is given: 0 polynomial constants, 1 an X-Y data table.</summary>
    Friend Enum curvefittypeEnums
        curvefittypePolynomial = 0
        curvefittypeXYInterpolation = 1
    End Enum

    ''' <summary>The unit family (Units_Mod) of each steady pipe value the output file holds.</summary>
    Friend Structure PipeInternalParamInfo
        Friend UnitType As Integer
    End Structure

    Friend ReadOnly Property PipeInternalParams(ByVal Param As PipeInternalParameters) As PipeInternalParamInfo
        Get
            Dim Family As Integer
            Select Case Param
                Case PipeInternalParameters.PIPE_INTERNAL_P, PipeInternalParameters.PIPE_INTERNAL_PO : Family = 6
                Case PipeInternalParameters.PIPE_INTERNAL_T, PipeInternalParameters.PIPE_INTERNAL_TO, PipeInternalParameters.PIPE_INTERNAL_TSAT,
                     PipeInternalParameters.PIPE_INTERNAL_TWALL, PipeInternalParameters.PIPE_INTERNAL_T_OUT_SURF : Family = 7
                Case PipeInternalParameters.PIPE_INTERNAL_TSUPHEAT : Family = 26
                Case PipeInternalParameters.PIPE_INTERNAL_V, PipeInternalParameters.PIPE_INTERNAL_A : Family = 3
                Case PipeInternalParameters.PIPE_INTERNAL_RHO, PipeInternalParameters.PIPE_INTERNAL_RHO_O : Family = 8
                Case PipeInternalParameters.PIPE_INTERNAL_MDOT : Family = 5
                Case PipeInternalParameters.PIPE_INTERNAL_X : Family = 0
                Case PipeInternalParameters.PIPE_INTERNAL_MU : Family = 19
                Case PipeInternalParameters.PIPE_INTERNAL_HCONV_EXT, PipeInternalParameters.PIPE_INTERNAL_HCONV_INT, PipeInternalParameters.PIPE_INTERNAL_U_TOT : Family = 17
                Case PipeInternalParameters.PIPE_INTERNAL_KT : Family = 15
                Case PipeInternalParameters.PIPE_INTERNAL_Q : Family = 25
                Case Else : Family = -1
            End Select
            Return New PipeInternalParamInfo With {.UnitType = Family}
        End Get
    End Property

End Module

Module ApplicationDef

    Friend Enum YesNoEnum
        No = 0
        Yes = 1
    End Enum

End Module
