Option Explicit On

Imports NationalInstruments.Analysis
Imports NationalInstruments
Imports NationalInstruments.Analysis.Dsp
Imports NationalInstruments.Analysis.Dsp.Filters
Imports System.Math

''' <summary>
''' Module-level state shared by every PFA routine. CalculatePulsationSetupVariables and then
''' CalculateSectionPipesVariables must run before any pulse, filter or FFT, because those read the
''' block sizes and sample rates set there.
''' </summary>
Friend Module PFA_Mod
    'the user selection on the ribbon bar
    Friend frmPFAFloat As New System.Windows.Forms.Form
    Friend Enum ExcitePumpFreqCellTypeEnum
        Unavailable = -1
        NotSelected = 0
        Selected = 1
    End Enum
    Private mvarUserFreqSelectionList As New List(Of String)  'comes back as pipenumber,sectionNum, i.e. 50,7

    Private mvarPeakMagnitude As Double 'magnitude of pulse
    Private mvardta As Double 'increment in time for dta
    Private mvardtb As Double 'increment in time for dtb
    Private mvardtc As Double 'increment in time dpressure data
    Private mvarTmin As Double 'minimum block size for dtb
    Private mvarT1 As Double 'multiple of mvarTprime
    Private mvarPressureResponseBlockSize As Integer 'block size of the pressure response
    Private mvarPressureResponseSampleRate As Double 'sample rate of the pressure response
    Private mvarTprime As Double 'used to map the pulse into the pressure response
    Private mvarTc As Double 'cutoff period
    Private mvarForcingFunctionBlockSize As Integer 'corresponds to mvarTprime
    Private mvarForcingFunctionSampleRate As Single 'based on dtb, corresponds to mvarFRF's sample rate
    Private mvarDecimatedBlockSize As Integer 'size of data as saved to the output file
    Private mvarDecimatedSampleRate As Single 'corresponds to the output file values
    Private mvarInitialSteadyStateFlow As Single 'initial upstream flow; corresponds to the opening of the output file
    Private mvarDecimationFactor As Integer 'used to decimate the data from the binary file
    Private mvarChangeHarmonicHeaders As Boolean = False
    Private FrequencyResponseDataTable As DataTable 'datatable to store the FRF output
    Private UserSelectedFrequencyGraphPointsDataTable As DataTable 'datatable to store the users graph selections
    Private mvarPulseStartTimeInUnits As Double 'start time of the pulse in the solver units (e.g. hours)
    Private mvarSteadyStateFlowInUnits As Double 'steady-state flow in the preferred units for the scenario; also as internally set units (not preferred) in the SolverUnits
    Private mvarPulseMagnitudeInUnits As Double 'magnitude of the pulse expressed in the standard units

    Friend Property ChangeHarmonicHeaders() As Boolean
        Get
            Return mvarChangeHarmonicHeaders
        End Get
        Set(ByVal Value As Boolean)
            mvarChangeHarmonicHeaders = Value
        End Set
    End Property

#Region " Routines that implement Module-level variables as Read-Only variables "
    Friend ReadOnly Property PeakMagnitude() As Double
        Get
            Return mvarPeakMagnitude
        End Get
    End Property
    Friend ReadOnly Property dta() As Single
        Get
            Return mvardta
        End Get
    End Property
    Friend ReadOnly Property dtb() As Single
        Get
            Return mvardtb
        End Get
    End Property
    Friend ReadOnly Property ForcingFunctionBlockSize() As Integer
        Get
            Return mvarForcingFunctionBlockSize
        End Get
    End Property
    Friend ReadOnly Property ForcingFunctionSampleRate() As Single
        Get
            Return mvarForcingFunctionSampleRate
        End Get
    End Property
    Friend ReadOnly Property DecimationFactor() As Integer
        Get
            Return mvarDecimationFactor
        End Get
    End Property
    ''' <summary>
    ''' This, Tmin, Tprime and T1 return Integer, so the Double field is rounded on the way out,
    ''' with halves going to the even number (2.5 reads as 2, 3.5 as 4).
    ''' </summary>
    Friend ReadOnly Property dtc() As Integer
        Get
            Return mvardtc
        End Get
    End Property
    Friend ReadOnly Property Tmin() As Integer
        Get
            Return mvarTmin
        End Get
    End Property
    Friend ReadOnly Property Tprime() As Integer
        Get
            Return mvarTprime
        End Get
    End Property
    Friend ReadOnly Property T1() As Integer
        Get
            Return mvarT1
        End Get
    End Property
    Friend ReadOnly Property Tc() As Single
        Get
            Return mvarTc
        End Get
    End Property
    Friend ReadOnly Property DecimationSampleRate() As Single
        Get 'mvarPressureResponseSampleRate
            Return mvarPressureResponseSampleRate
        End Get
    End Property
    Friend ReadOnly Property DecimationBlockSize() As Integer
        Get 'mvarPressureResponseBlockSize, not mvarDecimatedBlockSize
            Return mvarPressureResponseBlockSize
        End Get
    End Property
    Friend ReadOnly Property PressureResponseBlockSize() As Integer
        Get
            Return mvarPressureResponseBlockSize
        End Get
    End Property
    Friend ReadOnly Property PressureResponseSampleRate() As Single
        Get
            Return mvarPressureResponseSampleRate
        End Get
    End Property
    Friend ReadOnly Property GetSteadyStateFlow() As Single
        Get
            Return mvarInitialSteadyStateFlow
        End Get
    End Property
#End Region 'these routines implement module-level variables; required because of inter-module variable

#Region "Variable Set-up and Calculations"
    ''' <summary>
    ''' Only a fixed-flow pump, or a FLOW junction of FlowType 0 or 1, updates the steady flow. Any
    ''' other case, or a tag of 0 or less, keeps the previous value, which is 0 before the first
    ''' call. The pulse magnitude units are overwritten with the junction's units so the magnitude
    ''' and the flow share units.
    ''' </summary>
    Friend Sub CopySteadyStateFlowFromJunction()

        'Copy the steady state flow from the junction data, not the user selecting it. This should always match the first timestep of the junction simulation outputs otherwise the PFA analysis cannot be run.

        If ComponentData.PFAParameters.PFAPulseLocationTag > 0 Then
            If JctObj(JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag)) IsNot Nothing Then
                With JctObj(JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag))
                    Select Case .JctType
                        Case JunctionTypes.jnctypPUMP
                            If .JPump.IsFixedFlowPump Then
                                mvarInitialSteadyStateFlow = .JPump.DesignFlowHead
                                ComponentData.PFAParameters.PFAPulseMagnitudeUnits = .JPump.DesignFlowHeadUnits
                            End If
                        Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                            With .JFlowKnown
                                Select Case .FlowType
                                    Case Is = 0, Is = 1
                                        mvarInitialSteadyStateFlow = .Flow
                                        ComponentData.PFAParameters.PFAPulseMagnitudeUnits = .FlowUnits
                                End Select
                            End With
                    End Select
                End With
            End If
        End If
    End Sub

    Friend Sub CalculatePulseMagnitude(ByRef PFAData As ComponentData.PFAParamsStruct)

        CopySteadyStateFlowFromJunction()

        Select Case PFAData.PFAPulseMagnitudeType
            ' Flow-2X makes the magnitude twice the steady flow, so 100 gives 200; -1 in the user
            ' value marks it unused.
            Case Is = ComponentData.pfapulsemagnitudetypeEnum.pfapulsemagnitudetypeFlow2X 'Flow-2X
                PFAData.PFAPulseMagnitudeValue = 2 * mvarInitialSteadyStateFlow
                PFAData.PFAUserPulseMagnitudeValue = -1
            Case Is = ComponentData.pfapulsemagnitudetypeEnum.pfapulsemagnitudetypeUser 'User
                ' The user value is an increment on the steady flow, so 30 on 100 gives 130. A
                ' negative user value sets the magnitude to -1.
                If PFAData.PFAUserPulseMagnitudeValue >= 0 Then
                    PFAData.PFAPulseMagnitudeValue = PFAData.PFAUserPulseMagnitudeValue + mvarInitialSteadyStateFlow
                Else
                    PFAData.PFAPulseMagnitudeValue = -1
                End If
        End Select

    End Sub

    Friend Sub CalculateCutoffFrequency(ByRef PFAData As ComponentData.PFAParamsStruct)
        Select Case PFAData.PFACutoffFequencyType
            Case Is = ComponentData.pfacutofftypeEnum.pfacutofftypeUser
                'nothing required, use user-specification directly
            Case Is = ComponentData.pfacutofftypeEnum.pfacutofftypePDPump
                ' The PD pump cutoff is 6 × heads × speed × (1 + buffer/100) / 60. For example, 2
                ' heads at 300 rpm with a 10% buffer give 6 × 2 × 330 / 60 = 66 Hz. Invalid inputs
                ' set -1 so callers can test for a non-positive cutoff; the user cutoff type is
                ' left as entered.
                If PFAData.PFAPumpNumHeads < 1 Or PFAData.PFAPumpSpeed <= 0 Or PFAData.PFAPumpSpeedBuffer < 0 Then
                    PFAData.PFACutoffFrequency = -1.0
                Else
                    PFAData.PFACutoffFrequency = ((6 * PFAData.PFAPumpNumHeads) * (PFAData.PFAPumpSpeed + PFAData.PFAPumpSpeed * PFAData.PFAPumpSpeedBuffer / 100.0F)) / 60.0F
                End If
        End Select
    End Sub

    Friend Sub CalculatePulsationSetupVariables(ByRef PFAData As ComponentData.PFAParamsStruct)

        Dim returnVal As Integer

        'determine the cutoff frequency
        CalculateCutoffFrequency(PFAData)
        ' A non-positive cutoff leaves mvardta at its previous value. Otherwise mvardta is half
        ' the cutoff period: 66 Hz gives about 0.00758 s.
        If PFAData.PFACutoffFrequency <= 0 Then
        Else
            'calc mvardta based on the Nyquist Frequency
            mvardta = 1 / (2 * PFAData.PFACutoffFrequency)
        End If
        ' Tmin and Tprime are fixed at 60 and do not depend on the cutoff.
        mvarTmin = 60

        'calculate the tprime value
        mvarTprime = mvarTmin

        'peak magnitude
        CalculatePulseMagnitude(PFAData)

    End Sub
    'VariableSet-up is the minimum function to call after CalculatePulsationSetupVariables; but in-turn this is called by the RefreshData method
    Friend Sub CalculateSectionPipesVariables()
        'based on these numbers, use these previous ones to calculate dtb
        With ComponentData.TransientControl
            ' The forcing function and the pressure response share the simulation's step: 0.001 s
            ' gives 1000 Hz and TotalTimeSteps samples. Decimation is forced to 1 so the two
            ' blocks match.
            mvardtb = .TimeStepSeconds
            mvarForcingFunctionSampleRate = CSng(1 / mvardtb)
            mvarForcingFunctionBlockSize = ComponentData.TransientControl.TotalTimeSteps 'correct block size implementation
            mvarDecimationFactor = 1
            mvarPressureResponseBlockSize = mvarForcingFunctionBlockSize
            mvarPressureResponseSampleRate = 1 / .TimeStepSeconds
        End With

    End Sub
    ''' <summary>
    ''' Builds a two-sample rectangular pulse starting at the first sample at or after the start
    ''' time. For graphs it holds absolute flows: steady, then the pulse magnitude, then steady. For
    ''' processing it holds the deviation from steady: 0, then magnitude − steady, then 0, so the
    ''' spectrum sees only the disturbance.
    ''' </summary>
    Friend Function GeneratePulse(ByVal FlowUnits As String, Optional ByVal IsForGraph As Boolean = False) As RawDataSet
        Dim ReturnSet As New RawDataSet
        Dim CheckPulse As Boolean = False
        ' Counts down once per pulse sample, so the pulse spans exactly two samples. With a 0.01
        ' step and a start of 0.05, those are the samples at 0.05 and 0.06.
        Dim PulseEndCounter As Integer = 2
        Dim sSingle As Single
        Dim timeindex As Integer
        Dim thisJunction As JunctionCommon

        ' prepare the dataset...
        With ReturnSet
            .ResetNumYGroups(1)
            .XUnits = ComponentData.TransientControl.TimeStepUnits
            .YUnits(1) = FlowUnits
        End With

        'cool new data-based conversions!
        sSingle = CSng(ComponentData.PFAParameters.PFAPulseStartTime * GetConversionFactor(Units.whTimeUnit, ComponentData.PFAParameters.PFAPulseStartTimeUnits, ComponentData.TransientControl.TimeStepUnits))
        ' Passing through Single and its text keeps the start time at Single precision, the same
        ' precision as the Single sample times it is compared with below.
        mvarPulseStartTimeInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)

        ' get the solver values
        thisJunction = JctObj(JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag))
        'there is a difference between the steady-state flow we entered into the module when we first setup the steady-state flows
        'and the steady-state flow of the model at this time...
        'the pulse is now relative to the current steady-state flow (difference from a value)
        Select Case thisJunction.JctType

            ' Other junction types, and pumps that are not fixed-flow, keep the in-units values
            ' from the previous call.
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                With thisJunction.JFlowKnown
                    'take care of any units conversions
                    Select Case .FlowType
                        ' FlowType 0 converts through the mass-unit table and FlowType 1 through
                        ' the actual-volume table. Pumps below map PumpType 1 and 2 the same way.
                        Case 0  'mass rate
                            sSingle = CSng(mvarInitialSteadyStateFlow * GetConversionFactor(Units.massUnit, .FlowUnits, FlowUnits))
                            mvarSteadyStateFlowInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                            sSingle = CSng(ComponentData.PFAParameters.PFAPulseMagnitudeValue * GetConversionFactor(Units.massUnit, .FlowUnits, FlowUnits))
                            mvarPulseMagnitudeInUnits = CommonNumbers.CDouble(CStr(sSingle), False, False)
                        Case 1    'std versus actual
                            sSingle = CSng(mvarInitialSteadyStateFlow * GetConversionFactor(Units.volActUnit, .FlowUnits, FlowUnits))
                            mvarSteadyStateFlowInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                            sSingle = CSng(ComponentData.PFAParameters.PFAPulseMagnitudeValue * GetConversionFactor(Units.volActUnit, .FlowUnits, FlowUnits))
                            mvarPulseMagnitudeInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                    End Select
                End With
            Case JunctionTypes.jnctypPUMP

                With thisJunction.JPump
                    If .IsFixedFlowPump Then
                        Select Case .PumpType
                            Case 1 'flow rate
                                sSingle = CSng(mvarInitialSteadyStateFlow * GetConversionFactor(Units.massUnit, .DesignFlowHeadUnits, FlowUnits))
                                mvarSteadyStateFlowInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                                sSingle = CSng((ComponentData.PFAParameters.PFAPulseMagnitudeValue.ToString * GetConversionFactor(Units.massUnit, .DesignFlowHeadUnits, FlowUnits)))
                                mvarPulseMagnitudeInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                            Case 2 'volume rate (assume actual flow)
                                sSingle = CSng(mvarInitialSteadyStateFlow * GetConversionFactor(Units.volActUnit, .DesignFlowHeadUnits, FlowUnits))
                                mvarSteadyStateFlowInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                                sSingle = CSng(ComponentData.PFAParameters.PFAPulseMagnitudeValue * GetConversionFactor(Units.volActUnit, .DesignFlowHeadUnits, FlowUnits))
                                mvarPulseMagnitudeInUnits = CommonNumbers.CDouble(sSingle.ToString, False, False)
                        End Select
                    End If
                End With
        End Select

        ' A start time of 0 is moved to one step, so the first sample stays steady and the pulse
        ' falls on samples 1 and 2.
        If mvarPulseStartTimeInUnits = 0.0 Then
            mvarPulseStartTimeInUnits = CommonNumbers.CDouble(ComponentData.TransientControl.TimeStep.ToString, False, False)
        End If

        If IsForGraph Then

            ' for graphing the pulse, we may need only create as many points as is needed to draw it... also, save off the 
            ' steady-state flow and pulse that are being put into the module
            ReturnSet.ReDimNumRows(ComponentData.TransientControl.TotalTimeSteps, False, False)
            With ComponentData.TransientControl
                For timeindex = 0 To .TotalTimeSteps - 1
                    Dim timeInequality As Single = timeindex * .TimeStep
                    Select Case timeInequality
                        Case Is < mvarPulseStartTimeInUnits
                            ReturnSet.AddXYData(timeindex * .TimeStep, CommonNumbers.CSingle(mvarSteadyStateFlowInUnits.ToString, False, False), 1, timeindex + 1, False)
                        Case Is >= mvarPulseStartTimeInUnits
                            If CheckPulse = False Then
                                ReturnSet.AddXYData(timeindex * .TimeStep, CommonNumbers.CSingle(mvarPulseMagnitudeInUnits.ToString, False, False), 1, timeindex + 1, False)

                                PulseEndCounter -= 1
                                If PulseEndCounter = 0 Then
                                    CheckPulse = True
                                End If
                            Else
                                ReturnSet.AddXYData(timeindex * .TimeStep, CommonNumbers.CSingle(mvarSteadyStateFlowInUnits.ToString, False, False), 1, timeindex + 1, False)
                            End If
                    End Select
                Next timeindex
            End With 'for when we are creating a graph
        Else
            ' if the forcing function is being created for processing we need the complete thing and it better match
            ReturnSet.ReDimNumRows(mvarForcingFunctionBlockSize, False, False)
            With ComponentData.TransientControl
                ' The row count here is mvarForcingFunctionBlockSize, while graphs use
                ' TotalTimeSteps. The two match after CalculateSectionPipesVariables unless a
                ' later SetPFAParamsForOPS call changes the block size.
                For timeindex = 0 To mvarForcingFunctionBlockSize - 1
                    Dim timeInequality As Single = timeindex * .TimeStep
                    Select Case timeInequality
                        Case Is < mvarPulseStartTimeInUnits
                            ReturnSet.AddXYData(timeindex * .TimeStep, 0.0F, 1, timeindex + 1, False)
                        Case Is >= mvarPulseStartTimeInUnits
                            If CheckPulse = False Then
                                ReturnSet.AddXYData(timeindex * .TimeStep, CommonNumbers.CSingle(mvarPulseMagnitudeInUnits.ToString, False, False) - CommonNumbers.CSingle(mvarSteadyStateFlowInUnits.ToString, False, False), 1, timeindex + 1, False)

                                PulseEndCounter -= 1
                                If PulseEndCounter = 0 Then
                                    CheckPulse = True
                                End If
                            Else
                                ReturnSet.AddXYData(timeindex * .TimeStep, 0.0F, 1, timeindex + 1, False)
                            End If
                    End Select
                Next timeindex
            End With 'for all other non-graphing cases
        End If

        Return ReturnSet

    End Function
    ''' <summary>
    ''' Returns one row per input point covering the full spectrum, mirrored upper half included.
    ''' Frequencies use the module's forcing-function rate and block size, not the input length, so
    ''' the axis is right only when the input has mvarForcingFunctionBlockSize points. For example,
    ''' 1000 points at 1000 Hz put bin k at k Hz.
    ''' </summary>
    Friend Function FFTPulse(ByVal RawDataSetIn As RawDataSet) As CodeBase.RawDataSet
        'This is unique and a bit non-standard. In the 
        'Pressure Field work, Innovation and All Available Transient Data 
        'were each processed differntly. In the original work one had to do 
        'FFT, LowPass Filter, Products, then took the final result.
        'In the Pressure field we did FFT on Innovation and Available Transient
        'Data results; while in the prior work this was the 
        'default (the GeneratedUForcingFunction within the Pulsation Module)
        'Therefore, there are two more pairs of routines here 
        'PerformFFTonUFunction_Step1, and _Step2 for both Innovation
        'and Available Transient Data, and likewise for PerformLPFOnYFunction_Step1,
        '_Step2. This allows one to follow (and use) the Pressure Field work
        'steps, assuming that several of these routines will become a part of the
        'standard analysis suite.

        ' create something to catch the output
        Dim ReturnCodeBasedFFT As New RawDataSet

        ' for later FFT calculations (get some working variables)
        Dim dblFreq As Double
        Dim dblMagnitude As Double
        Dim dblPower As Double


        'set up the array so we can use it in the FFT
        Dim ComplexDataArray(RawDataSetIn.NumDataPoints - 1) As ComplexDouble
        Dim TempYValues As Single()
        ' The Single values pass through their string form into Double, so each Double holds the
        ' Single's short decimal text: 0.1F becomes 0.1, not 0.100000001490116.
        Dim YValuesDouble(RawDataSetIn.NumDataPoints - 1) As Double
        ' The imaginary parts stay zero because the input signal is real.
        Dim ImaginaryInputCBias(RawDataSetIn.NumDataPoints - 1) As Double


        'get the data for the y value
        RawDataSetIn.GetYDataIntoArray(1, TempYValues, 1, 0, -1, True)

        'now transform it to double
        YValuesDouble = Array.ConvertAll(TempYValues, Function(x) Double.Parse(x))
        'clear the array for useage
        TempYValues = Nothing

        'combine the two arrays into the complex array
        ComplexDataArray = ComplexDouble.ComposeArray(YValuesDouble, ImaginaryInputCBias)

        'perform the FFT on the data arrays
        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        'format the FFT return data
        With ReturnCodeBasedFFT
            .ResetNumYGroups(1)
            .XUnits = "Hz"
            .YUnits(1) = RawDataSetIn.YUnits(1)
            .ReDimNumRows(ComplexDataArray.Length, False, False)
        End With 'ReturnCodeBasedFFT


        'store the data in the data matrix
        For FreqIndex = 0 To ComplexDataArray.Length - 1

            dblFreq = ((FreqIndex * mvarForcingFunctionSampleRate) / mvarForcingFunctionBlockSize)
            dblMagnitude = ComplexDataArray(FreqIndex).Magnitude
            ' Scaling by 2/N makes a sine of amplitude A that fills whole cycles read A at its
            ' bin; the DC bin reads twice the mean.
            dblPower = ((2 / CDbl(mvarForcingFunctionBlockSize)) * dblMagnitude)

            ReturnCodeBasedFFT.AddXYData(dblFreq, dblPower, 1, FreqIndex + 1, False)

        Next FreqIndex

        'return the data
        Return ReturnCodeBasedFFT

    End Function
    Friend Function LPF(ByRef TimeDomainFunction As RawDataSet, ByVal FlowUnits As String, Optional ByVal ThisIsOPSForcingFunction As Boolean = False) As CodeBase.RawDataSet

        'This is one instance that we will NOT use the common workspace variable solver definitions for the pulse and preceding constant. This strategy removes the conversion losses that are affecting the analysis. The OPS will require these values in the common solver units, and for the solver, we are using the conversions so that is OK.

        'initialize the lowpass filter; the type is Chebyshev (Type I)
        Dim LowPassFilter As New ChebyshevLowpassFilter(ComponentData.PFAParameters.PFAFilterOrder, _
            ForcingFunctionSampleRate, ComponentData.PFAParameters.PFACutoffFrequency, ComponentData.PFAParameters.PFAFilterRipple)

        'set up the array so that we can assign data the array from the DataTable
        Dim mvarTimeDoubleDomainFunction(TimeDomainFunction.NumDataPoints - 1) As Double
        Dim FilteredData() As Double
        Dim ReturnLPF As New RawDataSet

        'populate the mvarTimeDoubleDomainFunction array with double values from the TimeDomainFunction
        'this prevents the loss of precision and the need to cast the elements of the TimeDomainFunction.YArray

        'get the data for the y value
        Dim TempYValues As Single()
        TimeDomainFunction.GetYDataIntoArray(1, TempYValues, 1, 0, -1, True)

        'now transform it to double
        mvarTimeDoubleDomainFunction = Array.ConvertAll(TempYValues, Function(x) Double.Parse(x))

        'filter the data in the TimeDomainFunction Array
        FilteredData = LowPassFilter.FilterData(mvarTimeDoubleDomainFunction)

        'prepare the dataset...
        With ReturnLPF
            .ResetNumYGroups(1)
            .XUnits = ComponentData.TransientControl.TimeStepUnits
            .YUnits(1) = FlowUnits

            ' this is the special case where we want the same number of points for the forcing function
            If ThisIsOPSForcingFunction Then
                .ReDimNumRows(TimeDomainFunction.NumDataPoints, False, False)
            Else
                .ReDimNumRows(ComponentData.TransientControl.TotalTimeSteps, False, False)
            End If
        End With
        If ThisIsOPSForcingFunction Then

            For Index = 0 To (TimeDomainFunction.NumDataPoints - 1)
                ' The input's X values are kept; only Y changes.
                ReturnLPF.AddXYData(TimeDomainFunction.XValue(Index + 1), CSng(FilteredData(Index)), 1, Index + 1, True)
            Next Index

        Else 'if (forcing function, not the OPS case)

            ' We want the full forcing function...

            For counter = 0 To ComponentData.TransientControl.TotalTimeSteps - 1

                Dim timeInequality As Double = (counter * ComponentData.TransientControl.TimeStep)

                'pulse steady state
                Select Case timeInequality
                    ' Samples inside the forcing-function block get the filtered deviation plus
                    ' the steady flow; later samples hold the steady flow. The output therefore
                    ' always has TotalTimeSteps rows, and the input must hold at least as many
                    ' points as the block.
                    Case Is <= ((mvarForcingFunctionBlockSize - 1) * ComponentData.TransientControl.TimeStep)
                        ' The round trips through Single text keep the sum at Single precision.
                        Dim newdataindex As Double = CommonNumbers.CSingle(FilteredData(counter).ToString, False, False) + CommonNumbers.CSingle(mvarSteadyStateFlowInUnits.ToString, False, False)
                        ReturnLPF.AddXYData(CommonNumbers.CSingle(timeInequality.ToString, False, False), CommonNumbers.CSingle(newdataindex.ToString, False, False), 1, counter + 1, False)

                    Case Else 'timeInequality > ((mvarForcingFunctionBlockSize - 1) * ComponentData.TransientControl.TimeStep)
                        ReturnLPF.AddXYData(CommonNumbers.CSingle(timeInequality.ToString, False, False), CommonNumbers.CSingle(mvarSteadyStateFlowInUnits.ToString, False, False), 1, counter + 1, False)

                End Select 'at the end of the pulse

            Next counter

        End If

        Return ReturnLPF
    End Function

    ''' <summary>
    ''' Works like FFTPulse, but the spectrum is always mvarForcingFunctionBlockSize bins long and
    ''' is labelled in the preferred pressure units.
    ''' </summary>
    Friend Function FFTLPF(ByVal RawDataSetIn As CodeBase.RawDataSet) As CodeBase.RawDataSet

        'This is unique and a bit non-standard. In the 
        'Pressure Field work, Innovation and All Available Transient Data 
        'were each processed differntly. In the original work one had to do 
        'FFT, LowPass Filter, Products, then took the final result.
        'In the Pressure field we did FFT on Innovation and Available Transient
        'Data results; while in the prior work this was the 
        'default (the GeneratedUForcingFunction within the Pulsation Module)
        'Therefore, there are two more pairs of routines here 
        'PerformFFTonUFunction_Step1, and _Step2 for both Innovation
        'and Available Transient Data, and likewise for PerformLPFOnYFunction_Step1,
        '_Step2. This allows one to follow (and use) the Pressure Field work
        'steps, assuming that several of these routines will become a part of the
        'standard analysis suite.

        ' create something to catch the output
        Dim ReturnCodeBasedFFT As New RawDataSet
        Dim dblFreq As Double
        Dim dblMagnitude As Double
        Dim dblPower As Double


        'set up the array so we can use it in the FFT
        Dim ComplexDataArray(mvarForcingFunctionBlockSize - 1) As ComplexDouble
        Dim TempYValues As Single()
        Dim YValuesDouble(mvarForcingFunctionBlockSize - 1) As Double
        Dim ImaginaryInputCBias(mvarForcingFunctionBlockSize - 1) As Double

        'get the data for the y value
        RawDataSetIn.GetYDataIntoArray(1, TempYValues, 1, mvarForcingFunctionBlockSize, -1, True)

        'now transform it to double
        YValuesDouble = Array.ConvertAll(TempYValues, Function(x) Double.Parse(x))
        'clear the array for useage
        TempYValues = Nothing

        'combine the two arrays into the complex array
        ComplexDataArray = ComplexDouble.ComposeArray(YValuesDouble, ImaginaryInputCBias)

        'perform the FFT on the data arrays
        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        'format the FFT return data
        With ReturnCodeBasedFFT
            .ResetNumYGroups(1)
            .XUnits = "Hz"
            .YUnits(1) = ComponentData.GetPreferredPressureUnits(1, False)
            .ReDimNumRows(mvarForcingFunctionBlockSize, False, False)
        End With

        'store the data in the data matrix
        For FreqIndex = 0 To mvarForcingFunctionBlockSize - 1

            dblFreq = ((FreqIndex * mvarForcingFunctionSampleRate) / mvarForcingFunctionBlockSize)
            dblMagnitude = ComplexDataArray(FreqIndex).Magnitude
            dblPower = ((2 / CDbl(mvarForcingFunctionBlockSize)) * dblMagnitude)

            ReturnCodeBasedFFT.AddXYData(dblFreq, dblPower, 1, FreqIndex + 1, False)

        Next FreqIndex

        'return the data
        Return ReturnCodeBasedFFT

    End Function

    ''' <summary>
    ''' Scenario type 0 takes the pressure-response block and rate; any other type takes the
    ''' forcing-function ones. After CalculateSectionPipesVariables the two pairs are equal. The
    ''' lists are appended to, never cleared.
    ''' </summary>
    Friend Sub FFTPSIForGraphing(ByVal DataToFFTIn() As Single, ByRef FrequencyList As List(Of Double), ByRef MagnitudeList As List(Of Double), Optional ByRef ComplexDataArrayReturned() As ComplexDouble = Nothing)
        'this is another version of the PerformFFTonUFunction_Step2 method for the transient data

        Dim NumPts As Integer
        Dim dblSampleRate As Double

        ' this works for the steady-state section now
        If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 Then
            NumPts = mvarPressureResponseBlockSize
            dblSampleRate = mvarPressureResponseSampleRate
        Else
            NumPts = mvarForcingFunctionBlockSize
            dblSampleRate = mvarForcingFunctionSampleRate
        End If

        Dim PFACodeBasedFFT As New RawDataSet           'DataSet class object which holds frequency[0] and corresponding magnitude[1] of the original signal
        Dim dblMagnitude As Double
        Dim ComplexDataArray(NumPts - 1) As ComplexDouble
        Dim YValueAndImaginaryInputC(NumPts - 1) As Double
        Dim YValueAndImaginaryInputCBias(DataToFFTIn.Length - 1) As Double
        Dim ImaginaryInputCBias(NumPts - 1) As Double

        YValueAndImaginaryInputCBias = Array.ConvertAll(DataToFFTIn, Function(x) Double.Parse(x))
        DataToFFTIn = Nothing 'save memory

        ' Element 0 of the input is skipped, so the input needs at least NumPts + 1 values;
        ' otherwise Array.Copy throws ArgumentException.
        Array.Copy(YValueAndImaginaryInputCBias, 1, YValueAndImaginaryInputC, 0, NumPts)

        YValueAndImaginaryInputCBias = Nothing

        'NB: the fft is called by passing the output from the arraygroup...
        ComplexDataArray = ComplexDouble.ComposeArray(YValueAndImaginaryInputC, ImaginaryInputCBias)
        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        ' The raw spectrum is handed back so callers can divide one spectrum by another bin by
        ' bin.
        ComplexDataArrayReturned = ComplexDataArray

        'store all the data in the data matrix
        For FreqIndex = 0 To NumPts - 1

            FrequencyList.Add((FreqIndex * dblSampleRate) / NumPts)
            dblMagnitude = ComplexDataArray(FreqIndex).Magnitude

            MagnitudeList.Add((2 / NumPts) * dblMagnitude)

        Next FreqIndex

    End Sub


    ''' <summary>
    ''' The sample rate comes straight from TimeStepSeconds. Input element 0 and the last element
    ''' are left out. For example, an array of 1001 values gives NumPts = 1000 and a 999-point FFT
    ''' of elements 1 to 999, with bins spaced rate/999.
    ''' </summary>
    Friend Sub FFTPressureWave_API618(ByVal DataToFFTIn() As Single, ByRef FrequencyList As List(Of Double), ByRef AmplitudeList As List(Of Double))

        Dim NumPts As Integer
        Dim dblSampleRate As Double

        dblSampleRate = 1 / ComponentData.TransientControl.TimeStepSeconds
        NumPts = DataToFFTIn.Length - 1

        Dim ComplexDataArray(NumPts - 2) As ComplexDouble
        Dim YValueAndImaginaryInputC(NumPts - 2) As Double
        Dim YValueAndImaginaryInputCBias(NumPts - 2) As Double
        Dim ImaginaryInputCBias(NumPts - 2) As Double

        YValueAndImaginaryInputCBias = Array.ConvertAll(DataToFFTIn, Function(x) Double.Parse(x))
        DataToFFTIn = Nothing 'save memory

        Array.Copy(YValueAndImaginaryInputCBias, 1, YValueAndImaginaryInputC, 0, NumPts - 1)
        YValueAndImaginaryInputCBias = Nothing

        ComplexDataArray = ComplexDouble.ComposeArray(YValueAndImaginaryInputC, ImaginaryInputCBias)

        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        Dim dblMagnitude As Double

        'we lose the last data point based on the algorithm
        For Index = 0 To NumPts - 2

            'assume no data at the input frequency of 0 (just throw away the first point)
            'we are not given the DC portion of the data in the file
            FrequencyList.Add((Index * dblSampleRate) / (NumPts - 1))
            dblMagnitude = ComplexDataArray(Index).Magnitude
            AmplitudeList.Add((2 / (NumPts - 1)) * dblMagnitude)

        Next Index

    End Sub

    ''' <summary>
    ''' For scenario type 0 it returns without adding anything, so callers see empty lists.
    ''' Otherwise it uses the forcing-function block and rate and skips input element 0, so the
    ''' input needs block + 1 values; CheckAPI674 passes TotalTimeSteps + 1.
    ''' </summary>
    Friend Sub FFTPressureWave_API674(ByVal DataToFFTIn() As Single, ByRef FrequencyList As List(Of Double), ByRef AmplitudeList As List(Of Double))

        Dim NumPts As Integer
        Dim dblSampleRate As Double
        Dim PFACodeBasedFFT As New RawDataSet

        If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 Then
            Exit Sub
        Else
            NumPts = mvarForcingFunctionBlockSize
            dblSampleRate = mvarForcingFunctionSampleRate
        End If

        Dim dblMagnitude As Double
        Dim ComplexDataArray(NumPts - 1) As ComplexDouble
        Dim YValueAndImaginaryInputC(NumPts - 1) As Double
        Dim YValueAndImaginaryInputCBias(DataToFFTIn.Length - 1) As Double
        Dim ImaginaryInputCBias(NumPts - 1) As Double

        YValueAndImaginaryInputCBias = Array.ConvertAll(DataToFFTIn, Function(x) Double.Parse(x))
        DataToFFTIn = Nothing 'save memory

        Array.Copy(YValueAndImaginaryInputCBias, 1, YValueAndImaginaryInputC, 0, NumPts)
        YValueAndImaginaryInputCBias = Nothing

        ComplexDataArray = ComplexDouble.ComposeArray(YValueAndImaginaryInputC, ImaginaryInputCBias)

        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        For FreqIndex = 0 To NumPts - 1

            'assume no data at the input frequency of 0 (just throw away the first point)
            FrequencyList.Add((FreqIndex * dblSampleRate) / NumPts)
            dblMagnitude = ComplexDataArray(FreqIndex).Magnitude
            AmplitudeList.Add((2 / NumPts) * dblMagnitude)

        Next FreqIndex

    End Sub

    ''' <summary>
    ''' Same as FFTPSIForGraphing: the input is an output-file range (element 0 unused), so
    ''' copying starts at element 1 and the flow spectrum stays in step with the pressure spectrum.
    ''' </summary>
    Friend Sub FFTForcingFunctionForGraphing(ByVal DataToFFTIn() As Single, ByRef FrequencyList As List(Of Double), ByRef MagnitudeList As List(Of Double), ByRef ComplexDataArrayReturned() As ComplexDouble)

        'this is another version of the PerformFFTonUFunction_Step2 method for the transient data

        Dim dblSampleRate As Double
        Dim NumPts As Integer
        ' this works for the steady-state section now
        If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 Then
            NumPts = mvarPressureResponseBlockSize
            dblSampleRate = mvarPressureResponseSampleRate
        Else
            NumPts = mvarForcingFunctionBlockSize
            dblSampleRate = mvarForcingFunctionSampleRate
        End If
        Dim dblMagnitude As Double
        Dim ComplexDataArray(NumPts - 1) As ComplexDouble
        Dim YValueAndImaginaryInputC(NumPts - 1) As Double
        Dim YValueAndImaginaryInputCBias(DataToFFTIn.Length - 1) As Double
        Dim ImaginaryInputCBias(NumPts - 1) As Double

        YValueAndImaginaryInputCBias = Array.ConvertAll(DataToFFTIn, Function(x) Double.Parse(x))
        DataToFFTIn = Nothing 'save memory

        Array.Copy(YValueAndImaginaryInputCBias, 1, YValueAndImaginaryInputC, 0, NumPts)
        YValueAndImaginaryInputCBias = Nothing

        ComplexDataArray = ComplexDouble.ComposeArray(YValueAndImaginaryInputC, ImaginaryInputCBias)

        NationalInstruments.Analysis.Dsp.Transforms.Fft(ComplexDataArray)

        ComplexDataArrayReturned = ComplexDataArray

        'just store all the data for now
        For FreqIndex = 0 To NumPts - 1

            FrequencyList.Add((FreqIndex * dblSampleRate) / NumPts)
            dblMagnitude = ComplexDataArray(FreqIndex).Magnitude
            MagnitudeList.Add((2 / NumPts) * dblMagnitude)

        Next FreqIndex

    End Sub


    ''' <summary>
    ''' The key (Pipe, Section, PointIndex) rejects duplicate rows. ProcessPipeStationPressureData
    ''' never resets its point counter between selections, so even a pipe and section listed twice
    ''' get distinct keys.
    ''' </summary>
    Friend Function InitializeFrequencyResponseDataTable() As DataTable
        Dim PipeSectionFreqRespDataTable As New DataTable

        Dim PipeNumColumn As New DataColumn("Pipe", GetType(Integer))
        Dim SectionColumn As New DataColumn("Section", GetType(Integer))
        Dim PointIndexColumn As New DataColumn("PointIndex", GetType(Integer))
        Dim XValueColumn As New DataColumn("Argument", GetType(Double))
        Dim YValueColumn As New DataColumn("Value", GetType(Double))

        PipeSectionFreqRespDataTable.Columns.Add(PipeNumColumn)
        PipeSectionFreqRespDataTable.Columns.Add(SectionColumn)
        PipeSectionFreqRespDataTable.Columns.Add(PointIndexColumn)
        PipeSectionFreqRespDataTable.Columns.Add(XValueColumn)
        PipeSectionFreqRespDataTable.Columns.Add(YValueColumn)

        PipeSectionFreqRespDataTable.PrimaryKey = New DataColumn() {PipeSectionFreqRespDataTable.Columns.Item(0), _
                                                                     PipeSectionFreqRespDataTable.Columns.Item(1), _
                                                                     PipeSectionFreqRespDataTable.Columns.Item(2)}

        Return PipeSectionFreqRespDataTable

    End Function

    ''' <summary>
    ''' FrequencyResponseDataTable must already exist, since NewRow runs before the Try;
    ''' GetPFAFrequencyData creates it. A rejected row, such as a duplicate key, makes this return
    ''' False and is left out of the table.
    ''' </summary>
    Friend Function AddRowToFrequencyResponseDataTable(ByVal pipe As Integer, ByVal section As Integer, ByVal index As Integer, ByVal x As Double, ByVal y As Double) As Boolean

        Dim NewRow As DataRow = FrequencyResponseDataTable.NewRow

        Try

            NewRow.Item(0) = pipe
            NewRow.Item(1) = section
            NewRow.Item(2) = index
            NewRow.Item(3) = x
            NewRow.Item(4) = y

            FrequencyResponseDataTable.Rows.Add(NewRow)
            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds the table from scratch on every call, then commits with AcceptChanges so every row
    ''' is in the CurrentRows state the view reads. On any exception the message is shown and
    ''' Nothing is returned.
    ''' </summary>
    Friend Function GetPFAFrequencyData(ByVal PipesAndSections As List(Of String), ByVal PressureUnits As String, ByVal FlowUnits As String) As DataView

        Try

            FrequencyResponseDataTable = InitializeFrequencyResponseDataTable() 'initialize the frequency response datatable

            Call ProcessPipeStationPressureData(PipesAndSections, PressureUnits, FlowUnits) 'write into the datatable

            FrequencyResponseDataTable.AcceptChanges() 'commit once

            'Get the data for the selected pipes in the list
            Dim view_filter As String = ""

            For Each pair In PipesAndSections

                ' Each "pipe,section" entry becomes one clause, with any leading "P" dropped. For
                ' example, "p50,7" gives "(Pipe = 50 AND Section = 7) OR". Two entries end as
                ' "(Pipe = 50 AND Section = 7) OR(Pipe = 51 AND Section = 10)" once the trailing "
                ' OR" is cut.
                Dim pipePoint As String = pair.Trim.ToUpper.Replace("P", "").Replace(",", " AND Section = ")
                view_filter = view_filter + "(Pipe = " + pipePoint + ") OR" 'will always terminate in an "OR" so the last one must be removed from the string.

            Next

            ' An empty selection keeps an empty filter, and a DataView with an empty filter shows
            ' every row.
            If view_filter = "" Then 'no pipes selected
            Else
                view_filter = view_filter.Substring(0, view_filter.Length - 3)
            End If

            Dim viewFreqRespDataTable As New DataView(FrequencyResponseDataTable, view_filter, "Pipe, Section, PointIndex", DataViewRowState.CurrentRows)

            'here, one selects the pipes and their data via a simple string: "Pipe = 50 OR Pipe = 51 AND Section = 10"
            Return viewFreqRespDataTable

        Catch ex As Exception

            Common_Mod.ShowMessage(ex, Nothing, "")

        End Try

    End Function
    ''' <summary>
    ''' For each selection, reads the static pressure history and takes its spectrum. It then stores
    ''' either the pressure magnitudes (FlowUnits "None") or |pressure ÷ flow| per bin, the flow
    ''' being mass flow at the section connected to the pulse junction. Entries are "pipe,section"
    ''' with or without the "P" prefix, as in the view filter.
    ''' </summary>
    Private Sub ProcessPipeStationPressureData(ByVal PipesAndSections As List(Of String), ByVal PressureUnits As String, ByVal FlowUnits As String) 'converted back from BuildDataTableForFrequencyResponse

        Dim pipeNumList As New List(Of Integer)
        Dim pipeIndexList As New List(Of Integer)
        Dim iCounter As Integer = 0
        Dim BlockSize As Integer
        Dim StartTime As Long
        Dim StopTime As Long
        Dim TimeStep As Single

        Dim sampleRate As Single
        Dim decimationFactor As Integer = mvarDecimationFactor

        Dim deltaFreq As Double

        For Each thing As String In PipesAndSections
            Dim pipeAndSection() As String = thing.Split(","c)
            pipeNumList.Add(CInt(pipeAndSection(0).Trim.ToUpper.Replace("P", "")))
            pipeIndexList.Add(CInt(pipeAndSection(1)))
        Next

        ' One open covers all selections; the matching close is in the Finally after the loop.
        TransOutFile.OpenFile(False, -1, False, False)
        Try

            ' for now just get pressure data (a potential division by zero error in the FFT was found otherwise)
            For mCounter = 0 To pipeNumList.Count - 1

                Dim i As Integer
                Dim pipeIndex As Integer = PipeIndexFromTag(pipeNumList.Item(mCounter))


                Dim mSection As Integer = pipeIndexList.Item(mCounter)
                Dim StartBlock As Integer = 0
                Dim EndBlock As Integer = ComponentData.TransientControl.TotalTimeSteps - 1

                ' Get parameters
                TimeStep = ComponentData.TransientControl.TimeStepSeconds

                ' List holding frequency results of FFT
                Dim ForcingFunctionFreqList As New List(Of Double)
                Dim ForcingFunctionMagnitudeList As New List(Of Double)

                Dim PumpPressureFreqList As New List(Of Double)
                Dim PumpPressureMagnitudeList As New List(Of Double)

                Dim YArray() As Single

                If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 Then
                    BlockSize = mvarPressureResponseBlockSize
                    sampleRate = mvarPressureResponseSampleRate

                Else
                    BlockSize = mvarForcingFunctionBlockSize
                    sampleRate = mvarForcingFunctionSampleRate
                    decimationFactor = 1
                End If

                Dim FFTList(BlockSize - 1) As Single
                Dim ComplexDataArrayPres(BlockSize - 1) As ComplexDouble
                Dim ComplexDataArrayWH(BlockSize - 1) As ComplexDouble


                ReDim FFTList(BlockSize - 1)
                TransOutFile.GetRangePipeXStreamValues(GlobalDeclarations.transFilePipeEnum.transFilePipePressureStatic,
                        PipeObj(pipeIndex).Number, mSection, i, YArray,
                        0, -1, StartBlock, EndBlock, PressureUnits, False, False, Nothing)

                If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 Then
                    If mvarDecimationFactor = 0 Then decimationFactor = 1

                    ' Applies only for scenario type 0 with TransientControl.Frequency = 1. Keeps
                    ' every decimationFactor-th sample: factor 2 on samples 0–9 keeps 0, 2, 4, 6 and
                    ' 8, and factor 1 copies them all.
                    If ComponentData.TransientControl.Frequency = 1 Then
                        Dim DecimatedData() As Single
                        'redim the decimation array according to the decimation factor
                        Dim IndexCounter As Integer = 0
                        ReDim DecimatedData(CInt(Int(i / decimationFactor)))


                        For count = 0 To YArray.Length - 1 Step decimationFactor
                            DecimatedData(IndexCounter) = YArray(count)
                            IndexCounter += 1
                        Next count

                        'reset the data array at this point (clean-up), assign the decimated results
                        YArray = Nothing
                        YArray = DecimatedData

                        'clean-up
                        DecimatedData = Nothing

                    End If
                End If
                'frequency and phase computation

                FFTPSIForGraphing(YArray, ForcingFunctionFreqList, ForcingFunctionMagnitudeList, ComplexDataArrayPres)

                Select Case FlowUnits
                    Case Is = "None"

                        For Index = 0 To ForcingFunctionFreqList.Count - 1

                            Dim XX As Double = ForcingFunctionFreqList.Item(Index)
                            Dim YY As Double = ForcingFunctionMagnitudeList.Item(Index)

                            AddRowToFrequencyResponseDataTable(pipeNumList.Item(mCounter), mSection, iCounter, XX, YY)

                            iCounter += 1

                        Next

                        ' Skips the flow spectrum; both branches meet again at the
                        ' frequency-resolution step.
                        GoTo SkipPumpPressureComputations

                    Case Else

                        'Calculate FRF for Pump Data (we use the scenario pump in the PFA module here)
                        Dim PipeJctIndexFromPipeIndex As Integer = JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag)

                        Dim DownstreamPipe As Integer
                        Dim DownstreamPipeSection As Integer
                        Dim dummy1 As Integer = 0
                        Dim dummy2 As Integer = -1

                        Call SolverGasTransLoop.GetConnectingPipeSectionNums(PipeJctIndexFromPipeIndex, DownstreamPipe, DownstreamPipeSection, dummy1, dummy2)

                        TransOutFile.GetRangePipeWHValues(GlobalDeclarations.transFilePipeEnum.transFilePipeMassFlow, PipeObj(DownstreamPipe).Number,
                            DownstreamPipeSection, i, FFTList, 0, -1, StartBlock, EndBlock, FlowUnits, False, False, Nothing)

                        FFTForcingFunctionForGraphing(FFTList, PumpPressureFreqList, PumpPressureMagnitudeList, ComplexDataArrayWH)

                        For index = 0 To BlockSize - 1

                            ' The bin-by-bin ratio of the pressure and flow spectra gives the pressure
                            ' response per unit flow at each frequency. Both spectra have BlockSize
                            ' bins.
                            Dim PRESS As ComplexDouble = ComplexDataArrayPres(index) / ComplexDataArrayWH(index)
                            AddRowToFrequencyResponseDataTable(pipeNumList.Item(mCounter), mSection, iCounter, ForcingFunctionFreqList.Item(index), PRESS.Magnitude)

                            iCounter += 1

                        Next

                End Select

SkipPumpPressureComputations:
                'One can get this number by answering the following design question:
                'What is the longest expected pressure pulsation duration in the circuit? All 1/rev components must have died out by this time. The longest pulse is due to the acoustic wave reflection between the pump and the "nearest" change in impedance in the direction of the pluse travel."

                If ComponentData.PFAParameters.PFAPulseSource = ComponentData.PFAPulseSourceEnum.PFAPulseSourcePDPump Then 'Assume that when source is a PD Pump, the deltaFreq is always the same. So the first value will work.
                    ' The second frequency entry equals the bin spacing, rate ÷ block size; 1000 Hz
                    ' over 1000 points gives 1 Hz. Only the first selection sets it, and at least two
                    ' bins are needed.
                    If deltaFreq = 0 Then deltaFreq = ForcingFunctionFreqList.Item(1)
                End If

            Next

        Finally
            TransOutFile.CloseFile(False)
        End Try

        If ComponentData.PFAParameters.PFAPulseSource = ComponentData.PFAPulseSourceEnum.PFAPulseSourcePDPump Then
            'update the pulsation module with the delta freq
            Dim frmt_string As String = "0." & New String("0"c, ComponentData.OutputData.Digits - 1) & "E+00"
            ' Scientific format with Digits significant figures. Digits = 4 gives "0.000E+00", so
            ' 1 Hz shows as "1.000E+00". Digits must be at least 1 for New String to accept the
            ' count.
            Dim frmt As String = Format(deltaFreq, frmt_string)
            ' ComponentData.OutputData.Digits gets the user-preference for the number of digits
            FORMMDI.PulsationMgrControl1.LBL_FreqRes.Text = "Frequency Resolution: " & frmt & " Hz"
            ComponentData.PFAParameters.PFAGraphFrequencyResolution = frmt
        End If

    End Sub

#End Region

#Region " Code Related to Forcing Functions"

    'called when the user starts to manipulate the top of the pulsation data form
    Friend Sub ShowFreqSelectPanel()
        ' Shown only when the PFA data passes IsPFADefined, output exists and the scenario type is
        ' not 1. The setup values are recomputed first so the panel reads current numbers.
        If IsPFADefined() And ComponentData.OutputData.IsThereOutput And ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag <> 1 Then
            CalculatePulsationSetupVariables(ComponentData.PFAParameters)
            CalculateSectionPipesVariables()
            ' If the floating form has controls, the panel lives there; otherwise the docked panel
            ' is shown.
            If (frmPFAFloat.Controls.Count > 0) Then 'if the form has controls, then show it, otherwise don't because all the code to hide it already set up
                frmPFAFloat.Visible = True
            Else

                FORMMDI.PulsationMgrControl1.Visible = True
                FORMMDIControls.MdiControlsGraph1.pnlPFA.Visible = True
                FORMMDIControls.MdiControlsGraph1.Splitter2.Visible = True

                ' Splits the graph area; a 600-pixel control gives the top tab 150 and the PFA
                ' panel 200.
                CType(FORMMDIControls.MdiControlsGraph1.TabTop, System.Windows.Forms.Control).Height = CInt(FORMMDIControls.MdiControlsGraph1.Height / 4)
                FORMMDIControls.MdiControlsGraph1.pnlPFA.Height = CInt(FORMMDIControls.MdiControlsGraph1.Height / 3)

            End If
        End If

    End Sub
    'called when the user starts to manipulate the top of the pulsation data form
    Friend Sub HideFreqSelectPanel()
        If frmPFAFloat.Controls.Count > 0 Then
            frmPFAFloat.Visible = False
        Else
            FORMMDI.PulsationMgrControl1.Visible = False
            FORMMDIControls.MdiControlsGraph1.pnlPFA.Visible = False
            FORMMDIControls.MdiControlsGraph1.Splitter2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Lists FLOW junctions and pumps of PumpType 2, sorted by junction number. The key is the
    ''' junction index and the value is the display name.
    ''' </summary>
    Friend Function GetValidPFAJunctionList() As Dictionary(Of Integer, String)
        Dim PresentlyValidPFAJunctions As New Dictionary(Of Integer, String)

        'Make var for the index of valid junctions
        Dim GraphboxIndex As Integer
        ' Slot 0 stays unused; the count is raised before each store, so entries run from 1 to
        ' CountOfValidJunctions.
        Dim ValidJunction(MaxJctIndex) As Integer 'array for the index in the graphbox
        Dim JunctionReference(MaxJctIndex) As Integer 'array for the index of the number corresponding to ValidJunction
        Dim CountOfValidJunctions As Integer = 0

        'for the Scenario Mgr Pressure Source all flows all pumps
        For GraphboxIndex = 1 To MaxJctIndex
            Select Case JctObj(GraphboxIndex).JctType
                Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                    CountOfValidJunctions += 1
                    ValidJunction(CountOfValidJunctions) = GraphboxIndex
                    JunctionReference(CountOfValidJunctions) = JctObj(GraphboxIndex).Number
                Case JunctionTypes.jnctypPUMP
                    If JctObj(GraphboxIndex).JPump.PumpType = 2 Then
                        CountOfValidJunctions += 1
                        ValidJunction(CountOfValidJunctions) = GraphboxIndex
                        JunctionReference(CountOfValidJunctions) = JctObj(GraphboxIndex).Number
                    End If
                Case Else
                    'nothing here
            End Select
        Next GraphboxIndex

        'sort the array
        Call CommonSort.Sort_Integer_Array_With_IntegerData(JunctionReference, ValidJunction, CountOfValidJunctions, False)

        'load the array into the list
        For GraphboxIndex = 1 To CountOfValidJunctions
            PresentlyValidPFAJunctions.Add(ValidJunction(GraphboxIndex), _
                JctObj(ValidJunction(GraphboxIndex)).NumberAndName(True, 1, False))
        Next GraphboxIndex

        Return PresentlyValidPFAJunctions

    End Function

    ''' <summary>
    ''' Keyed and sorted by junction number. SortedList.Add throws ArgumentException if two
    ''' reciprocating compressors share a number.
    ''' </summary>
    Friend Function GetListOfReciprocatingCompressors() As SortedList(Of Integer, String)
        Dim GetReciprocatingPumps As New SortedList(Of Integer, String)
        For GraphboxIndex = 1 To MaxJctIndex
            Dim CompressorObject As JunctionCommon = JctObj(GraphboxIndex)

            If CompressorObject.JctType = JunctionTypes.jnctypPUMP AndAlso CompressorObject.JPump.PumpType = PumpForm.PressureRatio Then
                GetReciprocatingPumps.Add(CompressorObject.Number, CompressorObject.NumberAndName(True, 1, False))
            End If
            CompressorObject = Nothing
        Next GraphboxIndex
        Return GetReciprocatingPumps
    End Function

    Friend Sub CalcPDPumpForceFunction_DEAD(ByRef RunningRPM As Single)
    End Sub

    ''' <summary>
    ''' Builds one crank revolution of flow for a reciprocating pump whose PFAPumpNumHeads heads are
    ''' phase-shifted. The result is written into TransientData(0) of the pulse junction, that
    ''' junction's steady flow is reset to the first sample, and PFAStepsToEliminateWHTransients is
    ''' recomputed. Nothing is written unless there is at least one head and the junction is a FLOW
    ''' or PUMP junction.
    ''' </summary>
    Friend Sub CalcPDPumpForceFunction(ByRef RunningRPM As Single, ByVal LPFtheForcingFunction As Boolean)

        'time for one revolution of the crank (seconds)
        Dim RevolutionPeriod As Double = 60 / ComponentData.PFAParameters.PFAScenarioRPM
        Dim NumSteps As Integer
        Dim TimeIncrement As Single
        Dim PumpCycleDegree_deg As Single 'in degree
        Dim AngularVelocity As Single 'rad/sec
        Dim CurrentTime As Single
        Dim CrankAngle_deg As Single
        Dim CrankAngle_rad As Single
        Dim SinCrankAngle As Single
        Dim CosCrankAngle As Single
        Dim RootTerm As Single
        Dim PumpLength_in As Single
        Dim RodLength_in As Single
        Dim rodOuterDiameter_in As Single
        Dim HeadEndClearance As Single
        Dim CrankEndClearance As Single
        Dim Radius270degCrank_in As Single
        Dim boreCrossSecArea_in2 As Single
        Dim crossSecAreaOfRing_in2 As Single
        Dim FlowConversion As Single
        Dim PistonPosition_in As Single
        Dim PistonVelocity_inpersec As Single

        'set up the junction flags
        Dim JunctionIndex As Integer
        Dim pipeIndex As Integer
        Dim JPumpTypeIncomingorOutgoing As Integer
        Dim suctionPressure As Single
        Dim dischargePressure As Single
        Dim PreviousRho As Single
        Dim rho As Single

        Dim HeadEndSuctionLimit As Single
        Dim HeadEndDischargeLimit As Single
        Dim CrankEndSuctionLimit As Single
        Dim CrankEndDischargeLimit As Single
        Dim HeadEndFlow As Single
        Dim HeadEndSuctionFlow As Single
        Dim HeadEndDischargeFlow As Single
        Dim CrankEndFlow As Single
        Dim CrankEndSuctionFlow As Single
        Dim CrankEndDischargeFlow As Single
        Dim SumSuctionFlow As Single
        Dim SumDischargeFlow As Single
        Dim PhasedIndex As Integer
        Dim headCounter As Integer
        Dim CycleIndex As Integer

        Dim ForcingFunction As New RawDataSet
        Dim WorkingRawSet As New RawDataSet
        Dim UseLPF As Boolean = True

        Dim MeanStatistical As Single
        Dim DeltaStatistical As Single
        Dim thisStatistic As Single

        If ComponentData.PFAParameters.PFAPumpNumHeads <= 0 Then
            Exit Sub
        End If

        'need to differentiate between incoming and outgoing at the branch; 
        'the density across the piston is calculated from the suction and discharge pressures
        JunctionIndex = JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag)
        JPumpTypeIncomingorOutgoing = 0

        Select Case JctObj(JunctionIndex).JctType
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC

                ' The sign of the junction's first pipe entry picks the side. Positive feeds the
                ' suction flow and treats the pipe density as suction density. Negative feeds the
                ' discharge flow and treats it as discharge density. Either way, PreviousRho ends
                ' up as suction density and rho as discharge density.
                If JctObj(JunctionIndex).PipeIndexSigned(1) > 0 Then
                    pipeIndex = JctObj(JunctionIndex).PipeIndex(1)
                    JPumpTypeIncomingorOutgoing = 1
                    suctionPressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpSuctionPress, ComponentData.PFAParameters.PFAPumpSuctionPressUnits, "psia", -1)
                    PreviousRho = PipeObj(pipeIndex).rho
                    dischargePressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpDischargePress, ComponentData.PFAParameters.PFAPumpDischargePressUnits, "psia", -1)
                    ' The liquid is compressed by the pressure rise over the bulk modulus.
                    ' Pressures are in psia here, so bulkMod must be in psi for the ratio to carry
                    ' no units. Example: 62.4 lbm/ft³, a 1000 psi rise and a bulk modulus of
                    ' 300000 give 62.4 × 1.00333 ≈ 62.61.
                    rho = PreviousRho * (1 + (dischargePressure - suctionPressure) / PipeObj(pipeIndex).bulkMod)

                ElseIf JctObj(JunctionIndex).PipeIndexSigned(1) < 0 Then
                    pipeIndex = JctObj(JunctionIndex).PipeIndex(1)
                    JPumpTypeIncomingorOutgoing = 2
                    dischargePressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpDischargePress, ComponentData.PFAParameters.PFAPumpDischargePressUnits, "psia", -1)
                    rho = PipeObj(pipeIndex).rho
                    suctionPressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpSuctionPress, ComponentData.PFAParameters.PFAPumpSuctionPressUnits, "psia", -1)
                    ' This is the same relation, solved backwards from the discharge-side pipe
                    ' density.
                    PreviousRho = rho * (1 + (suctionPressure - dischargePressure) / PipeObj(pipeIndex).bulkMod)

                End If

            Case JunctionTypes.jnctypPUMP

                ' A pump junction always uses its downstream pipe and the discharge flow.
                pipeIndex = JctObj(JunctionIndex).GetDownstreamPipeIndex
                JPumpTypeIncomingorOutgoing = 2
                dischargePressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpDischargePress, ComponentData.PFAParameters.PFAPumpDischargePressUnits, "psia", -1)
                rho = PipeObj(pipeIndex).rho
                suctionPressure = Units_Mod.ConvertPressure(ComponentData.PFAParameters.PFAPumpSuctionPress, ComponentData.PFAParameters.PFAPumpSuctionPressUnits, "psia", -1)
                PreviousRho = rho * (1 + (suctionPressure - dischargePressure) / PipeObj(pipeIndex).bulkMod)

        End Select

        'number of time steps for one revolution (a whole number for each head)
        NumSteps = CInt(2 * ComponentData.PFAParameters.PFAPumpNumHeads * (1 + Int(RevolutionPeriod / (2 * ComponentData.PFAParameters.PFAPumpNumHeads * ComponentData.TransientControl.TimeStepSeconds))))

        ' NumSteps, set just above, is 2 × heads × (1 + Int(period / (2 × heads × dt))). It is
        ' always a multiple of 2 × heads and always covers at least the period at step dt.
        ' Example: 300 rpm gives a 0.2 s period; with 2 heads and dt = 0.001 s, Int(0.2/0.004) =
        ' 50, so NumSteps = 4 × 51 = 204. The arrays hold NumSteps + 1 points, so the last point
        ' repeats crank angle 360°.
        Dim SuctionFlow(NumSteps) As Single
        Dim DischargeFlow(NumSteps) As Single
        ' Index 0 is unused; heads are numbered from 1 to PFAPumpNumHeads.
        Dim PumpCycleIndex(ComponentData.PFAParameters.PFAPumpNumHeads) As Integer 'each head can be out of the pump's synch.

        ' The period is split into NumSteps, so the increment is never larger than dt. With the
        ' numbers above, 0.2/204 ≈ 0.00098 s, and each step turns the crank 360/204 ≈ 1.765°.
        TimeIncrement = RevolutionPeriod / NumSteps
        PumpCycleDegree_deg = 360 * TimeIncrement / RevolutionPeriod

        'All unit conversions are calculated outside of the loop
        PumpLength_in = ComponentData.PFAParameters.PFAPumpStroke * Units_Mod.Convert_To_Feet(ComponentData.PFAParameters.PFAPumpStrokeUnits) * 12
        RodLength_in = ComponentData.PFAParameters.PFAPumpRodLength * Units_Mod.Convert_To_Feet(ComponentData.PFAParameters.PFAPumpRodLengthUnits) * 12
        ' The crank radius is half the stroke. All positions and velocities below are in inches.
        Radius270degCrank_in = 0.5 * PumpLength_in
        ' 0.785398175 is π/4, so this is π·d²/4. A 4 in bore gives about 12.57 in².
        boreCrossSecArea_in2 = 0.785398175 * (ComponentData.PFAParameters.PFAPumpBore * Units_Mod.Convert_To_Feet(ComponentData.PFAParameters.PFAPumpBoreUnits) * 12) ^ 2
        rodOuterDiameter_in = ComponentData.PFAParameters.PFAPumpRodDiameter * Units_Mod.Convert_To_Feet(ComponentData.PFAParameters.PFAPumpRodDiameterUnits) * 12
        crossSecAreaOfRing_in2 = boreCrossSecArea_in2 - 0.785398175 * rodOuterDiameter_in ^ 2
        ' This is 2π·rpm/60 written as π·rpm/30; 300 rpm gives 31.42 rad/s.
        AngularVelocity = Math.PI * ComponentData.PFAParameters.PFAScenarioRPM / 30
        ' Clearance is entered as a percentage, so 15 becomes 0.15. Both ends share the same
        ' value.
        HeadEndClearance = ComponentData.PFAParameters.PFAPumpClearance / 100
        CrankEndClearance = ComponentData.PFAParameters.PFAPumpClearance / 100

        'piston positions where the valves open (clearance volume expansion and compression)
        HeadEndSuctionLimit = PumpLength_in * (1 + HeadEndClearance * (PreviousRho - rho) / PreviousRho)
        ' With PreviousRho as suction density and rho as discharge density, the suction limit
        ' above sits just under the full stroke and this discharge limit just above zero. Example:
        ' a 6 in stroke, clearance 0.15 and densities 62.4 and 62.61 give a suction limit of about
        ' 5.997 in and a discharge limit of 6 × (1 − 62.4/62.61) × 1.15 ≈ 0.023 in. Equal
        ' densities make the discharge limit 0 and the suction limit the full stroke.
        HeadEndDischargeLimit = PumpLength_in * (1 - PreviousRho / rho) * (1 + HeadEndClearance)
        ' The crank-end limits use the same formulas. Below they are compared against the stroke
        ' minus the limit, because the crank end fills and empties on the opposite half-turn from
        ' the head end.
        CrankEndSuctionLimit = PumpLength_in * (1 + CrankEndClearance * (PreviousRho - rho) / PreviousRho)
        CrankEndDischargeLimit = PumpLength_in * (1 - PreviousRho / rho) * (1 + CrankEndClearance)

        'calculate the cycle for one head over one revolution
        For CycleIndex = 0 To NumSteps

            CurrentTime = CycleIndex * TimeIncrement
            CrankAngle_deg = CycleIndex * PumpCycleDegree_deg
            CrankAngle_rad = Math.PI * CrankAngle_deg / 180
            SinCrankAngle = Math.Sin(CrankAngle_rad)
            CosCrankAngle = Math.Cos(CrankAngle_rad)
            ' Slider-crank geometry: position = r(1 + cosθ) − L + √(L² − r²sin²θ). This is the
            ' full stroke at 0° and 0 at 180°, so the piston travels down in the first half-turn
            ' and back up in the second. L must be at least r for the root argument to stay
            ' non-negative.
            RootTerm = CommonNumbers.Sqrt(RodLength_in ^ 2 - Radius270degCrank_in ^ 2 * SinCrankAngle ^ 2)

            'piston position and velocity
            PistonPosition_in = Radius270degCrank_in * (1 + CosCrankAngle) - RodLength_in + RootTerm
            ' This is the time derivative of the position. It is negative from 0° to 180° and
            ' positive after, which is why the suction flows below flip its sign. The flows that
            ' follow divide in²·in/s by 28.8: 60 s/min ÷ 1728 in³/ft³ = 1/28.8, giving ft³/min.
            PistonVelocity_inpersec = -1 * Radius270degCrank_in * AngularVelocity * SinCrankAngle * (1 + PumpLength_in / 2 * CosCrankAngle / RootTerm)

            'head end
            HeadEndFlow = PistonVelocity_inpersec * boreCrossSecArea_in2 / 28.8
            ' Head-end suction flows only in the first half-turn, and only once the piston has
            ' moved inside the suction limit. The negation makes the flow positive.
            If CrankAngle_deg > 180 Then
                HeadEndSuctionFlow = 0
            ElseIf PistonPosition_in > HeadEndSuctionLimit Then
                HeadEndSuctionFlow = 0
            Else
                HeadEndSuctionFlow = -HeadEndFlow
            End If
            ' Head-end discharge flows only in the second half-turn, once the piston has passed
            ' the discharge limit.
            If CrankAngle_deg < 180 Then
                HeadEndDischargeFlow = 0
            ElseIf PistonPosition_in < HeadEndDischargeLimit Then
                HeadEndDischargeFlow = 0
            Else
                HeadEndDischargeFlow = HeadEndFlow
            End If

            'crank end
            CrankEndFlow = PistonVelocity_inpersec * crossSecAreaOfRing_in2 / 28.8
            ' Crank-end suction uses the ring area. It flows only in the second half-turn, once
            ' the position exceeds the stroke minus the suction limit.
            If CrankAngle_deg < 180 Then
                CrankEndSuctionFlow = 0
            ElseIf PistonPosition_in < PumpLength_in - CrankEndSuctionLimit Then
                CrankEndSuctionFlow = 0
            Else
                CrankEndSuctionFlow = CrankEndFlow
            End If
            ' Crank-end discharge flows only in the first half-turn, while the position is below
            ' the stroke minus the discharge limit.
            If CrankAngle_deg > 180 Then
                CrankEndDischargeFlow = 0
            ElseIf PistonPosition_in > PumpLength_in - CrankEndDischargeLimit Then
                CrankEndDischargeFlow = 0
            Else
                CrankEndDischargeFlow = -CrankEndFlow
            End If

            If CrankAngle_deg > 360 Then
                SuctionFlow(CycleIndex) = 0
                DischargeFlow(CycleIndex) = 0
            Else
                SuctionFlow(CycleIndex) = HeadEndSuctionFlow + CrankEndSuctionFlow
                DischargeFlow(CycleIndex) = HeadEndDischargeFlow + CrankEndDischargeFlow
                ' Values under 1e-6, including every negative value, are clipped to 0, so neither
                ' side's flow is ever below zero.
                If SuctionFlow(CycleIndex) < 0.000001 Then SuctionFlow(CycleIndex) = 0
                If DischargeFlow(CycleIndex) < 0.000001 Then DischargeFlow(CycleIndex) = 0
            End If

        Next CycleIndex

        'get the conversion to the units of the junction
        FlowConversion = 1
        ' Converts the ft³/min flows above into the junction's own flow units.
        Select Case JctObj(JunctionIndex).JctType
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                With JctObj(JunctionIndex).JFlowKnown
                    ' TransientData(0) is resized only for FLOW and PUMP junctions. Any other type
                    ' leaves through Case Else with nothing resized or written.
                    .TransientData(0).ReDimNumRows(NumSteps + 1, False, False)
                    If .FlowType = 0 Then
                        If .FlowUnits = "ft3/min" Then
                            FlowConversion = 1
                        Else
                            FlowConversion = GetConversionFactor(Units.massUnit, "ft3/min", .FlowUnits)
                        End If
                    Else
                        ' Dividing ft³/min by 60 and multiplying by suction density gives lbm/sec
                        ' before the unit conversion. For example, 1 ft³/min at 62.4 lbm/ft³ is
                        ' 1.04 lbm/sec.
                        FlowConversion = 1 / 60
                        FlowConversion = FlowConversion * PreviousRho * GetConversionFactor(Units.volActUnit, "lbm/sec", .FlowUnits)
                    End If
                End With
            Case JunctionTypes.jnctypPUMP
                With JctObj(JunctionIndex).JPump
                    .TransientData(0).ReDimNumRows(NumSteps + 1, False, False)
                    If .PumpType = 1 Then
                        If .DesignFlowHeadUnits = "ft3/min" Then
                            FlowConversion = 1
                        Else
                            FlowConversion = GetConversionFactor(Units.massUnit, "ft3/min", .DesignFlowHeadUnits)
                        End If
                    ElseIf .PumpType = 2 Then
                        FlowConversion = 1 / 60
                        FlowConversion = FlowConversion * PreviousRho * GetConversionFactor(Units.volActUnit, "lbm/sec", .DesignFlowHeadUnits)
                    End If
                End With
            Case Else
                Exit Sub
        End Select

        'phase shift for each head
        For headCounter = 1 To ComponentData.PFAParameters.PFAPumpNumHeads
            ' The offsets spread the heads evenly over the revolution. 204 steps with 2 heads give
            ' 0 and 102 (180°); with 3 heads they give 0, 68 and 136.
            PumpCycleIndex(headCounter) = CInt((headCounter - 1) * NumSteps / ComponentData.PFAParameters.PFAPumpNumHeads)
        Next headCounter

        ForcingFunction.ReDimNumRows(NumSteps + 1, False, False)
        WorkingRawSet.ReDimNumRows(NumSteps + 1, False, False)

        'add the heads together
        For CycleIndex = 0 To NumSteps

            SumSuctionFlow = 0
            SumDischargeFlow = 0

            For headCounter = 1 To ComponentData.PFAParameters.PFAPumpNumHeads
                PhasedIndex = CycleIndex + PumpCycleIndex(headCounter)
                ' Index NumSteps is the same crank angle as index 0, so wrapping subtracts
                ' NumSteps rather than NumSteps + 1. For example, 150 + 102 = 252 wraps to 48.
                If PhasedIndex > NumSteps Then PhasedIndex = PhasedIndex - NumSteps
                SumSuctionFlow += SuctionFlow(PhasedIndex)
                SumDischargeFlow += DischargeFlow(PhasedIndex)
            Next headCounter

            ' Side flag 1 writes the summed suction flow and flag 2 the summed discharge flow.
            ' With flag 0, no points are written.
            If JPumpTypeIncomingorOutgoing = 1 Then
                ForcingFunction.AddXYData(CycleIndex * TimeIncrement, SumSuctionFlow * FlowConversion, 1, CycleIndex + 1, True)
            ElseIf JPumpTypeIncomingorOutgoing = 2 Then
                ForcingFunction.AddXYData(CycleIndex * TimeIncrement, SumDischargeFlow * FlowConversion, 1, CycleIndex + 1, True)
            End If

        Next CycleIndex

        ' LPF builds its Chebyshev filter from ForcingFunctionSampleRate. The filtered path
        ' therefore swaps in the revolution's own rate for the call and restores the saved rate at
        ' the end.
        If LPFtheForcingFunction Then

            WorkingRawSet.CopyMeFrom(ForcingFunction)
            WorkingRawSet.DuplicateEvenlySpacedData(True)

            Dim oldSampleRateForPFA As Single
            Dim TempSampleRateForPFA As Single = ForcingFunctionSampleRate
            ' The rate comes from the first spacing, so the record must be evenly spaced with at
            ' least two points. A spacing of 0.00098 s gives about 1020 Hz.
            oldSampleRateForPFA = 1 / (WorkingRawSet.XValue(2) - WorkingRawSet.XValue(1))
            SetPFAParamsForOPS(-1, oldSampleRateForPFA)

            If UseLPF Then

                'get the statistical mean and standard deviation
                MeanStatistical = 0
                ' The record is shifted to zero mean and scaled by its population standard
                ' deviation (divided by N) before filtering. Both are undone afterwards, so the
                ' filtered flow keeps its original level.
                For CycleIndex = 1 To WorkingRawSet.NumDataPoints
                    MeanStatistical += WorkingRawSet.YValue(CycleIndex, 1)
                Next CycleIndex
                MeanStatistical /= WorkingRawSet.NumDataPoints

                DeltaStatistical = 0
                For CycleIndex = 1 To WorkingRawSet.NumDataPoints
                    DeltaStatistical += (WorkingRawSet.YValue(CycleIndex, 1) - MeanStatistical) ^ 2
                Next CycleIndex
                DeltaStatistical = Math.Abs(DeltaStatistical / WorkingRawSet.NumDataPoints)
                DeltaStatistical = Math.Sqrt(DeltaStatistical)

                'normalize
                For CycleIndex = 1 To WorkingRawSet.NumDataPoints
                    thisStatistic = (WorkingRawSet.YValue(CycleIndex, 1) - MeanStatistical) / DeltaStatistical
                    WorkingRawSet.SetYValue(CycleIndex, thisStatistic, 1)
                Next CycleIndex

            End If

            ' ThisIsOPSForcingFunction = True keeps the same point count and X values, and returns
            ' filtered values without adding the steady flow.
            WorkingRawSet = LPF(WorkingRawSet, ComponentData.PFAParameters.PFAPulseMagnitudeUnits, True)

            ' unnormalize
            If UseLPF Then
                For CycleIndex = 1 To WorkingRawSet.NumDataPoints
                    thisStatistic = WorkingRawSet.YValue(CycleIndex, 1) * DeltaStatistical + MeanStatistical
                    WorkingRawSet.SetYValue(CycleIndex, thisStatistic, 1)
                Next CycleIndex
            End If

            'now reprocess through the forcing function and assign values
            Dim pointStart As Integer = WorkingRawSet.NumDataPoints \ 2

            ' Copying starts just past the middle of the filtered record, so the first half of
            ' that record is left out of the result. For example, 410 filtered points start the
            ' counter at 205, so the first value copied is point 206.
            For CycleIndex = 1 To ForcingFunction.NumDataPoints - 1
                pointStart += 1
                ForcingFunction.SetYValue(CycleIndex, WorkingRawSet.YValue(pointStart, 1), 1)
            Next CycleIndex

            ' The last point is set equal to the first, so the revolution ends where it starts and
            ' can repeat without a step.
            ForcingFunction.SetYValue(ForcingFunction.NumDataPoints, ForcingFunction.YValue(1, 1), 1)
            ' Puts back the rate saved before filtering, so later FFTs and filters use the
            ' simulation's rate again.
            SetPFAParamsForOPS(-1, TempSampleRateForPFA)

        End If

        'write the forcing function into the junction transient data
        Select Case JctObj(JunctionIndex).JctType
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                For CycleIndex = 1 To ForcingFunction.NumDataPoints
                    JctObj(JunctionIndex).JFlowKnown.TransientData(0).AddXYData(ForcingFunction.XValue(CycleIndex), ForcingFunction.YValue(CycleIndex, 1), 1, CycleIndex, True)
                Next CycleIndex
            Case JunctionTypes.jnctypPUMP
                For CycleIndex = 1 To ForcingFunction.NumDataPoints
                    JctObj(JunctionIndex).JPump.TransientData(0).AddXYData(ForcingFunction.XValue(CycleIndex), ForcingFunction.YValue(CycleIndex, 1), 1, CycleIndex, True)
                Next CycleIndex
        End Select

        'the steady-state flow is the first point of the forcing function
        Select Case JctObj(JunctionIndex).JctType
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                ' The junction's steady flow becomes the first forcing-function sample, so the
                ' transient data starts from the junction's steady value.
                JctObj(JunctionIndex).JFlowKnown.Flow = JctObj(JunctionIndex).JFlowKnown.TransientData(0).YValue(1, 1)
            Case JunctionTypes.jnctypPUMP
                JctObj(JunctionIndex).JPump.DesignFlowHead = JctObj(JunctionIndex).JPump.TransientData(0).YValue(1, 1)
        End Select

        ' Recomputed on every forcing-function build; it depends only on PFAScenarioRPM and
        ' TimeStepSeconds.
        CalculatePulseTimeSteps()

    End Sub

    ''' <summary>
    ''' Returns the first index from StartIndex to NumPoints whose value is at least ValueToCheck −
    ''' TolOnValue, so LocalArray needs NumPoints + 1 elements. With no match it returns 0, which
    ''' cannot be told apart from a match at index 0.
    ''' </summary>
    Private Function GetArrayIndexForPoint(ByRef LocalArray() As Single, ByRef NumPoints As Integer, ByRef ValueToCheck As Single, Optional ByRef StartIndex As Integer = 0, Optional ByVal TolOnValue As Single = 0) As Integer
        Dim ArrayIndex As Integer

        For ArrayIndex = StartIndex To NumPoints
            If LocalArray(ArrayIndex) >= ValueToCheck - TolOnValue Then
                GetArrayIndexForPoint = ArrayIndex
                Exit Function
            End If
        Next ArrayIndex

        'not found after the start index, look from the beginning
        If StartIndex > 1 Then
            ' The wrap-around search runs only when StartIndex is above 1, and stops at the first
            ' match.
            For ArrayIndex = 0 To StartIndex
                If LocalArray(ArrayIndex) >= ValueToCheck - TolOnValue Then
                    GetArrayIndexForPoint = ArrayIndex
                    Exit For
                End If
            Next ArrayIndex
        End If
    End Function

    ''' <summary>
    ''' Finds the whole number of revolutions that best fits a whole number of time steps, and
    ''' stores that step count in PFAStepsToEliminateWHTransients.
    ''' </summary>
    Private Sub CalculatePulseTimeSteps()


        ' Holds 60/rpm, the seconds per revolution; 300 rpm gives 0.2.
        Dim AngularVelocity As Double = 60 / ComponentData.PFAParameters.PFAScenarioRPM
        Dim MaxPulseTime As Integer = 10000
        Dim NumberOfRevs As Single
        Dim DecimalPart As Single
        Dim MinDecimal As Single = 10000 'always higher than max or never high enough; impossible
        Dim OptimumStepNo As Integer 'working variable
        Dim OptimumNumberOfRevs As Single 'working variable
        Dim HalfCyclePeriod As Single 'Seconds
        Dim StepsToEliminateWHTransients As Integer 'working variable to minimize routine calls

        Dim nStep As Integer = 0

        Do
            nStep += 1
            ' NumberOfRevs is the step count for nStep revolutions. The search keeps the nStep
            ' whose count is closest to a whole number and stops once the count reaches 10000.
            ' Example: 0.2 s per revolution with dt = 0.0003 s is 666.67 steps per revolution, and
            ' nStep = 3 gives 2000.0, a distance of 0.
            NumberOfRevs = nStep * AngularVelocity / ComponentData.TransientControl.TimeStepSeconds
            DecimalPart = CSng(NumberOfRevs - Math.Truncate(NumberOfRevs))
            ' Fractions above one half are measured to the next whole number, so 0.9 counts as
            ' 0.1.
            If DecimalPart > 0.5 Then DecimalPart = Math.Abs(1 - DecimalPart)
            ' The strict less-than keeps the earliest nStep when two are equally close.
            If DecimalPart < MinDecimal Then
                MinDecimal = DecimalPart
                OptimumStepNo = nStep
            End If
        Loop While NumberOfRevs < MaxPulseTime

        OptimumNumberOfRevs = CSng(OptimumStepNo * AngularVelocity)
        ' Rounds to the nearest whole step: 3 × 0.2 / 0.0003 ≈ 2000.
        StepsToEliminateWHTransients = CInt(Int(0.5 + OptimumNumberOfRevs / ComponentData.TransientControl.TimeStepSeconds))

        HalfCyclePeriod = CSng(StepsToEliminateWHTransients * ComponentData.TransientControl.TimeStepSeconds)
        ComponentData.PFAParameters.PFAStepsToEliminateWHTransients = StepsToEliminateWHTransients
    End Sub

    ''' <summary>
    ''' A non-positive argument leaves that value unchanged, so callers pass -1 to set only the
    ''' other one.
    ''' </summary>
    Friend Sub SetPFAParamsForOPS(ByVal BlockSize As Integer, ByVal SampleRate As Single)
        If BlockSize > 0 Then
            mvarForcingFunctionBlockSize = BlockSize
        End If
        If SampleRate > 0 Then
            mvarForcingFunctionSampleRate = SampleRate
        End If
    End Sub
    ''' <summary>
    ''' Low-pass filters any evenly spaced record the same way as the filtered path of
    ''' CalcPDPumpForceFunction. The steps are: take the rate from the first spacing, swap in the
    ''' module rate and restore it afterwards, normalize, filter, unnormalize, copy from past the
    ''' middle, and close the record by repeating the first value. The input needs at least two
    ''' points.
    ''' </summary>
    Friend Function LPFWithNormalization(ByRef InputRawData As CodeBase.RawDataSet) As CodeBase.RawDataSet

        'potentially this could be used for Fourier Filtering as well...

        Dim WorkingRawSet As New RawDataSet
        Dim FinalRawData As New RawDataSet

        Dim UseLPF As Boolean = True

        'implement the normalization
        FinalRawData.CopyMeFrom(InputRawData)
        WorkingRawSet.CopyMeFrom(InputRawData)
        WorkingRawSet.DuplicateEvenlySpacedData(True)

        Dim MeanStatistical As Single
        Dim DeltaStatistical As Single
        Dim thisStatistic As Single


        Dim tempIndex As Integer
        Dim temp As Single

        Dim TempSampleRateForPFA As Single = ForcingFunctionSampleRate
        Dim oldSampleRateForPFA As Single = (1 / (WorkingRawSet.XValue(2) - WorkingRawSet.XValue(1)))
        SetPFAParamsForOPS(-1, oldSampleRateForPFA)

        If UseLPF Then

            'get the statistical mean and standard deviation
            MeanStatistical = 0.0
            For tempIndex = 1 To WorkingRawSet.NumDataPoints
                MeanStatistical += WorkingRawSet.YValue(tempIndex, 1)
            Next tempIndex

            'now calculate the mean (Xbar)
            MeanStatistical /= WorkingRawSet.NumDataPoints

            'now get the STD
            'go through (x - MeanDeltaStatisticalData)^2
            DeltaStatistical = 0.0
            For tempIndex = 1 To WorkingRawSet.NumDataPoints
                DeltaStatistical += (WorkingRawSet.YValue(tempIndex, 1) - MeanStatistical) ^ 2
            Next tempIndex

            DeltaStatistical = Math.Abs(DeltaStatistical / WorkingRawSet.NumDataPoints)
            DeltaStatistical = CSng(Math.Sqrt(DeltaStatistical))

            'now calculate the new DeltaStatistical
            For tempIndex = 1 To WorkingRawSet.NumDataPoints
                thisStatistic = (WorkingRawSet.YValue(tempIndex, 1) - MeanStatistical) / DeltaStatistical
                WorkingRawSet.SetYValue(tempIndex, thisStatistic, 1)
            Next tempIndex ' assign back

        End If

        WorkingRawSet = LPF(WorkingRawSet, ComponentData.PFAParameters.PFAPulseMagnitudeUnits, ThisIsOPSForcingFunction:=True)

        ' unnormailze;
        If UseLPF Then
            ' reverse the mean and delta for the normalization
            For tempIndex = 1 To WorkingRawSet.NumDataPoints
                temp = WorkingRawSet.YValue(tempIndex, 1) * DeltaStatistical + MeanStatistical
                WorkingRawSet.SetYValue(tempIndex, temp, 1)
            Next tempIndex
        End If
        'now reprocess through the FinalRawData and assign values
        Dim pointStart As Integer = WorkingRawSet.NumDataPoints \ 2

        For tempIndex = 1 To FinalRawData.NumDataPoints - 1
            pointStart += 1
            FinalRawData.SetYValue(tempIndex, WorkingRawSet.YValue(pointStart, 1), 1)
        Next tempIndex

        FinalRawData.SetYValue(FinalRawData.NumDataPoints, FinalRawData.YValue(1, 1), 1)
        SetPFAParamsForOPS(-1, TempSampleRateForPFA)

        Return FinalRawData

    End Function
#End Region

    ''' <summary>
    ''' Holds the worst API exceedance at one pipe station. The -1 fields mean no violation has been
    ''' recorded yet, and maxPercentOfLimit starts at 0 so the first exceedance always replaces it.
    ''' pipeNumber stores the pipe's Number, not its index.
    ''' </summary>
    Private Structure maxAPIViolationForPipeSection

        Friend violatedAPILimitation As Boolean
        Friend pipeNumber As Integer
        Friend pipeStation As Integer
        Friend harmonicFrequency As Single
        Friend amplitude As Single
        Friend amplitudeLimit As Single
        Friend maxPercentOfLimit As Single

        Public Sub New(ByVal pipeIndex As Integer, ByVal pipeSection As Integer)

            violatedAPILimitation = False
            pipeNumber = PipeObj(pipeIndex).Number
            pipeStation = pipeSection
            harmonicFrequency = -1
            amplitude = -1
            amplitudeLimit = -1
            maxPercentOfLimit = 0

        End Sub

        Friend Sub UpdateMaxViolationData(ByVal newFrequency As Single, ByVal newAmplitude As Single, ByVal newAmplitudeLimit As Single, ByVal newPercentOfLimit As Single)
            harmonicFrequency = newFrequency
            amplitude = newAmplitude
            amplitudeLimit = newAmplitudeLimit
            maxPercentOfLimit = newPercentOfLimit
        End Sub

    End Structure

    ''' <summary>
    ''' Orders keys ascending and never reports two keys as equal, so equal keys are all kept.
    ''' </summary>
    Private Class DuplicateKeyComparer
        Implements IComparer(Of Single)
        Public Function Compare(ByVal x As Single, ByVal y As Single) As Integer Implements IComparer(Of Single).Compare
            If x < y Then Return -1
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Works on the solver's in-memory static pressures, indexed by time step, then pipe index − 1,
    ''' then station. Each station is flagged when its minimum pressure falls below 1.1 × vp(1).
    ''' Each spectrum bin below the cutoff is checked against Plimit / √(f / rev-per-second), where
    ''' Plimit = 100 / √(ID in inches × PFAScenarioRPM/60). Example: a 6 in ID at 300 rpm gives
    ''' 100/√30 ≈ 18.26; at 10 Hz the bin limit is 18.26/√2 ≈ 12.91, and an amplitude of 15 is 116%
    ''' of it.
    ''' </summary>
    Friend Sub CheckAPI674()
        'The code is only executed when the simulation completes and is not run online during the solver transient.

        Dim pipeIndex As Integer
        Dim pipeStationIndex As Integer
        Dim timeStepIndex As Integer
        Dim ScenarioSpeed As Single
        Dim cylinderDIAngR As Single
        Dim Plimitfeet As Single
        Dim violationSummary As String

        Dim maxPressureValue As Single
        Dim criticalPressure As Single
        Dim criticalPipe As Integer
        Dim criticalSection As Integer

        Dim minPressureValue As Single

        Dim maxExceedanceData As maxAPIViolationForPipeSection
        Dim sortedViolations As New SortedList(Of Single, maxAPIViolationForPipeSection)(New DuplicateKeyComparer())

        Dim numberOfLoadedViolations As Integer
        Dim numberOfErrorsDisplayed As Integer
        Dim errorPeakLimit As Integer

        Dim appliedAPIListWithViolations As New List(Of String)

        ' When no pressure history was kept, nothing is reported at all, not even the all-clear
        ' messages.
        If SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime.Count = 0 Then Exit Sub

        'open the output file
        TransOutFile.OpenFile(False, -1, False, False)
        If TransOutFile.FileIsOpen = False Then
            Exit Sub
        End If

        numberOfLoadedViolations = 0
        criticalPipe = 0
        numberOfErrorsDisplayed = 0

        'for each pipe
        For pipeIndex = 1 To MaxPipeIndex

            'get the vapor pressure margin
            cylinderDIAngR = CSng(1.1 * PipeObj(pipeIndex).vp(1))

            'get the rotation (CPS) in hertz
            ScenarioSpeed = ComponentData.PFAParameters.PFAScenarioRPM / 60
            'p(limit) = 100/sqrt(DICyl*rpm)
            Plimitfeet = CSng(100 / Math.Sqrt((PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12) * ScenarioSpeed))

            'for all pipe sections in the data record

            For pipeStationIndex = 0 To PipeObj(pipeIndex).NSections

                'get the minimum pressure for this time history at this station
                maxPressureValue = -9.0E+29F
                minPressureValue = 1.0E+30F

                ' Index 0 stays 0 and is skipped by FFTPressureWave_API674, which starts at
                ' element 1.
                Dim pressureForCurrentTimeHistory(ComponentData.TransientControl.TotalTimeSteps) As Single

                Dim forcingFunctionFreqList As List(Of Double)
                Dim forcingFunctionMagnitudeList As List(Of Double)

                For timeStepIndex = 1 To ComponentData.TransientControl.TotalTimeSteps
                    pressureForCurrentTimeHistory(timeStepIndex) = CSng(SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime.Item(timeStepIndex - 1).Item(pipeIndex - 1).Item(pipeStationIndex))
                    If pressureForCurrentTimeHistory(timeStepIndex) < minPressureValue Then
                        minPressureValue = pressureForCurrentTimeHistory(timeStepIndex)
                    End If
                Next timeStepIndex

                'check the minimum pressure against the vapor pressure margin
                If minPressureValue < cylinderDIAngR Then
                    numberOfLoadedViolations += 1

                    'start things off with the first value, otherwise use this to record the lowest pressure
                    If numberOfLoadedViolations = 1 Or minPressureValue < criticalPressure Then
                        criticalPipe = pipeIndex
                        criticalSection = pipeStationIndex
                        criticalPressure = minPressureValue
                    End If
                End If

                'check for the max peak value exceedance for this pipe for all time; 
                'always identify the highest peak value, 
                'corresponding to which frequency, and what amount above the peak pressure limit, but only report only one

                forcingFunctionFreqList = New List(Of Double)
                forcingFunctionMagnitudeList = New List(Of Double)

                Call FFTPressureWave_API674(pressureForCurrentTimeHistory, forcingFunctionFreqList, forcingFunctionMagnitudeList)

                'This population of a structure containing the max values needs to repopulate the list of values in the main UI module.
                maxExceedanceData = New maxAPIViolationForPipeSection(pipeIndex, pipeStationIndex)

                ' Bin 0 (DC) is skipped. Bin frequencies rise with the index, so the scan stops at
                ' the first bin at or above the cutoff.
                For Count4 = 1 To forcingFunctionFreqList.Count - 1
                    'we don't consider the DC content in the violation computations
                    'need to check all peak components for when they exceed the cutoff frequency 
                    If forcingFunctionFreqList.Item(Count4) >= ComponentData.PFAParameters.PFACutoffFrequency Then
                        Exit For
                    End If

                    Dim divergenceLimit As Single

                    divergenceLimit = CSng(Plimitfeet / Math.Sqrt(forcingFunctionFreqList.Item(Count4) / ScenarioSpeed))
                    If forcingFunctionMagnitudeList.Item(Count4) > divergenceLimit Then

                        maxExceedanceData.violatedAPILimitation = True
                        Dim currentPercentOver As Single = CSng((forcingFunctionMagnitudeList.Item(Count4) / divergenceLimit) * 100.0)

                        If currentPercentOver > maxExceedanceData.maxPercentOfLimit Then
                            maxExceedanceData.UpdateMaxViolationData(forcingFunctionFreqList.Item(Count4), forcingFunctionMagnitudeList.Item(Count4), divergenceLimit, currentPercentOver)
                        End If
                    End If
                Next Count4

                'sort the data based on the percent over value for each of the errors.
                If maxExceedanceData.violatedAPILimitation Then
                    numberOfErrorsDisplayed += 1
                    ' Keyed by percent, so the list sorts by severity in ascending order.
                    ' Stations that reach exactly the same percent are all kept.
                    sortedViolations.Add(maxExceedanceData.maxPercentOfLimit, maxExceedanceData)
                End If

            Next pipeStationIndex

        Next pipeIndex


        'create data report...
        If numberOfErrorsDisplayed > 0 Then

            appliedAPIListWithViolations = New List(Of String)
            appliedAPIListWithViolations.Add(numberOfErrorsDisplayed.ToString)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFANumMaxPeakExceeded, appliedAPIListWithViolations, -1, False)
            appliedAPIListWithViolations = New List(Of String)
            appliedAPIListWithViolations.Add(numberOfErrorsDisplayed.ToString)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSNumItems, appliedAPIListWithViolations, -1, False)

            'limit the list to the maximum ten entries
            If sortedViolations.Count <= 10 Then
                errorPeakLimit = sortedViolations.Count
            Else
                errorPeakLimit = 10
                appliedAPIListWithViolations = New List(Of String)
                appliedAPIListWithViolations.Add((errorPeakLimit).ToString)
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PSMostSevere, appliedAPIListWithViolations, -1, False)
            End If

            'build error reporting along the lines of existing warnings
            For Count5 = sortedViolations.Count - 1 To (sortedViolations.Count - errorPeakLimit) Step -1


                ' Walks from the highest percent downwards. For example, 14 violations give
                ' indices 13 down to 4, which are the ten most severe.
                Dim maxViolation As maxAPIViolationForPipeSection = sortedViolations.Values(Count5)

                ' Non-SI output reports the values as computed and treats them as psia; SI output
                ' converts the limit and amplitude to kPa. Frequency and percent carry no units.
                If ComponentData.ParameterData.SIDefault = False Then
                    appliedAPIListWithViolations = New List(Of String)
                    appliedAPIListWithViolations.Add(maxViolation.pipeNumber.ToString)
                    appliedAPIListWithViolations.Add(maxViolation.pipeStation.ToString)
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.amplitudeLimit.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.harmonicFrequency.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.amplitude.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.maxPercentOfLimit.ToString, 3, 0))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PSItemsPSI, appliedAPIListWithViolations, -1, False)
                Else
                    Dim peakLimitInKPa As Single = Units_Mod.ConvertPressure(maxViolation.amplitudeLimit, "psia", "KPa", -1)
                    Dim observedPressureInKPa As Single = Units_Mod.ConvertPressure(maxViolation.amplitude, "psia", "KPa", -1)
                    appliedAPIListWithViolations = New List(Of String)
                    appliedAPIListWithViolations.Add(maxViolation.pipeNumber.ToString)
                    appliedAPIListWithViolations.Add(maxViolation.pipeStation.ToString)
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(peakLimitInKPa.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.harmonicFrequency.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(observedPressureInKPa.ToString, 3, 0))
                    appliedAPIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.maxPercentOfLimit.ToString, 3, 0))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PSItemsKPA, appliedAPIListWithViolations, -1, False)
                End If

            Next

        Else 'no errors exceeded

            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFAAllPeakPressOK, appliedAPIListWithViolations, -1, False)
            appliedAPIListWithViolations = New List(Of String)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSAllOK, appliedAPIListWithViolations, -1, False)
        End If


        If numberOfLoadedViolations > 0 And criticalPipe > 0 Then

            appliedAPIListWithViolations = New List(Of String)
            appliedAPIListWithViolations.Add(PipeObj(criticalPipe).NumberAndName(True, 1, True))
            appliedAPIListWithViolations.Add(criticalSection.ToString)

            'convert the absolute pressure to gauge to report the pressure identical to how the user input it
            Dim gaugePressure As Single = Units_Mod.ConvertPressure(criticalPressure, "psid", ComponentData.ParameterData.PreferredUnits(11), -1)
            Dim gaugePressureFormatted As String = CommonNumbers.FormattedNumber(gaugePressure, gaugePressure, gaugePressure, -1)
            appliedAPIListWithViolations.Add(gaugePressureFormatted.ToString)
            appliedAPIListWithViolations.Add(ComponentData.ParameterData.PreferredUnits(11))
            ' This count excludes the location reported by name.
            appliedAPIListWithViolations.Add((numberOfLoadedViolations - 1).ToString)

            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFAVaporPress, appliedAPIListWithViolations, -1, False)

            appliedAPIListWithViolations = New List(Of String)
            appliedAPIListWithViolations.Add(PipeObj(criticalPipe).NumberAndName(True, 1, True))
            appliedAPIListWithViolations.Add(criticalSection.ToString)
            appliedAPIListWithViolations.Add((Units_Mod.ConvertPressure(criticalPressure, "psid", ComponentData.ParameterData.PreferredUnits(11), -1)).ToString)
            appliedAPIListWithViolations.Add(ComponentData.ParameterData.PreferredUnits(11))

            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSBelowVaporMargins, appliedAPIListWithViolations, -1, False)

            If numberOfLoadedViolations > 1 Then
                appliedAPIListWithViolations = New List(Of String)
                appliedAPIListWithViolations.Add((numberOfLoadedViolations - 1).ToString)

                MessageManager.addMessage(MessageMgr.messageTypeEnum.PSLocationsBelowVaporMargins, appliedAPIListWithViolations, -1, False)

            End If

        Else 'numberOfLoadedViolations = 0 Or criticalPipe = 0

            'if there was no error, then report this in a way that it doesn't appear as an error...
            appliedAPIListWithViolations = New List(Of String)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFAAllVaporPressOK, appliedAPIListWithViolations, -1, False)
            appliedAPIListWithViolations = New List(Of String)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSAllVaporMarginsOK, appliedAPIListWithViolations, -1, False)

        End If
        TransOutFile.CloseFile(False)

    End Sub

    ''' <summary>
    ''' Runs only in steady-state pulsation mode with API 618 evaluation switched on. It takes rev/s
    ''' from PFAPumpSpeed, whereas CheckAPI674 uses PFAScenarioRPM. For each station, the mean
    ''' pressure comes from spectrum bin 0, and the limit scales with the square root of the average
    ''' sonic velocity over 1150.
    ''' </summary>
    Friend Sub CheckAPI618()
        'The code is only executed when the simulation completes and is not run online during the solver transient.

        'synchronous excitation is < 50% of Vsound/(2L)
        'one of the biggest difference between models is the assumption of the acoustic speed.

        Dim pipeIndex As Integer
        Dim sectionNum As Integer
        Dim timeStepIndex As Integer
        Dim violationSummary As String
        Dim pressureForCurrentTimeHistory() As Single
        Dim adjustedPumpSpeed As Single
        Dim adjSectionAcousticVelocityPressureForTime As Single
        Dim sectionNumberPressureMin As Single
        Dim sectionNumberPressureMax As Single

        Dim maxExceedanceData As maxAPIViolationForPipeSection
        Dim sortedViolations As New SortedList(Of Single, maxAPIViolationForPipeSection)(New DuplicateKeyComparer())
        Dim errorPeakLimit As Integer

        Dim numberOfLoadedViolations As Integer
        Dim APIListWithViolations As New List(Of String)

        If ComponentData.PFAParameters.PulsationFrequencyAnalysisMode <> GlobalDeclarations.pulsationFreqAnalysisModeEnum.SteadyStatePulsation OrElse
           ComponentData.PFAParameters.EvaluatingAPI618 = False Then
            Exit Sub
        End If

        If SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime.Count = 0 Then Exit Sub

        'open the output file
        TransOutFile.OpenFile(False, -1, False, False)
        If TransOutFile.FileIsOpen = False Then
            Exit Sub
        End If

        numberOfLoadedViolations = 0

        'for each pipe
        For pipeIndex = 1 To MaxPipeIndex

            'for all pipe sections in the data record
            For sectionNum = 0 To PipeObj(pipeIndex).NSections

                pressureForCurrentTimeHistory = New Single(ComponentData.TransientControl.TotalTimeSteps) {}

                'get the acoustic pressure wave speed
                sectionNumberPressureMax = TransOutFile.GetMaxMinTransWHSummaryValue(GlobalDeclarations.transFilePipeEnum.transFilePipeSonicVelocity,
                             PipeObj(pipeIndex).Number, sectionNum, GlobalDeclarations.MaxMinEnum.MaxFlag, "None", True)
                sectionNumberPressureMin = TransOutFile.GetMaxMinTransWHSummaryValue(GlobalDeclarations.transFilePipeEnum.transFilePipeSonicVelocity,
                             PipeObj(pipeIndex).Number, sectionNum, GlobalDeclarations.MaxMinEnum.MinFlag, "None", True)

                'get the average pressure wave speed at this location for the time history 
                adjSectionAcousticVelocityPressureForTime = (sectionNumberPressureMax + sectionNumberPressureMin) / 2

                Dim pressureForCurrentTimeHistoryMax As Single = -9.0E+29F
                Dim pressureForCurrentTimeHistoryMin As Single = 9.0E+29F

                For Counter1 = 1 To ComponentData.TransientControl.TotalTimeSteps Step 1
                    timeStepIndex = Counter1
                    pressureForCurrentTimeHistory(timeStepIndex) = CSng(SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime.Item(timeStepIndex - 1).Item(pipeIndex - 1).Item(sectionNum))
                    If pressureForCurrentTimeHistory(timeStepIndex) > pressureForCurrentTimeHistoryMax Then
                        pressureForCurrentTimeHistoryMax = pressureForCurrentTimeHistory(timeStepIndex)
                    End If

                    If pressureForCurrentTimeHistory(timeStepIndex) < pressureForCurrentTimeHistoryMin Then
                        pressureForCurrentTimeHistoryMin = pressureForCurrentTimeHistory(timeStepIndex)
                    End If
                Next

                Dim forcingFunctionFreqList As New List(Of Double)
                Dim forcingFunctionMagnitudeList As New List(Of Double)

                Call FFTPressureWave_API618(pressureForCurrentTimeHistory, forcingFunctionFreqList, forcingFunctionMagnitudeList)
                ' Under the 2/N scaling, bin 0 reads twice the mean, so halving it gives the mean
                ' pressure of the record. The list must not be empty.
                Dim appliedPressureLimit As Single = CSng((forcingFunctionMagnitudeList.Item(0) / 2))

                ' A mean above 5000 counts as a violation but adds no entry to sortedViolations,
                ' so the reported count can exceed the number of listed entries.
                If appliedPressureLimit > 5000 Then
                    'all other criteria ignored when the pressure is too high, only flag the pressure
                    numberOfLoadedViolations += 1
                Else

                    'get the rotation (CPS) in hertz
                    adjustedPumpSpeed = ComponentData.PFAParameters.PFAPumpSpeed / 60
                    Dim PlimitNumerator As Single
                    If appliedPressureLimit > 50 Then
                        ' The limit percentage is √(c/1150) × 300 / √(P × ID in inches × rev/s),
                        ' with P floored at 50 in the other branch. Example: c = 1150, P = 500, ID
                        ' = 6 in and 300 rpm (5 rev/s) give 300/√15000 ≈ 2.449%.
                        PlimitNumerator = CSng(Math.Sqrt(adjSectionAcousticVelocityPressureForTime / 1150) * 300 /
                                            Math.Sqrt(appliedPressureLimit *
                                            (PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12) * adjustedPumpSpeed))
                    Else
                        PlimitNumerator = CSng(Math.Sqrt(adjSectionAcousticVelocityPressureForTime / 1150) * 300 /
                                            Math.Sqrt(50 *
                                            (PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12) * adjustedPumpSpeed))
                    End If

                    ' Applies that percentage to the mean pressure: 500 × 2.449/100 ≈ 12.25.
                    Dim PLimitOverallPeakValue As Single = CSng(appliedPressureLimit * (PlimitNumerator / 100))

                    'This population of a structure containing the max values needs to repopulate the list of values in the main UI module.
                    maxExceedanceData = New maxAPIViolationForPipeSection(pipeIndex, sectionNum)

                    Dim divergenceLimit As Single
                    For Count4 = 1 To forcingFunctionFreqList.Count - 1
                        'we don't consider the DC content in the violation computations
                        'need to check all peak components for when they exceed the cutoff frequency 
                        If forcingFunctionFreqList.Item(Count4) >= ComponentData.PFAParameters.PFACutoffFrequency Then
                            Exit For
                        End If

                        ' The per-bin limit falls with √(f / rev-per-second). At 20 Hz with 5
                        ' rev/s, the 12.25 limit becomes 6.12.
                        divergenceLimit = CSng(PLimitOverallPeakValue / Math.Sqrt(forcingFunctionFreqList.Item(Count4) / adjustedPumpSpeed))
                        If forcingFunctionMagnitudeList.Item(Count4) > divergenceLimit Then

                            maxExceedanceData.violatedAPILimitation = True
                            Dim currentPercentOver As Single = CSng((forcingFunctionMagnitudeList.Item(Count4) / divergenceLimit) * 100.0)

                            If currentPercentOver > maxExceedanceData.maxPercentOfLimit Then
                                maxExceedanceData.UpdateMaxViolationData(forcingFunctionFreqList.Item(Count4), forcingFunctionMagnitudeList.Item(Count4), divergenceLimit, currentPercentOver)
                            End If
                        End If
                    Next Count4

                    'sort the data based on the percent over value for each of the errors.
                    If maxExceedanceData.violatedAPILimitation Then
                        numberOfLoadedViolations += 1
                        sortedViolations.Add(maxExceedanceData.maxPercentOfLimit, maxExceedanceData)
                    End If
                End If 'the code block for anything below 5000 psi

            Next sectionNum

        Next pipeIndex


        'create data report...
        If numberOfLoadedViolations > 0 Then

            APIListWithViolations = New List(Of String)
            APIListWithViolations.Add(numberOfLoadedViolations.ToString)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFANumMaxPeakExceeded, APIListWithViolations, -1, False)
            APIListWithViolations = New List(Of String)
            APIListWithViolations.Add(numberOfLoadedViolations.ToString)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSNumItems, APIListWithViolations, -1, False)

            'limit the list to the maximum ten entries
            If sortedViolations.Count <= 10 Then
                errorPeakLimit = sortedViolations.Count
            Else
                errorPeakLimit = 10
                APIListWithViolations = New List(Of String)
                APIListWithViolations.Add((errorPeakLimit).ToString)
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PSMostSevere, APIListWithViolations, -1, False)
            End If

            'build error reporting along the lines of existing warnings
            For Count5 = sortedViolations.Count - 1 To (sortedViolations.Count - errorPeakLimit) Step -1


                Dim maxViolation As maxAPIViolationForPipeSection = sortedViolations.Values(Count5)

                If ComponentData.ParameterData.SIDefault = False Then
                    APIListWithViolations = New List(Of String)
                    APIListWithViolations.Add(maxViolation.pipeNumber.ToString)
                    APIListWithViolations.Add(maxViolation.pipeStation.ToString)
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.amplitudeLimit.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.harmonicFrequency.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.amplitude.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.maxPercentOfLimit.ToString, 3, 0))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PSItemsPSI, APIListWithViolations, -1, False)
                Else
                    Dim peakLimitInKPa As Single = Units_Mod.ConvertPressure(maxViolation.amplitudeLimit, "psia", "KPa", -1)
                    Dim observedPressureInKPa As Single = Units_Mod.ConvertPressure(maxViolation.amplitude, "psia", "KPa", -1)
                    APIListWithViolations = New List(Of String)
                    APIListWithViolations.Add(maxViolation.pipeNumber.ToString)
                    APIListWithViolations.Add(maxViolation.pipeStation.ToString)
                    APIListWithViolations.Add(CommonNumbers.FormatNum(peakLimitInKPa.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.harmonicFrequency.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(observedPressureInKPa.ToString, 3, 0))
                    APIListWithViolations.Add(CommonNumbers.FormatNum(maxViolation.maxPercentOfLimit.ToString, 3, 0))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PSItemsKPA, APIListWithViolations, -1, False)
                End If

            Next

        Else 'no errors exceeded

            MessageManager.addMessage(MessageMgr.messageTypeEnum.PFAAllPeakPressOK, APIListWithViolations, -1, False)
            APIListWithViolations = New List(Of String)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PSAllOK, APIListWithViolations, -1, False)
        End If

        TransOutFile.CloseFile(False)

    End Sub

    ''' <summary>
    ''' Builds the same limit curve as CheckAPI618 for one station, reading pressure in psia from
    ''' the output file over the start-to-stop window. Passed is False only for a mean above 5000,
    ''' and the curve is still built in that case. Returns Nothing if the file will not open.
    ''' </summary>
    Friend Function CreateAPI618LimitCurveForGraphs(ByVal pipeTag As Integer, ByVal pipeSection As Integer, ByVal units As String) As Tuple(Of Boolean, List(Of Single), List(Of Single))
        'checks the API618 criteria for pulsation stability (peak values < API RP 618 limit) at the data level (that is when the simulation is complete).

        'returns tuple that can be used to demonstrate if an error exists first, then the x-values and Y-values of the limit curve.

        'assumptions:
        '- synchronous excitation is < 50% of Vsound/(2L)

        Dim AmplitudeArgument As Single
        Dim lastAmplitude As Single
        Dim pipeIndex As Integer
        Dim Counter As Integer
        Dim frequencyRatio As Double
        Dim Passed As Boolean = True 'turn to trigger an overflow, MaxExceeded as true
        Dim timeIndex As Integer
        Dim pressureTimeHistory() As Single 'an individual record
        ' CInt rounds the start and stop seconds to whole seconds, with halves going to the even
        ' number (0.5 becomes 0, 1.5 becomes 2).
        Dim startTime As Integer = CInt(ComponentData.TransientControl.StartTimeSeconds) 'start of first cycle
        Dim stopTime As Integer = CInt(ComponentData.TransientControl.StopTimeSeconds) 'end of last cycle
        Dim xList As New List(Of Single)
        Dim yList As New List(Of Single)
        Dim frequencyList As List(Of Double)
        Dim magnitudeList As List(Of Double)
        Dim fundamentalVsym As Double
        Dim cyclesPerSecond As Double
        Dim appliedPressureLimit As Double
        Dim sectionNumberPressureMin As Single
        Dim sectionNumberPressureMax As Single
        Dim pLimitNumerator As Double
        Dim adjSectionAcousticVelocityPressure As Double

        'open the output file
        TransOutFile.OpenFile(False, -1, False, False)
        If TransOutFile.FileIsOpen = False Then
            Return Nothing
        End If

        pipeIndex = PipeIndexFromTag(pipeTag)

        TransOutFile.GetRangePipeXStreamValues(GlobalDeclarations.transFilePipeEnum.transFilePipePressureStatic,
                    PipeObj(pipeIndex).Number, pipeSection, timeIndex, pressureTimeHistory,
                    startTime, stopTime, -1, -1, "psia", False, False, Nothing)

        frequencyList = New List(Of Double)
        magnitudeList = New List(Of Double)

        Call FFTPressureWave_API618(pressureTimeHistory, frequencyList, magnitudeList)

        'divide the Fundamental Amplitude by 2 to get the live value (Eq. A.4.5)
        fundamentalVsym = magnitudeList.Item(0) / 2.0

        'convert the pumps running speed "rev per minute" into "Revs per sec
        cyclesPerSecond = ComponentData.PFAParameters.PFAPumpSpeed / 60

        'the average speed of sound in the pipe section for the time history
        sectionNumberPressureMax = TransOutFile.GetMaxMinTransWHSummaryValue(GlobalDeclarations.transFilePipeEnum.transFilePipeSonicVelocity,
             PipeObj(pipeIndex).Number, pipeSection, GlobalDeclarations.MaxMinEnum.MaxFlag, "None", True)
        sectionNumberPressureMin = TransOutFile.GetMaxMinTransWHSummaryValue(GlobalDeclarations.transFilePipeEnum.transFilePipeSonicVelocity,
             PipeObj(pipeIndex).Number, pipeSection, GlobalDeclarations.MaxMinEnum.MinFlag, "None", True)

        adjSectionAcousticVelocityPressure = (sectionNumberPressureMax + sectionNumberPressureMin) / 2

        If fundamentalVsym > 5000 Then
            Passed = False
        End If

        If fundamentalVsym > 50 Then
            pLimitNumerator = Math.Sqrt(adjSectionAcousticVelocityPressure / 1150) * 300 /
                Math.Sqrt(fundamentalVsym *
                  (PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12) * cyclesPerSecond)
        Else
            pLimitNumerator = Math.Sqrt(adjSectionAcousticVelocityPressure / 1150) * 300 /
                Math.Sqrt(50 *
                 (PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12) * cyclesPerSecond)
        End If
        'going to make the list of data as a tuple - will plot it on its own graphic
        appliedPressureLimit = fundamentalVsym * (pLimitNumerator / 100)

        'consider the full response from 0 to the cutoff frequency in 100 points
        For Counter = 1 To 100

            ' Produces 100 points from cutoff/100 up to the cutoff; 66 Hz gives 0.66, 1.32, … 66.
            ' Frequency 0 is left out, since the limit divides by its square root.
            AmplitudeArgument = ComponentData.PFAParameters.PFACutoffFrequency * Counter / 100
            frequencyRatio = AmplitudeArgument / cyclesPerSecond
            lastAmplitude = appliedPressureLimit / Math.Sqrt(frequencyRatio)

            'convert to the requested units
            lastAmplitude *= Units_Mod.ConvertPressure(1.0F, "psia", units, -1)
            xList.Add(AmplitudeArgument)
            yList.Add(lastAmplitude)
        Next

        TransOutFile.CloseFile(False)

        Return System.Tuple.Create(Passed, xList, yList)


    End Function

    Friend Function CreateAPI674LimitCurveForGraphs(ByVal pipeTag As Integer, ByVal units As String) As Tuple(Of Boolean, List(Of Single), List(Of Single))

        Dim Counter As Integer
        Dim dh As Double
        Dim dhp As Double
        Dim AmplitudeArgument As Single
        Dim lastAmplitude As Single
        Dim ThisHarmonicPressure As Double
        Dim xList As New List(Of Single)
        Dim yList As New List(Of Single)

    End Function


#Region "Setup for PFA Form Data Display from Excel or Elsewhere Data"

    ''' <summary>
    ''' Runs every check and returns False if any of them fails; it reports nothing itself. The
    ''' filter and cutoff checks apply only to the options in use.
    ''' </summary>
    Friend Function IsPFADefined() As Boolean
        Dim ValidData As Boolean = True
        With ComponentData.PFAParameters
            If .PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation Then
                If JctIndexFromTag(.PFAPulseLocationTag) = 0 Then
                    'this is not valid; there are no junctions for the pulse
                    ValidData = False
                End If
            ElseIf .PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation Then
                If .IsReciprocatingCompressorAnalysis Then
                    If .PFAPumpSpeed <= 0 Then
                        ValidData = False
                    End If
                    If .PFAPumpNumHeads <= 0 Then
                        ValidData = False
                    End If
                End If
                If .UsePulsationSteadying Then
                    Select Case .AllowedMismatchAvgPressure_ToleranceType
                        Case Is = SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                            If .AllowedMismatchAvgPressure_Absolute <= 0 Then ValidData = False
                            If .AllowedMismatchAvgPressure_Relative <= 0 Then ValidData = False
                        Case Is = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                            ' Either tolerance alone is enough; the check fails only when both are
                            ' non-positive.
                            If .AllowedMismatchAvgPressure_Absolute <= 0 And
                                .AllowedMismatchAvgPressure_Relative <= 0 Then ValidData = False
                        Case Is = SolverGasTranSettings.ToleranceType.AbsoluteOnly
                            If .AllowedMismatchAvgPressure_Absolute <= 0 Then ValidData = False
                        Case Is = SolverGasTranSettings.ToleranceType.RelativeOnly
                            If .AllowedMismatchAvgPressure_Relative <= 0 Then ValidData = False
                    End Select
                    If .MaximumSettlingBlocks <= 0 Then ValidData = False
                    If .RevolutionsOrStepsPerSettlingBlock <= 0 Then ValidData = False
                    If .SuccessiveSettlingBlocksRequired <= 0 Then ValidData = False
                End If
            End If
            If .PFAPulseMagnitudeType = 1 Then
                If UnitsExist(.PFAPulseMagnitudeUnits) = False Then ValidData = False
                If .PFAPulseMagnitudeValue <= 0 Then ValidData = False
            End If
            If .PFAUseFiltering Then
                If .PFAFilterOrder < 1 Or .PFAFilterOrder > 10 Then ValidData = False
                If .PFAFilterRipple <= 0 Then ValidData = False
            End If
            Dim errorStr As String = ""
            ' The cutoff rules depend on GetAppNumber. 9 checks by cutoff type, 20 only needs a
            ' positive cutoff, and any other value skips the cutoff checks.
            If GetAppNumber(errorStr) = 9 Then
                If .PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypeUser Then
                    If .PFACutoffFrequency <= 0 Then ValidData = False
                ElseIf .PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypePDPump Then
                    If .PFAPumpNumHeads < 1 Then ValidData = False
                    If .PFAPumpSpeed < 1 Then ValidData = False
                    If .PFAPumpSpeedBuffer < 0 Or .PFAPumpSpeedBuffer > 100.0 Then ValidData = False
                End If
            Else
                errorStr = ""
                If GetAppNumber(errorStr) = 20 Then
                    If .PFACutoffFrequency <= 0 Then ValidData = False
                End If
            End If
            ' The pump geometry and pressures checked here feed CalcPDPumpForceFunction.
            If .PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypePDPump Then
                If UnitsExist(.PFAPumpMinRPMUnits) = False Then ValidData = False
                If .PFAPumpMinRPM <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpBoreUnits) = False Then ValidData = False
                If .PFAPumpBore <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpStrokeUnits) = False Then ValidData = False
                If .PFAPumpStroke <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpRodLengthUnits) = False Then ValidData = False
                If .PFAPumpRodLength <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpRodDiameterUnits) = False Then ValidData = False
                If .PFAPumpRodDiameter <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpClearanceUnits) = False Then ValidData = False
                If .PFAPumpClearance <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpSuctionPressUnits) = False Then ValidData = False
                If .PFAPumpSuctionPress <= 0 Then ValidData = False
                If UnitsExist(.PFAPumpDischargePressUnits) = False Then ValidData = False
                If .PFAPumpDischargePress <= 0 Then ValidData = False
            End If
        End With 'ComponentData.PFAParameters
        Return ValidData
    End Function

    ''' <summary>
    ''' Once the data is defined, returns True at once for any mode other than natural-frequency
    ''' evaluation. Otherwise it collects every problem, shows them together in a modal list, and
    ''' returns False if there is any.
    ''' </summary>
    Friend Function CheckPFADataIsConsistent() As Boolean
        Dim tempList As New List(Of String)
        If IsPFADefined() = False Then
            tempList.Add("The PFA data is not defined.")
        Else
            If ComponentData.PFAParameters.PulsationFrequencyAnalysisMode <> pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation Then Return True
            ' Recomputes the setup so mvarInitialSteadyStateFlow holds the junction's current flow
            ' before the comparisons below.
            Call CalculatePulsationSetupVariables(ComponentData.PFAParameters)
            Call CalculateSectionPipesVariables()

            'general data
            'pulse start time
            If ComponentData.PFAParameters.PFAPulseStartTime *
                    Convert_To_seconds(ComponentData.PFAParameters.PFAPulseStartTimeUnits) >
                    ComponentData.TransientControl.StopTimeSeconds Then
                tempList.Add("The pulse start time is past the end time of the model.")
            End If
            Dim JunctionIndexFromPFAData As JunctionCommon = Nothing
            Dim pulseJunctionNumAndName As String = "None"
            ' Any failure while looking up the pulse junction or its name becomes a list entry
            ' instead of an exception.
            Try
                JunctionIndexFromPFAData =
                    JctObj(JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag))
                pulseJunctionNumAndName =
                    JunctionIndexFromPFAData.NumberAndName(True, 1, False)
            Catch ex As Exception
                'error to add to the list
                tempList.Add("The junction to apply the pulse to is not defined.")
            End Try
            If ComponentData.ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 0 And
                    JunctionIndexFromPFAData IsNot Nothing AndAlso
                    pulseJunctionNumAndName <> "None" Then
                With JunctionIndexFromPFAData
                    Select Case .JctType
                        Case JunctionTypes.jnctypPUMP
                            If .JPump.IsFixedFlowPump Then
                                If (.JPump.DesignFlowHead) <> mvarInitialSteadyStateFlow Or
                                        .JPump.DesignFlowHeadUnits <>
                                        ComponentData.PFAParameters.PFAPulseMagnitudeUnits Then
                                    tempList.Add("The pump (" & pulseJunctionNumAndName & ") where the pulse is " &
                                                 "applied has a different steady-state flow than when first set up " &
                                                 "for the PFA Module.")
                                End If
                                ' Fewer than 4 transient points is treated as invalid data.
                                If (.JPump.TransientData(0).NumDataPoints < 4) Then
                                    tempList.Add("The transient data on the pump (" & pulseJunctionNumAndName &
                                                 ") where the pulse was applied is no longer valid."
                                        )
                                Else
                                    Dim firstTimeFlow As Single = .JPump.TransientData(0).YValue(1, 1)
                                    ' YValue is 1-based, so NumDataPoints is the last point. The
                                    ' comparisons use exact equality of Single values.
                                    Dim lastTimeFlow As Single =
                                        .JPump.TransientData(0).YValue(.JPump.TransientData(0).NumDataPoints, 1)
                                    If firstTimeFlow <> lastTimeFlow Or firstTimeFlow <> mvarInitialSteadyStateFlow Then
                                        tempList.Add("The transient data on the pump (" & pulseJunctionNumAndName &
                                                     ") where the pulse was applied is no longer valid.")
                                    End If
                                End If
                            Else
                                tempList.Add("The pump (" & pulseJunctionNumAndName & ") where the pulse is " &
                                             "applied is no longer set to a fixed-flow pump, which is required by " &
                                             "the PFA Module.")
                            End If
                        Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                            With .JFlowKnown
                                Select Case .FlowType
                                    Case Is = 0, Is = 1
                                        If .Flow <> mvarInitialSteadyStateFlow Or
                                                .FlowUnits <> ComponentData.PFAParameters.PFAPulseMagnitudeUnits Then
                                            tempList.Add(
                                                "The assigned flow (" & pulseJunctionNumAndName & ") where the " &
                                                "pulse is applied has a different steady-state flow than " &
                                                "when first set up for the PFA Module."
                                                )
                                        End If
                                        If (.TransientData(0).NumDataPoints < 4) Then
                                            tempList.Add("The transient data on the assigned flow (" &
                                                         pulseJunctionNumAndName & ") where the pulse was applied " &
                                                         "is no longer valid.")
                                        Else
                                            Dim firstTimeFlow As Single = .TransientData(0).YValue(1, 1)
                                            Dim lastTimeFlow As Single =
                                                .TransientData(0).YValue(.TransientData(0).NumDataPoints, 1)
                                            If firstTimeFlow <> lastTimeFlow Or
                                                    firstTimeFlow <> mvarInitialSteadyStateFlow Then
                                                tempList.Add("The transient data on the assigned flow (" &
                                                             pulseJunctionNumAndName & ") where the pulse was applied " &
                                                             "is no longer valid.")
                                            End If
                                        End If
                                    Case Else
                                        tempList.Add("The junction (" & pulseJunctionNumAndName & ") where the pulse " &
                                                     "is applied is no longer set to a fixed-flow pump or an " &
                                                     "assigned flow, which is required by the PFA Module.")
                                End Select
                            End With
                    End Select
                End With
            End If
        End If

        If tempList.Count > 0 Then
            Dim PFAErrorList As General_Info_Form
            PFAErrorList = New General_Info_Form
            With PFAErrorList
                .HideHelp()
                DirectCast(PFAErrorList, System.Windows.Forms.Form).Text = "Errors With PFA Data"
                .LBL_Header.Text = "Data Errors:"
                .ShowDataWithList(0, 0, tempList, True, True)
            End With
            PFAErrorList.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            PFAErrorList.ShowDialog(FORMWorkspace)
            Return False
        Else
            Return True
        End If
    End Function

#End Region

End Module
