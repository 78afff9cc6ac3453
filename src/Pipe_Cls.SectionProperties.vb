' Exposes the pipe's per-section simulation results as indexed properties, each reading or writing
' one element of a backing array chosen by the section index nSec. Most quantities share one
' layout: an Old value that is read-only, a New value that callers can set, and read-only Min,
' Max, MinTime and MaxTime values stored in parallel arrays, so an extreme and its time sit at the
' same index. A few properties build on the arrays: FlowSecNew averages the upstream and
' downstream flows, VVSecOld can clamp negatives, and the thermal properties pick a radial node or
' surface. The thermal properties fall back to GetSpecialOutputFlags when the heat transfer model
' is not above HTModel_Constant_Surface. No accessor checks its index, so callers must pass a
' section that lies within the array bounds.
Imports DevExpress.Office.Utils
Imports DevExpress.XtraEditors
Imports System.Math
Imports AFT
Imports Northwoods.Go

Partial Friend Class Pipe_Cls
#Region " Specified Second Arrays "
    '***Used for Graphing Purposes***
    Friend ReadOnly Property TStaticSecMaxTime(ByVal nSec As Long) As Double
        Get
            ' This region exposes only the MaxTime entry for static temperature. Like every
            ' indexed accessor here, an nSec outside the array bounds throws
            ' IndexOutOfRangeException instead of returning a default.
            Return mvarTStaticSecMaxTime(nSec)
        End Get
    End Property

    '***Static Temperature
    Friend ReadOnly Property TStagSecOld(ByVal nSec As Long) As Double
        Get
            ' Old values are read-only here, so callers can compare against them but can only
            ' change the New arrays. For example, reading TStagSecOld(3) and writing
            ' TStagSecNew(3) touch two separately named arrays at the same section.
            Return mvarTStagSecOld(nSec)
        End Get
    End Property
    Friend Property TStagSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarTStagSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The setter stores the value unchecked. It does no range test, does not update the
            ' Min or Max arrays and does not copy into the Old array, so any tracking of extremes
            ' has to happen wherever those arrays are written.
            mvarTStagSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property TStagSecMin(ByVal nSec As Long) As Double
        Get
            ' This file offers no setter for Min or Max, so their arrays can only change through
            ' direct writes to mvarTStagSecMin and mvarTStagSecMax.
            Return mvarTStagSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property TStagSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarTStagSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property TStagSecMinTime(ByVal nSec As Long) As Double
        Get
            ' Each MinTime or MaxTime entry comes from its own array at the same index as the
            ' matching Min or Max, so TStagSecMin(4) and TStagSecMinTime(4) describe the same
            ' section. Mixing indices pairs an extreme with the wrong time.
            Return mvarTStagSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property TStagSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarTStagSecMaxTime(nSec)
        End Get
    End Property
    '****Static Saturation Temperature
    Friend ReadOnly Property TemperatureSaturationSecOld(ByVal nSec As Long) As Double
        Get
            ' Saturation temperatures repeat the Old/New/Min/Max/Time layout. Each accessor reads
            ' exactly one array element and applies no conversion.
            Return mvarTemperatureSaturationSecOld(nSec)
        End Get
    End Property
    Friend Property TemperatureSaturationSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSaturationSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' This write changes the New saturation temperature of one section only. The Old array
            ' for that section keeps its value until something writes
            ' mvarTemperatureSaturationSecOld.
            mvarTemperatureSaturationSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property TemperatureSaturationSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSaturationSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property TemperatureSaturationSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSaturationSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property TemperatureSaturationSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSaturationSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property TemperatureSaturationSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSaturationSecMaxTime(nSec)
        End Get
    End Property
    '*****Static TemperatureSuperheat
    Friend ReadOnly Property TemperatureSuperheatSecOld(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecOld(nSec)
        End Get
    End Property
    Friend Property TemperatureSuperheatSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' Superheat is stored as given. Nothing here derives it from the temperature or
            ' saturation arrays, because each of the three is written independently through its
            ' own setter.
            mvarTemperatureSuperheatSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property TemperatureSuperheatSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property TemperatureSuperheatSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property TemperatureSuperheatSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property TemperatureSuperheatSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarTemperatureSuperheatSecMaxTime(nSec)
        End Get
    End Property

    '***Static Enthalpy ******
    Friend ReadOnly Property EnthalpyStaticSecOld(ByVal nSec As Long) As Double
        Get
            ' Static and stagnation enthalpy live in separate arrays. Reading
            ' EnthalpyStaticSecOld(n) never consults the stagnation arrays, and the reverse also
            ' holds.
            Return mvarEnthalpyStaticSecOld(nSec)
        End Get
    End Property
    Friend Property EnthalpyStaticSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStaticSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The static enthalpy setter writes only mvarEnthalpyStaticSecNew. The stagnation
            ' value for the same section is left as it was.
            mvarEnthalpyStaticSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property EnthalpyStaticSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStaticSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property EnthalpyStaticSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStaticSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property EnthalpyStaticSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStaticSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property EnthalpyStaticSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStaticSecMaxTime(nSec)
        End Get
    End Property
    '***Stagnation Enthalpy***
    Friend ReadOnly Property EnthalpyStagSecOld(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecOld(nSec)
        End Get
    End Property
    Friend Property EnthalpyStagSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' Stagnation enthalpy is written unchecked, like the other New setters. A section that
            ' has never been written returns whatever the array element held initially.
            mvarEnthalpyStagSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property EnthalpyStagSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property EnthalpyStagSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property EnthalpyStagSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property EnthalpyStagSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarEnthalpyStagSecMaxTime(nSec)
        End Get
    End Property

    'Static Vel Section
    Friend ReadOnly Property VelSecOld(ByVal nSec As Long) As Double
        Get
            ' Velocity comes back exactly as stored, sign included. Unlike VVSecOld, negative
            ' entries are not clamped.
            Return mvarVelSecOld(nSec)
        End Get
    End Property
    Friend Property VelSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarVelSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' Writing a velocity does not recompute MachSecNew or VmVsmSecNew for the section;
            ' those are separate arrays with their own setters.
            mvarVelSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property VelSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarVelSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property VelSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarVelSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property VelSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarVelSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property VelSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarVelSecMaxTime(nSec)
        End Get
    End Property


    '***Mach number properties for each section needed for CASA***
    Friend ReadOnly Property MachSecOld(ByVal nSec As Long) As Double
        Get
            ' Mach values are stored here, not computed from VelSecNew and SonicVelStaticSecNew.
            ' The setter below is the only path in this file that changes them.
            Return mvarMachSecOld(nSec)
        End Get
    End Property
    Friend Property MachSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarMachSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarMachSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property MachSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarMachSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property MachSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarMachSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property MachSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarMachSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property MachSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarMachSecMaxTime(nSec)
        End Get
    End Property
    '****Section Flow****
    'UpStream
    Friend ReadOnly Property FlowUpSecOld(ByVal nSec As Long) As Double
        Get
            ' Upstream and downstream flows are held per section in separate arrays. FlowSecNew
            ' below combines the two New arrays.
            Return mvarFlowUpSecOld(nSec)
        End Get
    End Property
    Friend Property FlowUpSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarFlowUpSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' Writing an upstream flow immediately changes FlowSecNew for the same section,
            ' because that property reads this array on every call.
            mvarFlowUpSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property FlowUpSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarFlowUpSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property FlowUpSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarFlowUpSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property FlowUpSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarFlowUpSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property FlowUpSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarFlowUpSecMaxTime(nSec)
        End Get
    End Property
    'DownStream
    Friend ReadOnly Property FlowDnSecOld(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecOld(nSec)
        End Get
    End Property
    Friend Property FlowDnSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The downstream New flow feeds FlowSecNew in the same way as the upstream one.
            ' Setting only one of the two shifts the average by half the change.
            mvarFlowDnSecNew(nSec) = value
        End Set
    End Property
    'MIN
    Friend ReadOnly Property FlowDnSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property FlowDnSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property FlowDnSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property FlowDnSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarFlowDnSecMaxTime(nSec)
        End Get
    End Property
    'No Old test needed not available
    Friend ReadOnly Property FlowSecNew(ByVal nSec As Long) As Double
        Get
            ' Averages the upstream and downstream New flows of one section. For example, up 10.0
            ' and down 12.0 give 0.5 * 22.0 = 11.0. There is no setter, so changing it means
            ' setting FlowUpSecNew or FlowDnSecNew.
            Return 0.5 * (mvarFlowUpSecNew(nSec) + mvarFlowDnSecNew(nSec))
        End Get
    End Property

    '***RE NUMBER***
    'Upstream
    Friend ReadOnly Property REUpSecOld(ByVal nSec As Long) As Double
        Get
            ' Only the upstream RE set has Old and New accessors. The downstream set below exposes
            ' extremes and times alone.
            Return mvarREUpSecOld(nSec)
        End Get
    End Property
    Friend Property REUpSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarREUpSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The upstream RE setter writes the array directly. It does not touch REUpSecMin or
            ' REUpSecMax.
            mvarREUpSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property REUpSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarREUpSecMin(nSec)
        End Get
    End Property
    'Max
    Friend ReadOnly Property REUpSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarREUpSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property REUpSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarREUpSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property REUpSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarREUpSecMaxTime(nSec)
        End Get
    End Property
    ''' <summary>
    ''' Downstream RE values are read from the mvarREDn arrays, even though the property names spell
    ''' Down in full.
    ''' </summary>
    Friend ReadOnly Property REDownSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarREDnSecMin(nSec)
        End Get
    End Property
    'Downstream
    'Max
    Friend ReadOnly Property REDownSecMax(ByVal nSec As Long) As Double
        Get
            ' REDownSecMax and REDownSecMaxTime index parallel arrays. Use the same nSec for both
            ' to get a maximum together with its time.
            Return mvarREDnSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property REDownSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarREDnSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property REDownSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarREDnSecMaxTime(nSec)
        End Get
    End Property

    '***Density***
    'Static Density
    'Old Density
    Friend ReadOnly Property RhoStaticSecOld(ByVal nSec As Long) As Double
        Get
            ' Static and stagnation density each have their own Old, New, Min, Max and time
            ' arrays. No accessor converts between the two.
            Return mvarRhoStaticSecOld(nSec)
        End Get
    End Property
    Friend Property RhoStaticSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStaticSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The static density setter replaces the stored element outright. It does not
            ' recompute stagnation density or any other property.
            mvarRhoStaticSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property RhoStaticSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStaticSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property RhoStaticSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStaticSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property RhoStaticSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStaticSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property RhoStaticSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStaticSecMaxTime(nSec)
        End Get
    End Property
    '***Density Stagnation ****
    'Old Density
    Friend ReadOnly Property RhoStagSecOld(ByVal nSec As Long) As Double
        Get
            ' The stagnation density Old value is read-only, exactly as for the static set above.
            Return mvarRhoStagSecOld(nSec)
        End Get
    End Property
    Friend Property RhoStagSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStagSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarRhoStagSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property RhoStagSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStagSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property RhoStagSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStagSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property RhoStagSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStagSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property RhoStagSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarRhoStagSecMaxTime(nSec)
        End Get
    End Property


    '***Vel Sonic Static (Most Common Use ***

    'Old Vel Sonic Static
    Friend ReadOnly Property SonicVelStaticSecOld(ByVal nSec As Long) As Double
        Get
            ' The sonic velocity setter stores directly, so SonicVelStaticSecNew returns whatever
            ' was last written for that section.
            Return mvarSonicVelStaticSecOld(nSec)
        End Get
    End Property
    Friend Property SonicVelStaticSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarSonicVelStaticSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarSonicVelStaticSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property SonicVelStaticSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarSonicVelStaticSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property SonicVelStaticSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarSonicVelStaticSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property SonicVelStaticSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarSonicVelStaticSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property SonicVelStaticSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarSonicVelStaticSecMaxTime(nSec)
        End Get
    End Property
    '****Beta ****
    Friend ReadOnly Property BetaSecOld(ByVal nSec As Long) As Double
        Get
            ' Beta, Gamma and Cp each repeat the six-accessor layout. None applies units, limits
            ' or defaults, so a section that was never written returns the array's initial element
            ' value.
            Return mvarBetaSecOld(nSec)
        End Get
    End Property
    Friend Property BetaSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarBetaSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarBetaSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property BetaSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarBetaSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property BetaSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarBetaSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property BetaSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarBetaSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property BetaSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarBetaSecMaxTime(nSec)
        End Get
    End Property
    '****GammaSec ****
    'GammaOld
    Friend ReadOnly Property GammaSecOld(ByVal nSec As Long) As Double
        Get
            ' Gamma values are read from mvarGammaSecOld without any check that they are positive
            ' or non-zero.
            Return mvarGammaSecOld(nSec)
        End Get
    End Property
    'GammaNew
    Friend Property GammaSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarGammaSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarGammaSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property GammaSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarGammaSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property GammaSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarGammaSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property GammaSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarGammaSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property GammaSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarGammaSecMaxTime(nSec)
        End Get
    End Property

    '****Specific Heat ****
    Friend ReadOnly Property CpSpecificHeatSecOld(ByVal nSec As Long) As Double
        Get
            ' Cp is indexed by section like the others. An nSec that is valid for one array is
            ' only valid here if this array has the same bounds.
            Return mvarCpSpecificHeatSecOld(nSec)
        End Get
    End Property
    Friend Property CpSpecificHeatSecNew(ByVal nSec As Long) As Double
        Get
            Return mvarCpSpecificHeatSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarCpSpecificHeatSecNew(nSec) = value
        End Set
    End Property
    'Min
    Friend ReadOnly Property CpSpecificHeatSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarCpSpecificHeatSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property CpSpecificHeatSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarCpSpecificHeatSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property CpSpecificHeatSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarCpSpecificHeatSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property CpSpecificHeatSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarCpSpecificHeatSecMaxTime(nSec)
        End Get
    End Property

    '****VVSec ****
    'VVOld
    Friend ReadOnly Property VVSecOld(ByVal nSec As Long, Optional ByVal GetNumeric As Boolean = True) As Double
        Get
            ' With GetNumeric left at its default of True, a negative stored value reads as 0.0;
            ' for example, -0.3 becomes 0.0 while 0.7 stays 0.7. Passing False returns the raw
            ' stored value. VB And evaluates both operands, so the array is read even when
            ' GetNumeric is False, and an out-of-range nSec throws either way.
            If GetNumeric And mvarVVSecOld(nSec) < 0 Then Return 0.0# Else Return mvarVVSecOld(nSec)
        End Get
    End Property
    'VVNew
    Friend Property VVSecNew(ByVal nSec As Long) As Double
        Get
            ' The New value is stored and returned raw. The negative clamp applies only on the Old
            ' side, through VVSecOld.
            Return mvarVVSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarVVSecNew(nSec) = value
        End Set
    End Property
    'VVSecMax
    Friend ReadOnly Property VVSecMax(ByVal nSec As Long) As Double
        Get
            ' VV tracks only a maximum and its time here; there is no Min or MinTime accessor for
            ' it.
            Return mvarVVSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property VVSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarVVSecMaxTime(nSec)
        End Get
    End Property

    '***Dynamic Viscosity ****
    Friend ReadOnly Property DynamicViscositySecOld(ByVal nSec As Long) As Double
        Get
            ' Dynamic viscosity follows the full Old/New/Min/Max/Time layout with no conversion on
            ' read.
            Return mvarDynamicViscositySecOld(nSec)
        End Get
    End Property
    Friend Property DynamicViscositySecNew(ByVal nSec As Long) As Double
        Get
            Return mvarDynamicViscositySecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarDynamicViscositySecNew(nSec) = value
        End Set
    End Property
    'Viscosity Min
    Friend ReadOnly Property DynamicViscositySecMin(ByVal nSec As Long) As Double
        Get
            Return mvarDynamicViscositySecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property DynamicViscositySecMax(ByVal nSec As Long) As Double
        Get
            Return mvarDynamicViscositySecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property DynamicViscositySecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarDynamicViscositySecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property DynamicViscositySecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarDynamicViscositySecMaxTime(nSec)
        End Get
    End Property
    '****R ****
    Friend Property RSec(ByVal nSec As Long) As Double
        Get
            ' RSec keeps one value per section with no Old, Min, Max or time companion, so each
            ' write replaces the only copy.
            Return mvarRSec(nSec)
        End Get
        Set(ByVal value As Double)
            mvarRSec(nSec) = value
        End Set
    End Property
    '********************************************************
    '***V/Vs ****
    'VVNew
    Friend Property VmVsmSecNew(ByVal nSec As Long) As Double
        Get
            ' VmVsm has New, Min, Max and time accessors but no Old accessor.
            Return mvarVmVsmSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarVmVsmSecNew(nSec) = value
        End Set
    End Property
    'VVSecMin
    Friend ReadOnly Property VmVsmSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarVmVsmSecMin(nSec)
        End Get
    End Property
    'VVSecMax
    Friend ReadOnly Property VmVsmSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarVmVsmSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property VmVsmSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarVmVsmSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property VmVsmSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarVmVsmSecMaxTime(nSec)
        End Get
    End Property

    '****Compressibility Factor for Gasses ****
    Friend Property ImSecNew(ByVal nSec As Long) As Double
        Get
            ' Like VmVsm, Im exposes no Old array. Its Min and Max are read-only through this
            ' file.
            Return mvarImSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarImSecNew(nSec) = value
        End Set
    End Property
    Friend ReadOnly Property ImSecMin(ByVal nSec As Long) As Double
        Get
            Return mvarImSecMin(nSec)
        End Get
    End Property
    Friend ReadOnly Property ImSecMax(ByVal nSec As Long) As Double
        Get
            Return mvarImSecMax(nSec)
        End Get
    End Property
    'min & max vs nTimeStep
    Friend ReadOnly Property ImSecMinTime(ByVal nSec As Long) As Double
        Get
            Return mvarImSecMinTime(nSec)
        End Get
    End Property
    Friend ReadOnly Property ImSecMaxTime(ByVal nSec As Long) As Double
        Get
            Return mvarImSecMaxTime(nSec)
        End Get
    End Property

    '******************FFACTOR****************************************************
    'Loaded directly in the pipe object for each flow direction
    Friend Property ffactorSecNew(ByVal nSec As Long) As Double
        Get
            ' Assigning to the property name is the older VB way of setting the return value and
            ' behaves like Return. The setter keeps one value per section, with no Old, Min or Max
            ' companion.
            ffactorSecNew = mvarffactorSecNew(nSec)
        End Get
        Set(ByVal value As Double)
            mvarffactorSecNew(nSec) = value
        End Set
    End Property
    '******************PInterior Old and New************************
    'These values are linked in directly to the flow and are
    '   currently load basedf on the flow of the system. This needs
    '   to be modified to support Maps.
    'NEW: The actuall value is not in the pipe object.
    'This is doen in the Code Base object
    Friend ReadOnly Property PInteriorOld(ByVal nSec As Long) As Double
        Get
            ' The Old interior value is read-only here, and this file gives no way to set it.
            Return mvarPInteriorOld(nSec)
        End Get
    End Property
    Friend Property PInteriorNew(ByVal nSec As Long) As Double
        Get
            Return mvarPInteriorNew(nSec)
        End Get
        Set(ByVal value As Double)
            ' The setter stores directly into mvarPInteriorNew. Reading PInteriorOld for the same
            ' section is unaffected.
            mvarPInteriorNew(nSec) = value
        End Set
    End Property
    '**********************Thermal Properties***************************************************
    'A summary of the routines and data from the thermal  properties is contained in:
    '   \6.NewHeatTransferModules\Heat Transfer Implementation\ThermalModelData structure
    '*************************Thermal******************************************

    Friend ReadOnly Property Thermal_MaximumStabilityNumber() As Double
        Get
            ' Holds a single pipe-wide value rather than one per section, so it takes no index.
            Thermal_MaximumStabilityNumber = mvarThermal_MaximumStabilityNumber
        End Get
    End Property

    Friend ReadOnly Property Thermal_MaxTempStabilityViolation() As Object
        Get
            ' The value is returned as Object, so callers get a late-bound value and must convert
            ' it before doing arithmetic. Under Option Strict On, using it directly as a number
            ' will not compile.
            Thermal_MaxTempStabilityViolation = mvarThermal_MaxTempStabilityViolation
        End Get
    End Property

    ''' <summary>
    ''' The temperature array is two-dimensional, indexed first by radial node and then by section.
    ''' Note that nSec is an Integer here, while the other section accessors take a Long.
    ''' </summary>
    Friend ReadOnly Property Thermal_TemperatureNew(ByVal iRadNode As Integer, ByVal nSec As Integer, Optional ByVal InnerOuterFlag As Integer = -1) As Double
        Get
            ' This test relies on the ordering of HTModels values. Any model ordered above
            ' HTModel_Constant_Surface reads the radial node array, while that model or any model
            ' ordered below it gets the fallback.
            If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
                ' InnerOuterFlag overrides iRadNode: 0 selects node 1, 1 selects one less than
                ' Thermal_NumberRadialThermalNodes, and the default of -1 or any other value keeps
                ' the iRadNode passed in. For example, with 6 radial nodes, a flag of 1 reads
                ' mvarThermal_TemperatureNew(5, nSec). Because iRadNode is ByVal, the override
                ' never reaches the caller.
                If InnerOuterFlag = 0 Then
                    'Inner{A=1}
                    iRadNode = 1
                ElseIf InnerOuterFlag = 1 Then
                    'Outer{A=2}
                    iRadNode = mvarThermal_NumberRadialThermalNodes - 1
                End If
                '**************New Method 5.1.08***************
                Thermal_TemperatureNew = mvarThermal_TemperatureNew(iRadNode, nSec)
            Else
                ' The fallback returns whatever GetSpecialOutputFlags yields for the arguments 3
                ' and False. A caller can only tell it apart from a real temperature by comparing
                ' against that same call.
                Thermal_TemperatureNew = GetSpecialOutputFlags(3, False)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The radial node count also fixes the outer node index used by Thermal_TemperatureNew, which
    ''' is this count minus one.
    ''' </summary>
    Friend ReadOnly Property Thermal_NumberRadialThermalNodes() As Integer
        Get
            Thermal_NumberRadialThermalNodes = mvarThermal_NumberRadialThermalNodes
        End Get
    End Property


    '5.6.08+
    Friend ReadOnly Property TemperatureRadialSurfSecMaxMin(ByVal iRadNodeNOTUSED As Integer, _
                                                            ByVal nSec As Integer, _
                                                            ByVal InnerOuterFlag As Integer, _
                                                            ByVal MaxMinFlag As GlobalDeclarations.MaxMinEnum) As Double
        Get
            ' The same model test as Thermal_TemperatureNew guards this property. The
            ' iRadNodeNOTUSED argument is never read, so only nSec, InnerOuterFlag and MaxMinFlag
            ' affect the result.
            If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
                ' A flag of 0 reads the inner-surface arrays, 1 reads the outer-surface arrays,
                ' and any other value also reads the outer-surface arrays.
                If InnerOuterFlag = 0 Then
                    'Inner The minimum past occurance
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        ' Only MaxMinEnum.MinFlag selects the Min array. Every other enum value,
                        ' not just a max flag, falls to the Max array.
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureInnerSurfSecMin(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureInnerSurfSecMax(nSec)
                    End If
                ElseIf InnerOuterFlag = 1 Then
                    'Outer
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureOuterSurfSecMin(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureOuterSurfSecMax(nSec)
                    End If
                Else
                    'The default is going to be the outer node
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        ' This branch reads the same arrays as flag 1, so passing -1 or 2 gives
                        ' the same result as passing 1.
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureOuterSurfSecMin(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMin = mvarTemperatureOuterSurfSecMax(nSec)
                    End If
                End If
            Else
                ' When the model is not above HTModel_Constant_Surface, this property returns the
                ' same GetSpecialOutputFlags(3, False) value as Thermal_TemperatureNew.
                TemperatureRadialSurfSecMaxMin = GetSpecialOutputFlags(3, False)
            End If
        End Get
    End Property
    Friend ReadOnly Property TemperatureRadialSurfSecMaxMinTime(ByVal iRadNodeNOTUSED As Integer, _
                                                                ByVal nSec As Integer, _
                                                                ByVal InnerOuterFlag As Integer, _
                                                                ByVal MaxMinFlag As GlobalDeclarations.MaxMinEnum) As Double
        Get
            ' This property makes the same selection as TemperratureRadialSurfSecMaxMin but reads
            ' the time arrays. Calling both with identical arguments gives an extreme together
            ' with its matching time.
            If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
                If InnerOuterFlag = 0 Then
                    'Inner The minimum past occurance
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureInnerSurfSecMinTime(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureInnerSurfSecMaxTime(nSec)
                    End If
                ElseIf InnerOuterFlag = 1 Then
                    'Outer
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureOuterSurfSecMinTime(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureOuterSurfSecMaxTime(nSec)
                    End If
                Else
                    'The default is going to be the outer node
                    If MaxMinFlag = GlobalDeclarations.MaxMinEnum.MinFlag Then
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureOuterSurfSecMinTime(nSec)
                    Else
                        TemperatureRadialSurfSecMaxMinTime = mvarTemperatureOuterSurfSecMaxTime(nSec)
                    End If
                End If
            Else
                ' This fallback matches the one in TemperatureRadialSurfSecMaxMin, so the value
                ' and its time read identically when the model has no radial nodes.
                TemperatureRadialSurfSecMaxMinTime = GetSpecialOutputFlags(3, False)
            End If
        End Get
    End Property


    'Associates the Pipe_Cls with the VR Object 
    Friend Property VRObject() As AFTView_Pipe
        Get
            ' VRObject reads _VRObject, a different field from the mGoPipe field behind GoPipe,
            ' even though both properties have the type AFTView_Pipe.
            Return _VRObject
        End Get

        Set(ByVal value As AFTView_Pipe)
            ' Only _VRObject changes here. Assigning VRObject leaves what GoPipe returns
            ' untouched.
            _VRObject = value

        End Set
    End Property


    Friend ReadOnly Property GoPipe As AFTView_Pipe
        Get
            ' GoPipe has no setter, so mGoPipe has to be assigned directly elsewhere; until that
            ' happens it holds Nothing.
            Return mGoPipe
        End Get
    End Property

#End Region

End Class
