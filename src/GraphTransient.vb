''' <summary>
''' Builds point arrays for profile charts along flow paths and loads them into FRMGraph's
''' chart. Values come from transient output, steady results or the live solver. Rows are lines
''' and columns are points, both starting at 1. Column 0 of a row is used only as the
''' second-axis flag.
''' </summary>
Friend Class GraphTransient

    ''' <summary>
    ''' DIR--Multiplying factor for converting from internal Y-units of radians to output units
    ''' </summary>
    Private FactorY As Single

    ''' <summary>
    ''' DIR--Offset factor for converting from internal Y-units of psia (used only for temperature) or radians to output units
    ''' </summary>
    Private OffSetY As Single

    ''' <summary>
    ''' DIR--Multiplying factor for converting from internal X-units of feet to output units; set from this object in form Graph_UC
    ''' </summary>
    Private FactorX As Single

    ''' <summary>
    ''' DIR--Offset factor for converting from internal X-units of feet to output units; set from this object in form Graph_UC
    ''' </summary>
    Private mvarOffSetX As Single

    ''' <summary>
    ''' DIR--Holds the X-units of the profile if more than one; used only for multiplot picture
    ''' </summary>
    Private XUnits As String

    ''' <summary>
    ''' DIR--Holds the Y-units of the profile if more than one; used only for multiplot picture
    ''' </summary>
    Private YUnits As String

    ''' <summary>
    ''' DIR--Used for the X-values when plotting more than one profile
    ''' </summary>
    Private XData As Single(,)

    ''' <summary>
    ''' DIR--Used for the Y-values when plotting more than one profile
    ''' </summary>
    Private YData As Single(,)

    ''' <summary>
    ''' DIR--Minimum value on the Y-axis
    ''' </summary>
    Friend Property YMin As Double

    ''' <summary>
    ''' DIR--Maximum value on the Y-axis
    ''' </summary>
    Friend Property YMax As Double

    ''' <summary>
    ''' DIR--Minimum value on the Y2-axis
    ''' </summary>
    Friend Property Y2Min As Double

    ''' <summary>
    ''' DIR--Maximum value on the Y2-axis
    ''' </summary>
    Friend Property Y2Max As Double

    ''' <summary>
    ''' DIR--Multiplying factor for converting from psia to output units (used for pressures and heads)
    ''' </summary>
    Private mvarFactorYY2 As Single

    ''' <summary>
    ''' DIR--Offset factor for converting from internal Y-units of psia (used only for temperature) or radians to output units
    ''' </summary>
    Private mvarOffSetYY2 As Single

    ''' <summary>
    ''' DIR--Multiplying factor for converting from internal X-units of feet to output units; set from this object in form Graph_UC
    ''' </summary>
    Private mvarFactorXY2 As Single

    ''' <summary>
    ''' DIR--Offset factor for converting from internal X-units of feet to output units; set from this object in form Graph_UC
    ''' </summary>
    Private mvarOffSetXY2 As Single

    ''' <summary>
    ''' DIR--Holds the X-units of the profile if more than one; used only for multiplot picture
    ''' </summary>
    Private XUnitsY2 As String

    ''' <summary>
    ''' DIR--Holds the Y-units of the profile if more than one; used only for multiplot picture
    ''' </summary>
    Private YUnitsY2 As String

    ''' <summary>
    ''' DIR--The transient output parameter code for the Y-axis, assigned based on the graph
    ''' </summary>
    Private OutputParameter As GlobalDeclarations.transFilePipeEnum

    ''' <summary>
    ''' DIR--The transient output parameter code for the Y2-axis, assigned based on the graph
    ''' </summary>
    Private OutputParameterY2 As GlobalDeclarations.transFilePipeEnum

    ''' <summary>
    ''' DIR--Number of profile flow paths to be plotted
    ''' </summary>
    Private mvarNumProfileFlowPaths As Integer

    ''' <summary>
    ''' DIR--Holds the flow profile paths
    ''' </summary>
    Private mvarProfileFlowPaths() As FlowPath

    ''' <summary>
    ''' DIR--Number of gradeline flow paths to be plotted
    ''' </summary>
    Private mvarNumGradelineFlowPaths As Integer

    ''' <summary>
    ''' DIR--Holds the gradeline flow paths
    ''' </summary>
    Private mvarGradelineFlowPaths() As FlowPath

    ''' <summary>
    ''' DIR--Multiplying value to skip excess data in the plot
    ''' </summary>
    Friend SkipData As Integer = 1

    ''' <summary>
    ''' DIR--Number of profile plots
    ''' </summary>
    Private mvarNumProfilePlots As Integer

    ''' <summary>
    ''' DIR--Number of design limits relevant to profile
    ''' </summary>
    Friend NumProfileDesignLimits As Integer

    ''' <summary>
    ''' DIR--Number of points to plot
    ''' </summary>
    Friend NumProfilePoints As Integer

    ''' <summary>
    ''' DIR--Holds the user setting for which flow path index {subscript} to plot for each of the 3 profile plot
    ''' </summary>
    Private mvarProfileFlowPathIndexForPlot() As Integer

    ''' <summary>
    ''' DIR--Number of gradeline plots
    ''' </summary>
    Private mvarNumGradelinePlots As Integer

    ''' <summary>
    ''' DIR--Number of design limits relevant to gradeline
    ''' </summary>
    Friend NumGradelineDesignLimits As Integer

    ''' <summary>
    ''' DIR--Number of points to plot
    ''' </summary>
    Friend NumGradelinePoints As Integer

    ''' <summary>
    ''' DIR--Holds the user setting for which flow path index {subscript} to plot for each of the 3 gradeline plot
    ''' </summary>
    Private mvarGradelineFlowPathIndexForPlot() As Integer

    ''' <summary>
    ''' DIR--Holds the user setting for which parameter to plot for each of the 3 gradeline plots
    ''' </summary>
    Private mvarGradelineParameterForPlot() As Integer

    ''' <summary>
    ''' DIR--Number of static plots
    ''' </summary>
    Friend NumStaticPlots As Integer

    ''' <summary>
    ''' DIR--Total time in building the plot arrays
    ''' </summary>
    Friend TimeBuildingArray As Single

    ''' <summary>
    ''' DIR--Total time in transferring array data to transient graph
    ''' </summary>
    Friend TimeTransferringToGraph As Single

    ''' <summary>
    ''' DIR--Holds output results from the transient output file for every pipe
    ''' </summary>
    Friend Structure TransientInfo
        ''' <summary>
        ''' DIR--Time step size for the transient output
        ''' </summary>
        Public TimeStepSeconds As Single

        ''' <summary>
        ''' DIR--Number of time steps for the transient output
        ''' </summary>
        Public NumberOfTimeSteps As Integer

        ''' <summary>
        ''' DIR--Number of time steps to output for the full transient (1=every step, 2=every other step, etc...)
        ''' </summary>
        Public Frequency As Integer

        ''' <summary>
        ''' DIR--Transient start time
        ''' </summary>
        Public StartTimeSeconds As Single

        ''' <summary>
        ''' DIR--Transient stop time
        ''' </summary>
        Public StopTimeSeconds As Single

        ''' <summary>
        ''' DIR--Type of transient output file to process.  Either Analysis Frap when importing a .TwoDAnalysis, or Solver type while in Solver
        ''' </summary>
        Public XTSFlag As GlobalDeclarations.analysisTypeEnum

    End Structure

    ''' <summary>
    ''' DIR--Pipe tags to track in the transient output file
    ''' </summary>
    Friend Property TransOutInfoPipes As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))

    ''' <summary>
    ''' DIR--Junction tags to track in the transient output file
    ''' </summary>
    Friend Property TransOutInfoJcts As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))

    ''' <summary>
    ''' DIR--Pipe-Type tags to track in the transient output file for multi-worksheet files
    ''' </summary>
    Friend Property TransOutInfoPipeTransWHOutType As New Dictionary(Of Integer, List(Of Integer))

    Friend Property PipeNumComputeSec As New Dictionary(Of Integer, List(Of Integer))

    ''' <summary>
    ''' DIR--Computational section numbers to track in the transient output file
    ''' </summary>
    Friend Property TransOutInfoPipeSecNums As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))

    ''' <summary>
    ''' DIR--Holds output results from the transient output file for every pipe
    ''' </summary>
    Friend Property TransOutInfoTransientInfo As New Dictionary(Of Integer, TransientInfo)

    ''' <summary>
    ''' DIR--Passed the values before one of the setupgraph routines is called to set variables for transient output file
    ''' </summary>
    Friend Sub SetupGraph(ByRef TempOutputParameter As GlobalDeclarations.transFilePipeEnum, ByRef TempXUnits As String, ByRef TempYUnits As String, Y2 As Boolean)
        Dim tFactorY As Single
        Dim tOffSetY As Single

        ' The defaults leave values unchanged: factor 1 and offset 0.
        tFactorY = 1.0
        tOffSetY = 0.0#

        ' A Y2 axis whose units UnitsExist does not recognize keeps factor 1, so its values
        ' stay in internal units.
        If Y2 = True And UnitsExist(TempYUnits) = False Then
            tFactorY = 1
        Else
            Select Case TempOutputParameter
                Case transFilePipeEnum.transFilePipePressureStag, transFilePipeEnum.transFilePipePressureStatic
                    ' Absolute units scale linearly from psia, so converting one psia gives
                    ' the factor. Gauge units depend on ambient pressure, so their factor
                    ' stays 1 and PlotProfile converts each point with ConvertPressure.
                    If IsPressAbsolute(TempYUnits) Then
                        tFactorY = ConvertPressure(1.0#, "psia", TempYUnits, -1.0#)
                    Else
                        tFactorY = 1.0#
                    End If
                Case transFilePipeEnum.transFilePipeTemperatureSuperheat
                    ' Superheat is a temperature difference, so it takes only a scale factor
                    ' and no offset.
                    tFactorY = Convert_From_DeltaRankine(TempYUnits)
                Case transFilePipeEnum.transFilePipeTemperature, transFilePipeEnum.transFilePipeTemperatureStag, transFilePipeEnum.transFilePipeTemperatureSaturation, transFilePipeEnum.transFilePipeTemperatureInnerSurface, transFilePipeEnum.transFilePipeTemperatureOuterSurface, transFilePipeEnum.transFilePipeTemperatureSelectLoc
                    ' Temperature scales differ by an offset as well as a factor, so both
                    ' values are passed.
                    Call GetTemperatureConversionConstants(TempYUnits, tFactorY, tOffSetY)
                Case transFilePipeEnum.transFilePipeElevation
                    tFactorY = Convert_From_Feet(TempYUnits)
                Case transFilePipeEnum.transFilePipeDensity, transFilePipeEnum.transFilePipeDensityStag
                    tFactorY = Convert_From_lbm_ft3(TempYUnits)
                Case transFilePipeEnum.transFilePipeEnthalpy, transFilePipeEnum.transFilePipeEnthalpyStag
                    tFactorY = Convert_From_Btu_p_lbm(TempYUnits)
                Case transFilePipeEnum.transFilePipeMassFlow
                    tFactorY = Convert_from_lbm_s(TempYUnits, -1, -1.0!, -1.0!)
                Case transFilePipeEnum.transFilePipeSpecHeat
                    tFactorY = Convert_From_Btu_p_lbm_R(TempYUnits)
                Case transFilePipeEnum.transFilePipeVolFlow
                    tFactorY = Convert_From_CFS(TempYUnits)
                Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeSonicVelocity
                    tFactorY = Convert_From_FPS(TempYUnits)
                Case transFilePipeEnum.transFilePipeDynamicViscosity
                    tFactorY = Convert_From_lbm_p_sec_ft(TempYUnits)
            End Select
        End If
        ' The two axes keep separate constants, and X always converts from feet with no
        ' offset.
        If Y2 Then
            OutputParameterY2 = TempOutputParameter
            XUnitsY2 = TempXUnits
            mvarFactorXY2 = Convert_From_Feet(XUnitsY2)
            mvarOffSetXY2 = 0
            YUnitsY2 = TempYUnits
            mvarFactorYY2 = tFactorY
            mvarOffSetYY2 = tOffSetY
        Else
            OutputParameter = TempOutputParameter
            XUnits = TempXUnits
            FactorX = Convert_From_Feet(XUnits)
            mvarOffSetX = 0
            YUnits = TempYUnits
            FactorY = tFactorY
            OffSetY = tOffSetY
        End If
        ' Timing totals restart with each new graph setup.
        TimeBuildingArray = 0.0#
        TimeTransferringToGraph = 0.0#

    End Sub

    ''' <summary>
    ''' DIR--Passed the values before one of the SetupProfileXXX routines is called to set variables for steady state output
    ''' </summary>
    Friend Sub SetupGraphSteady(ByRef TempOutputParameter As GraphProfileEnum, ByRef TempXUnits As String, ByRef TempYUnits As String, Y2 As Boolean)
        'DIR--Dont forget to allow for an X-offset value

        If Y2 Then
            XUnitsY2 = TempXUnits
            YUnitsY2 = TempYUnits
            OutputParameterY2 = CType(TempOutputParameter, transFilePipeEnum)
            mvarOffSetXY2 = 0
            mvarFactorXY2 = Convert_From_Feet(XUnitsY2)
            ' Offsets start at 0. Only the Case that calls GetTemperatureConversionConstants
            ' passes them on to be set.
            mvarOffSetYY2 = 0
        Else
            XUnits = TempXUnits
            YUnits = TempYUnits
            OutputParameter = CType(TempOutputParameter, transFilePipeEnum)
            mvarOffSetX = 0
            FactorX = Convert_From_Feet(XUnits)
            OffSetY = 0
        End If

        If Y2 Then
            ' The parameter was cast by number, so each Case matches the GraphProfileEnum
            ' value with the same number, whatever transFilePipeEnum name the label shows.
            ' Anything unmatched gets factor 1.
            Select Case OutputParameterY2
                Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeVelocityUp
                    If IsPressAbsolute(YUnitsY2) Then
                        mvarFactorYY2 = ConvertPressure(1.0#, "psia", YUnitsY2, -1.0#)
                    Else
                        mvarFactorYY2 = 1.0#
                    End If
                Case transFilePipeEnum.transFilePipeElevation, transFilePipeEnum.transFilePipeCumLength, transFilePipeEnum.transFilePipeMassFlowIntegrated, transFilePipeEnum.transFilePipeVolFlowDownIntegrated
                    Call GetTemperatureConversionConstants(YUnitsY2, mvarFactorYY2, mvarOffSetYY2)
                Case transFilePipeEnum.transFilePipePressureStag
                    mvarFactorYY2 = Convert_From_Btu_p_hr_ft_R(YUnitsY2)
                Case transFilePipeEnum.transFilePipePressureStatic, transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeLiquidHeight
                    mvarFactorYY2 = Convert_From_Btu_p_hr_ft2_R(YUnitsY2)
                Case transFilePipeEnum.transFilePipeHGL, transFilePipeEnum.transFilePipeMassFlow
                    mvarFactorYY2 = Convert_From_lbm_ft3(YUnitsY2)
                Case transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown
                    mvarFactorYY2 = Convert_To_Btu_p_lbm(YUnitsY2)
                Case transFilePipeEnum.transFilePipeVolFlowDown
                    mvarFactorYY2 = Convert_from_lbm_s(YUnitsY2, -1, -1.0!, -1.0!)
                Case transFilePipeEnum.transFilePipeVaporVolume
                    mvarFactorYY2 = Convert_From_Btu_p_lbm_R(YUnitsY2)
                Case transFilePipeEnum.transFilePipeVolFlowUpIntegrated
                    mvarFactorYY2 = Convert_From_CFS(YUnitsY2)
                Case transFilePipeEnum.transFilePipeMassFlowUpIntegrated, transFilePipeEnum.transFilePipeMassFlowDownIntegrated
                    mvarFactorYY2 = Convert_From_FPS(YUnitsY2)
                Case transFilePipeEnum.transFilePipeVolFlowIntegrated
                    mvarFactorYY2 = Convert_From_lbm_p_sec_ft(YUnitsY2)
                Case Else
                    mvarFactorYY2 = 1.0#
            End Select
        End If

        If Y2 = False Then
            ' This uses the same mapping as the Y2 Select above, applied to the first axis.
            Select Case OutputParameter
                Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeVelocityUp
                    If IsPressAbsolute(YUnits) Then
                        FactorY = ConvertPressure(1.0#, "psia", YUnits, -1.0#)
                    Else
                        FactorY = 1.0#
                    End If
                Case transFilePipeEnum.transFilePipeElevation, transFilePipeEnum.transFilePipeCumLength, transFilePipeEnum.transFilePipeMassFlowIntegrated, transFilePipeEnum.transFilePipeVolFlowDownIntegrated
                    Call GetTemperatureConversionConstants(YUnits, FactorY, OffSetY)
                Case transFilePipeEnum.transFilePipePressureStag
                    FactorY = Convert_From_Btu_p_hr_ft_R(YUnits)
                Case transFilePipeEnum.transFilePipePressureStatic, transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeLiquidHeight
                    FactorY = Convert_From_Btu_p_hr_ft2_R(YUnits)
                Case transFilePipeEnum.transFilePipeHGL, transFilePipeEnum.transFilePipeMassFlow
                    FactorY = Convert_From_lbm_ft3(YUnits)
                Case transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown
                    FactorY = Convert_To_Btu_p_lbm(YUnits)
                Case transFilePipeEnum.transFilePipeVolFlowDown
                    FactorY = Convert_from_lbm_s(YUnits, -1, -1.0!, -1.0!)
                Case transFilePipeEnum.transFilePipeVaporVolume
                    FactorY = Convert_From_Btu_p_lbm_R(YUnits)
                Case transFilePipeEnum.transFilePipeVolFlowUpIntegrated
                    FactorY = Convert_From_CFS(YUnits)
                Case transFilePipeEnum.transFilePipeMassFlowUpIntegrated, transFilePipeEnum.transFilePipeMassFlowDownIntegrated
                    FactorY = Convert_From_FPS(YUnits)
                Case transFilePipeEnum.transFilePipeVolFlowIntegrated
                    FactorY = Convert_From_lbm_p_sec_ft(YUnits)
                Case Else
                    FactorY = 1.0#
            End Select
        End If
        Dim p As Single
        Dim unitabbr As String
        Dim XData As Single
        Dim YData As Single
    End Sub
    ''' <summary>
    ''' DIR--Pointer to the graph in the top-level form  
    ''' </summary>
    Friend Property FRMGraph As Graph_UC

    ''' <summary>
    ''' DIR--Number of flow path objects allocated for profile plots
    ''' </summary>
    Friend ReadOnly Property NumProfileFlowPaths() As Integer
        Get
            NumProfileFlowPaths = mvarNumProfileFlowPaths
        End Get
    End Property

    ''' <summary>
    ''' DIR--Number of flow path objects allocated for gradeline plots
    ''' </summary>
    Friend ReadOnly Property NumGradelineFlowPaths() As Integer
        Get
            NumGradelineFlowPaths = mvarNumGradelineFlowPaths
        End Get
    End Property

    ''' <summary>
    ''' DIR--Returns type Flowpath object from the array of them for the profile plots, a specifc index value 
    ''' </summary>
    ''' <param name="Index">Collection index</param>
    ''' <value>Class object</value>
    Default Friend ReadOnly Property ProfileFlowPaths(ByVal Index As Integer) As FlowPath
        Get
            ProfileFlowPaths = Nothing
            ' Slot 0 exists from construction, so valid indices run from 0 to the count. Any
            ' other index gives Nothing.
            If Index >= 0 And Index <= mvarNumProfileFlowPaths Then ProfileFlowPaths = mvarProfileFlowPaths(Index)
        End Get
    End Property

    ''' <summary>
    ''' DIR--Returns type Flowpath object from the array of them for the gradeline plots, a specifc index value 
    ''' </summary>
    ''' <param name="Index">Collection index</param>
    ''' <value>Class object</value>
    Friend ReadOnly Property GradelineFlowPaths(ByVal Index As Integer) As FlowPath
        Get
            GradelineFlowPaths = Nothing
            If Index >= 0 And Index <= mvarNumGradelineFlowPaths Then GradelineFlowPaths = mvarGradelineFlowPaths(Index)
        End Get
    End Property

    ''' <summary>
    ''' DIR--The number of profile plots to be computed; a separate flowpath may be required for each plot
    ''' </summary>
    Friend Property NumProfilePlots() As Integer
        Get
            NumProfilePlots = mvarNumProfilePlots
        End Get
        Set(ByVal Value As Integer)
            mvarNumProfilePlots = Value
            If mvarNumProfilePlots > 0 Then
                ' ReDim Preserve keeps settings already made. The array gets NumProfilePlots +
                ' 1 slots, and slot 0 is never used by the accessors, which start at 1.
                ReDim Preserve mvarProfileFlowPathIndexForPlot(mvarNumProfilePlots)
            Else
                ' Zero or a negative count drops the array. The index accessors then return 0,
                ' because their range check fails before any array access.
                mvarProfileFlowPathIndexForPlot = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' DIR--The number of gradeline plots to be computed; a separate flowpath may be required for each plot
    ''' </summary>
    Friend Property NumGradelinePlots() As Integer
        Get
            NumGradelinePlots = mvarNumGradelinePlots
        End Get
        Set(ByVal Value As Integer)
            mvarNumGradelinePlots = Value
            If mvarNumGradelinePlots > 0 Then
                ReDim Preserve mvarGradelineFlowPathIndexForPlot(mvarNumGradelinePlots)
                ReDim Preserve mvarGradelineParameterForPlot(mvarNumGradelinePlots)
            Else
                mvarGradelineFlowPathIndexForPlot = Nothing
                mvarGradelineParameterForPlot = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' DIR--Gets the user setting for which flow path index {subscript} to plot for each of the 3 gradeline plots
    ''' </summary>
    ''' <param name="Index">Gradeline plot fow which to get value</param>
    ''' <value>User setting of flow path index</value>
    Friend Property GradelineFlowPathIndexForPlot(ByVal Index As Integer) As Integer
        Get
            GradelineFlowPathIndexForPlot = 0
            ' Outside 1 to NumGradelinePlots the getter returns 0 and the setter does nothing.
            If Index >= 1 And Index <= NumGradelinePlots Then GradelineFlowPathIndexForPlot = mvarGradelineFlowPathIndexForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumGradelinePlots Then mvarGradelineFlowPathIndexForPlot(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' DIR--Gets the user setting for which flow path index {subscript} to plot for each of the 3 profile plots
    ''' </summary>
    ''' <param name="Index">Profile plot fow which to get value</param>
    ''' <value>User setting of flow path index</value>
    Friend Property ProfileFlowPathIndexForPlot(ByVal Index As Integer) As Integer
        Get
            ProfileFlowPathIndexForPlot = 0
            ' Outside 1 to NumProfilePlots the getter returns 0 and the setter does nothing.
            If Index >= 1 And Index <= NumProfilePlots Then ProfileFlowPathIndexForPlot = mvarProfileFlowPathIndexForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumProfilePlots Then mvarProfileFlowPathIndexForPlot(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' DIR--Gets the user setting for which parameter to plot for each of the 3 gradeline plot
    ''' </summary>
    ''' <param name="Index">Gradeline plot fow which to get value</param>
    ''' <value>User setting</value>
    Friend Property GradelineParameterForPlot(ByVal Index As Integer) As Integer
        Get
            GradelineParameterForPlot = 0
            If Index >= 1 And Index <= NumGradelinePlots Then GradelineParameterForPlot = mvarGradelineParameterForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumGradelinePlots Then mvarGradelineParameterForPlot(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' DIR--Constructor for the class
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Slot 0 always holds a FlowPath, so index 0, which the index getters return when out
        ' of range, is valid before any path is added.
        ReDim mvarProfileFlowPaths(0)
        mvarProfileFlowPaths(0) = New FlowPath
        ReDim mvarGradelineFlowPaths(0)
        mvarGradelineFlowPaths(0) = New FlowPath
    End Sub
    Friend Sub New()
        MyBase.New()

        Call Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' DIR--Destructor for the class; cleans up all memory
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Call ClearProfileFlowPaths(True)
        Call ClearGradelineFlowPaths(True)
    End Sub

    ''' <summary>
    ''' DIR--Clears the flowpaths for all profile plots
    ''' </summary>
    ''' <param name="ClearZero">True if the first one should be cleared as well, false if not.</param>
    Friend Sub ClearProfileFlowPaths(Optional ByRef ClearZero As Boolean = False)
        Dim Index As Integer

        ' Entries are released but the array keeps its size; the next AddProfileFlowPath
        ' resizes it to the new count.
        For Index = NumProfileFlowPaths To 1 Step -1
            mvarProfileFlowPaths(Index) = Nothing
        Next Index
        mvarNumProfileFlowPaths = 0
        ' Slot 0 survives unless ClearZero is True, after which ProfileFlowPaths(0) returns
        ' Nothing.
        If ClearZero Then mvarProfileFlowPaths(0) = Nothing
    End Sub

    ''' <summary>
    ''' DIR--Clears the flowpaths for all gradeline plots
    ''' </summary>
    ''' <param name="ClearZero">True if the first one should be cleared as well, false if not.</param>
    Friend Sub ClearGradelineFlowPaths(Optional ByRef ClearZero As Boolean = False)
        Dim Index As Integer

        For Index = NumGradelineFlowPaths To 1 Step -1
            mvarGradelineFlowPaths(Index) = Nothing
        Next Index
        mvarNumGradelineFlowPaths = 0
        If ClearZero Then mvarGradelineFlowPaths(0) = Nothing
    End Sub

    ''' <summary>
    ''' DIR--Adds a new profile flow path to the collection
    ''' </summary>
    Friend Sub AddProfileFlowPath()
        ' The count is also the highest valid index, and the new path goes at the top.
        mvarNumProfileFlowPaths = mvarNumProfileFlowPaths + 1
        ReDim Preserve mvarProfileFlowPaths(mvarNumProfileFlowPaths)
        mvarProfileFlowPaths(mvarNumProfileFlowPaths) = New FlowPath
    End Sub

    ''' <summary>
    ''' DIR--Adds a new gradeline flow path to the collection
    ''' </summary>
    Friend Sub AddGradelineFlowPath()
        mvarNumGradelineFlowPaths = mvarNumGradelineFlowPaths + 1
        ReDim Preserve mvarGradelineFlowPaths(mvarNumGradelineFlowPaths)
        mvarGradelineFlowPaths(mvarNumGradelineFlowPaths) = New FlowPath
    End Sub

    ''' <summary>
    ''' DIR--Set to true when a design alert exists in the profile
    ''' </summary>
    Friend Property ProfilePlotMaxDesignAlert As Boolean

    ''' <summary>
    ''' DIR--Set to true when a design alert is associated with the profile
    ''' </summary>
    Friend Property ProfilePlotMinDesignAlert As Boolean

    ''' <summary>
    ''' DIR--Set to true when a design alert exists in the profile
    ''' </summary>
    Friend Property GradeLinePlotMaxDesignAlert As Boolean

    ''' <summary>
    ''' DIR--Set to true when a design alert is associated with the profile
    ''' </summary>
    Friend Property GradeLinePlotMinDesignAlert As Boolean

    ''' <summary>
    ''' DIR--The list of profile plot parameters
    ''' </summary>
    Friend Property ProfilePlots As New List(Of paramValEnum)

    ''' <summary>
    ''' DIR--The profile plot group indices
    ''' </summary>
    Friend Property ProfileGroups As New List(Of Integer)


    ''' <summary>
    ''' DIR--The list of gradeline plot parameters
    ''' </summary>
    Friend Property GradelinePlots As New List(Of paramValGradelineEnum)

    ''' <summary>
    ''' DIR--The gradeline plot group indices
    ''' </summary>
    Friend Property GradelineGroups As New List(Of Integer)

    ''' <summary>
    ''' DIR--The list of animation plot numbers: the profile plot index for which it occurs
    ''' </summary>
    Friend Property AnimationPlots As New Hashtable

    ''' <summary>
    ''' DIR--The minimum Y value for sequential plots (plots might be placed on 1st or 2nd Y axis)
    ''' </summary>
    Friend Property MinY1 As Single

    ''' <summary>
    ''' DIR--The minimum Y value for Y2 axis
    ''' </summary>
    Friend Property MinY2 As Single

    ''' <summary>
    ''' DIR--The maximum Y value for sequential plots (plots might be placed on 1st or 2nd Y axis)
    ''' </summary>
    Friend Property MaxY1 As Single

    ''' <summary>
    ''' DIR--The maximum Y value for Y2 axis
    ''' </summary>
    Friend Property MaxY2 As Single

    ''' <summary>
    ''' DIR--Checks the max and min values for a passed value for the Y-axis either Y1 or Y2
    ''' </summary>
    ''' <param name="value">Value to be checked against min and max values for a graph</param>
    ''' <param name="Y">If Y=1, check Y1 values, if Y=2, check Y2 values</param>
    ''' <param name="isMax">True if it is max, False if min setting</param>
    Friend Sub CheckMaxorMin(value As Single, Y As Integer, isMax As Boolean)
        ' This only ever widens the stored range. Any Y other than 1 is treated as Y2.
        If isMax Then
            If Y = 1 Then
                If value > MaxY1 Then MaxY1 = value
            Else
                If value > MaxY2 Then MaxY2 = value
            End If
        Else
            If Y = 1 Then
                If value < MinY1 Then MinY1 = value
            Else
                If value < MinY2 Then MinY2 = value
            End If
        End If
    End Sub

    ''' <summary>
    ''' DIR--Routine which plots a profile of the networks
    ''' </summary>
    ''' <param name="Time">Solver time at which output is desired</param>
    ''' <param name="localTimeStep">The local transient output file time step at which output is desired</param>
    ''' <param name="FirstPlot"> True if it is the first pipe of the chart for the scenario being plotted</param>
    ''' <param name="DesignAlerts"> When you pass a string array, and design alerts exist, fill the array with the design alerts for max and min alerts</param>
    ''' <param name="ScenarioIndex"> The index of the scenario being plotted</param>
    ''' <param name="IsMultiScenario"> True if the plot is being plotted for multiscenario</param>
    Friend Sub PlotProfile(Optional ByRef Time As Single = 0.0!, Optional ByRef localTimeStep As Integer = -1, Optional ByRef FirstPlot As Boolean = False, Optional ByRef DesignAlerts() As String = Nothing, Optional ScenarioIndex As Integer = 0, Optional IsMultiScenario As Boolean = False)
        Dim PipeSegNum As Integer
        Dim PipeSegFromGraph As Integer
        Dim PipeSegFromTransputFile As Integer
        Dim NumSegmentsForPipe As Integer
        Dim XVal As Single
        Dim RelativeXOffset As Single
        Dim YVal As Single
        Dim LineNumber As Integer
        Dim FlowPathIndex As Integer
        Dim TempIndex As Integer
        Dim PipeTransientIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeTag As Integer
        Dim JctArrayIndex As Integer
        Dim JctTag As Integer
        Dim tempMaxMin As MaxMinEnum
        Dim SeriesIndex As Integer, SeriesPointIndex As Integer
        Dim i As Integer
        Dim JctLabels As Boolean = False
        Dim ysum As Single, yCount As Integer
        Dim DesignLimitCount As Integer
        Dim MaxMinValUp As Single, MaxMinValDn As Single, tempMaxMinAvg As Single
        Dim JctLabelDict As New Hashtable
        Dim labelstr As String
        Dim ExtraPoints As New Hashtable
        Dim tempmin As Single, tempmax As Single
        Dim timer As Single
        Dim wsOutNmMax As Single
        Dim y2Single As Single
        Dim needtoconvert As Boolean
        Dim sTempMin As Single
        Dim UnitAbbrev As String
        Dim tempUnits As String
        Dim dblOffset As Single, ZSecAtNsec0 As Single, calculatedZSec As Single, dblOddSegOffset As Single
        Dim tempFactorX As Single
        Dim tempFactorY As Single, tempOffsetY As Single, tempFactorYY2 As Single, tempOffSetYY2 As Single
        Dim OutputParameterYX As transFilePipeEnum
        Dim TimeStep As Integer
        Dim chartcount As Integer
        Dim ReverseFlowPath As Boolean = False
        ' -1 in OutputParameterY2 means there is no second axis. With one, every row is built
        ' twice, and the second set comes after all first-axis rows.
        If OutputParameterY2 = -1 Then chartcount = 1 Else chartcount = 2

        timer = Microsoft.VisualBasic.DateAndTime.Timer


        ' TimeStep is resolved only when an output-file animation is plotted, and a negative
        ' localTimeStep means the step nearest to Time. Otherwise TimeStep stays 0.
        If ProfilePlots.Contains(paramValEnum.paramValAnimateOutfile) Then
            TimeStep = localTimeStep
            If TimeStep < 0 Then TimeStep = CInt(TransOutFile.GetNearestTimeStepInFile(Time))

        End If
        If ReverseFlowPath Then
            NumProfilePoints = GetMaxPointsInAnyProfileFlowPath(TimeStep)
            FORMGraph.GraphGrTransObj.NumProfilePoints = NumProfilePoints
        End If

        ' These starting values empty the min/max range, so the first value CheckMaxorMin sees
        ' replaces them.
        If FirstPlot Or IsMultiScenario Or ReverseFlowPath Then
            MinY1 = Single.MaxValue
            MinY2 = Single.MaxValue
            MaxY1 = Single.MinValue
            MaxY2 = Single.MinValue

            'DIR--Set up the X and Y arrays to be sent to graph
            ReDim YData(NumProfilePlots * ProfileGroups.Count * chartcount, NumProfilePoints)
            ' Both arrays have one row per plotted line and one column per point, with both
            ' counts starting at 1. Rows are sized from NumProfilePlots, while LineNumber
            ' below advances once per ProfilePlots entry after entry 0, so ProfilePlots.Count
            ' - 1 must not exceed NumProfilePlots. NumProfilePoints must cover the longest
            ' path at one point per section end of every pipe;
            ' GetMaxPointsInAnyProfileFlowPath counts it that way. Example: 3 plots, 2 groups
            ' and a Y2 axis give rows 1 to 12.
            ReDim XData(NumProfilePlots * ProfileGroups.Count * chartcount, NumProfilePoints)

            ' Every X slot starts at -1, so LoadChart skips it unless a point is written. Y
            ' slots keep the default of 0 from ReDim.
            For FlowPathIndex = 1 To NumProfilePlots * ProfileGroups.Count * chartcount
                'DIR--Initialize to -1 to skip the path when rendering
                For i = 1 To NumProfilePoints
                    XData(FlowPathIndex, i) = -1
                Next
                'If chartcount=2  variables make sure that you don’t Set x (0) To -1 for second grouping
                If chartcount = 2 And FlowPathIndex > NumProfilePlots * ProfileGroups.Count Then
                    ' When both axes show EGL, HGL or elevation, column 0 of the Y2 rows is
                    ' left at 0, so LoadChart keeps them on the primary axis. Otherwise -1 in
                    ' column 0 flags the row for the second axis.
                    If (OutputParameter = transFilePipeEnum.transFilePipeEGL Or OutputParameter = transFilePipeEnum.transFilePipeHGL Or OutputParameter = transFilePipeEnum.transFilePipeElevation) And (OutputParameterY2 = transFilePipeEnum.transFilePipeEGL Or OutputParameterY2 = transFilePipeEnum.transFilePipeHGL Or OutputParameterY2 = transFilePipeEnum.transFilePipeElevation) Then
                        Continue For
                    Else
                        XData(FlowPathIndex, 0) = -1
                    End If

                End If

            Next

        End If
        ' Labels survive animation frames; only the first plot rebuilds them.
        If FirstPlot Then
            FRMGraph.JunctionLabels.Clear()
        End If

        'DIR--For each flow path group (1 to 3)...
        'Keep track of number of max/min design limits relevant to profile
        DesignLimitCount = NumProfilePlots
        If OutputParameterY2 = -1 Then
            If ProfilePlotMaxDesignAlert Then DesignLimitCount -= 1
            If ProfilePlotMinDesignAlert Then DesignLimitCount -= 1
        Else
            If ProfilePlotMaxDesignAlert Then DesignLimitCount -= 2
            If ProfilePlotMinDesignAlert Then DesignLimitCount -= 2
        End If
        ' LineNumber runs on across both axes and all groups. With P = ProfilePlots.Count - 1
        ' and G groups, a line's row is ((chartm - 1) * G + k) * P + FlowPathIndex. Example: P
        ' 2, G 3, chartm 2, k 1 and FlowPathIndex 2 give row 10.
        LineNumber = 1
        For chartm As Integer = 1 To chartcount
            ' Each axis has its own conversion constants and units. The Y2 set was filled by
            ' the Y2 call to SetupGraph or SetupGraphSteady.
            If chartm = 1 Then
                OutputParameterYX = OutputParameter
                tempFactorX = FactorX
                tempFactorY = FactorY
                tempOffsetY = OffSetY
                tempUnits = YUnits
            Else
                OutputParameterYX = OutputParameterY2
                tempFactorX = mvarFactorXY2
                tempFactorY = mvarFactorYY2
                tempOffsetY = mvarOffSetYY2
                tempUnits = YUnitsY2
            End If

            For k As Integer = 0 To ProfileGroups.Count - 1
                'DIR--Loop through the profile plots
                For FlowPathIndex = 1 To ProfilePlots.Count - 1

                    ' Every plot in a group follows the same flow path. Entry 0 of
                    ' ProfilePlots is never drawn, because the loop starts at 1. Rows that are
                    ' neither first-plot nor animated are not rebuilt, and since XData and
                    ' YData are fields they keep the values from the earlier call.
                    i = ProfileGroups(k)

                    'DIR--If it is the first plot or the plot is a transient plot, then compute the values...
                    If FirstPlot = True Or ProfilePlots(FlowPathIndex) = paramValEnum.paramValAnimateOutfile Or ProfilePlots(FlowPathIndex) = paramValEnum.paramValAnimateSolver Then
                        'DIR--Initial offset for segment lengths prior to first plotted one for each group
                        If FirstPlot Or IsMultiScenario Or ReverseFlowPath Then RelativeXOffset = tempFactorX * ProfileFlowPaths(i).FlowPathLengthFeetOffSet

                        ' Point numbering restarts for each line. RelativeXOffset starts from
                        ' the path's FlowPathLengthFeetOffSet, set by SetupProfileOffsets, in
                        ' X units.
                        SeriesPointIndex = 0
                        'DIR--Loop through each pipe in the flow path and set the x locations in the plot array...
                        For PipeSegNum = 1 To ProfileFlowPaths(i).NumPipes
                            'DIR--Make some local variables for better readability...

                            PipeIndex = ProfileFlowPaths(i).PipeIndex(PipeSegNum)
                            JctArrayIndex = ProfileFlowPaths(i).JctIndex(PipeSegNum)
                            PipeTag = ProfileFlowPaths(i)(PipeSegNum)
                            JctTag = ProfileFlowPaths(i).JctTag(PipeSegNum)
                            'DIR--Find the starting location of the beginning of the pipe
                            Dim Flowup As Integer = FindPipeEndpoint(PipeIndex, JctArrayIndex)
                            ' Flowup = 1 reads the pipe's sections in stored order; any other
                            ' value reads them in reverse, as below.
                            PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)

                            'DIR--Initial offset for segment lengths prior to first plotted one for each group
                            If FirstPlot Or IsMultiScenario Or ReverseFlowPath Then XVal = tempFactorX * TransOutFile.GetPipeInputValue(PipeTransientIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)


                            TempIndex = SeriesPointIndex
                            ' Points run from 0 to NumSegmentsForPipe, which covers both pipe
                            ' ends. The junction between two pipes therefore appears twice at
                            ' the same X: once as the end of one pipe and once as the start of
                            ' the next.
                            NumSegmentsForPipe = TransOutFile.PipeNumComputeSec(PipeTransientIndex)

                            'DIR--Loop through each output point for pipe...
                            For PipeSegFromGraph = 0 To NumSegmentsForPipe
                                SeriesPointIndex += 1
                                ' NaN means there is no second (downstream) value at this
                                ' point. It is set only when up and down values are read
                                ' separately.
                                wsOutNmMax = Single.NaN

                                If Flowup = 1 Then
                                    PipeSegFromTransputFile = PipeSegFromGraph
                                Else

                                    ' For a reversed pipe, graph point 1 of a 4-section pipe
                                    ' reads file section 3, so the curve still runs in the
                                    ' path direction.
                                    PipeSegFromTransputFile = NumSegmentsForPipe - PipeSegFromGraph
                                End If
                                Select Case ProfilePlots(FlowPathIndex)
                                    ' Max and Min rows read the summary extrema over the whole
                                    ' transient. For mass flow, volume flow, velocity and
                                    ' Reynolds number outside the discrete gas-vapor model,
                                    ' the upstream value becomes the line's point and the
                                    ' downstream value goes into ExtraPoints at the same X; the
                                    ' output file keeps one value per section, so there is no
                                    ' downstream point (StoredFlowParam).
                                    Case paramValEnum.paramValMax, paramValEnum.paramValMin
                                        Select Case ProfilePlots(FlowPathIndex)
                                            Case paramValEnum.paramValMax : tempMaxMin = MaxMinEnum.MaxFlag
                                            Case paramValEnum.paramValMin : tempMaxMin = MaxMinEnum.MinFlag
                                        End Select
                                        Select Case OutputParameterYX
                                            Case transFilePipeEnum.transFilePipeMassFlow
                                                ' The discrete gas-vapor model gives one value per
                                                ' section; the other models keep up and down values
                                                ' apart.
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeMassFlow, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeMassFlowUp, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeMassFlowDown, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeVolFlow
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVolFlow, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVolFlowUp, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVolFlowDown, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeVelocity
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVelocity, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVelocityUp, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeVelocityDown, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeReynoldsNum
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeReynoldsNum, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeReynoldsNumUp, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(transFilePipeEnum.transFilePipeReynoldsNumDown, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)
                                                End If
                                            Case Else
                                                YVal = tempOffsetY + tempFactorY * GetMaxMinSummaryValue(OutputParameterYX, PipeTag, PipeSegFromTransputFile, tempMaxMin, "None", True)

                                        End Select

                                    Case paramValEnum.paramValSteadyState

                                        If OutputParameterYX = transFilePipeEnum.transFilePipeElevation Then
                                            ' Elevation is read from the file's section
                                            ' elevations of the pipe, with this axis's offset.
                                            YVal = tempOffsetY + tempFactorY * TransOutFile.GetPipeZSecElev(PipeTransientIndex, PipeSegFromTransputFile)
                                        Else
                                            ' Pipes with full steady or transient data give a
                                            ' value for every section. The others only have end
                                            ' values, so interior points are interpolated
                                            ' linearly between section 0 and NSections.
                                            If PipeObj(PipeIndex).TransientOutputType = TransientOutputTypeEnum.SteadyOrTransientData Then
                                                YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(OutputParameterYX, PipeTag, PipeSegFromTransputFile, TransientControl.StartTimeSeconds, -1, "None", True)

                                            Else
                                                Select Case OutputParameterYX
                                                    Case transFilePipeEnum.transFilePipePressureStag, transFilePipeEnum.transFilePipePressureStatic
                                                        ' Linear interpolation of pressure misses the static
                                                        ' head along an uneven pipe. Multi-segment pipes
                                                        ' therefore get a correction based on how far the
                                                        ' section's actual elevation departs from the
                                                        ' straight line between the end elevations.
                                                        If PipeObj(PipeIndex).NumLengthSegments > 1 Then

                                                            ' This is the distance of the section from the pipe
                                                            ' start. Example: a pipe of 100 ft with 4 sections
                                                            ' gives 25 ft at section 1.
                                                            dblOffset = ((PipeObj(PipeIndex).LengthTotalFeet * PipeSegFromTransputFile / PipeObj(PipeIndex).NSections))
                                                            ZSecAtNsec0 = PipeObj(PipeIndex).ZSec(PipeSegFromTransputFile)
                                                            calculatedZSec = Interpolate_Y(dblOffset, 0, PipeObj(PipeIndex).LengthTotalFeet,
                                                                                           PipeObj(PipeIndex).ZSec(0), PipeObj(PipeIndex).ZSec(PipeObj(PipeIndex).NSections))
                                                            ' The constant is 1/144. The elevation difference
                                                            ' times rho and SystemData.Gravity gives a pressure
                                                            ' offset, which is converted with the axis factor
                                                            ' and added to the interpolated value.
                                                            dblOffset = CSng((calculatedZSec - ZSecAtNsec0) * PipeObj(PipeIndex).rho * SystemData.Gravity * 0.0069444438888889)
                                                            ' apply graph offset
                                                            dblOddSegOffset = tempOffsetY + tempFactorY * dblOffset
                                                        Else
                                                            dblOddSegOffset = 0
                                                        End If

                                                    Case Else
                                                        dblOddSegOffset = 0
                                                End Select
                                                ' This is a straight line between the values at
                                                ' section 0 and section NSections, both read at
                                                ' StartTimeSeconds. Example: section 2 of 4 gets the
                                                ' mean of the two end values.
                                                YVal = tempOffsetY + tempFactorY * Interpolate_Y(PipeSegFromTransputFile, 0, PipeObj(PipeIndex).NSections,
                                         GetSinglePipeValue(OutputParameterYX, PipeTag, 0, TransientControl.StartTimeSeconds, -1, "None", True),
                                         GetSinglePipeValue(OutputParameterYX, PipeTag, PipeObj(PipeIndex).NSections, TransientControl.StartTimeSeconds, -1, "None", True))
                                                YVal = YVal + dblOddSegOffset
                                            End If

                                        End If
                                    Case paramValEnum.paramValAnimateOutfile
                                        'grShowModelOutputAtTimeX
                                        'DIR--Get the parameter value
                                        If FirstPlot = True Then
                                            ' The Hashtable is keyed and valued by row. The
                                            ' check stops a repeated first plot from adding a
                                            ' duplicate key, which Hashtable.Add would reject.
                                            If Not AnimationPlots.ContainsKey(LineNumber) Then AnimationPlots.Add(LineNumber, LineNumber)
                                        End If
                                        Select Case OutputParameterYX
                                            Case transFilePipeEnum.transFilePipeMassFlow
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeMassFlow, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeMassFlowUp, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeMassFlowDown, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeVolFlow
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVolFlow, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVolFlowUp, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVolFlowDown, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeVelocity
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVelocity, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVelocityUp, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeVelocityDown, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                End If
                                            Case transFilePipeEnum.transFilePipeReynoldsNum
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeReynoldsNum, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                Else
                                                    YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeReynoldsNumUp, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                    wsOutNmMax = tempOffsetY + tempFactorY * GetSinglePipeValue(transFilePipeEnum.transFilePipeReynoldsNumDown, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)
                                                End If
                                            Case Else
                                                YVal = tempOffsetY + tempFactorY * GetSinglePipeValue(OutputParameterYX, PipeTag, PipeSegFromTransputFile, 0, TimeStep, "None", True)

                                        End Select

                                    Case paramValEnum.paramValAnimateSolver

                                        If FirstPlot = True Then
                                            If Not AnimationPlots.ContainsKey(LineNumber) Then AnimationPlots.Add(LineNumber, LineNumber)
                                        End If
                                        ' Solver mode reads the solver's current section
                                        ' arrays directly instead of the output file.
                                        Dim pcpipe As Pipe_Cls = PipeObj(PipeIndex)
                                        MaxMinValUp = CSng(pcpipe.FlowUpSecNew(PipeSegFromTransputFile))
                                        MaxMinValDn = CSng(pcpipe.FlowDnSecNew(PipeSegFromTransputFile))
                                        ' This mean of up and down flow is used when only one
                                        ' value is shown. Example: 9 and 11 give 10.
                                        tempMaxMinAvg = CSng(0.5 * (MaxMinValDn + MaxMinValUp))

                                        Select Case OutputParameterYX
                                            Case transFilePipeEnum.transFilePipePressureStag
                                                YVal = CSng(pcpipe.PStagSecNew(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipePressureStatic
                                                YVal = CSng(pcpipe.PStaticSecNew(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipeEGL
                                                ' Energy grade is the gauge stagnation pressure
                                                ' turned into head with pcpipe.HToP, plus the
                                                ' section elevation. Example: 64.7 stagnation, 14.7
                                                ' ambient, HToP 0.433 and elevation 10 give 50 /
                                                ' 0.433 + 10, about 125.5.
                                                YVal = CSng((pcpipe.PStagSecNew(PipeSegFromTransputFile) - SystemData.PAmbientPSIA) / pcpipe.HToP + pcpipe.ZSec(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipeHGL
                                                YVal = CSng(pcpipe.PStaticSecNew(PipeSegFromTransputFile))
                                                YVal = (YVal - SystemData.PAmbientPSIA) / pcpipe.HToP + pcpipe.ZSec(PipeSegFromTransputFile)
                                            Case transFilePipeEnum.transFilePipeMassFlow
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    YVal = tempMaxMinAvg
                                                Else
                                                    YVal = MaxMinValUp
                                                    wsOutNmMax = MaxMinValDn
                                                End If
                                            Case transFilePipeEnum.transFilePipeMassFlowUp
                                                YVal = MaxMinValUp
                                            Case transFilePipeEnum.transFilePipeMassFlowDown
                                                YVal = MaxMinValDn
                                            Case transFilePipeEnum.transFilePipeVolFlow
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    ' Volume flow is mass flow divided by density.
                                                    YVal = tempMaxMinAvg / pcpipe.rho
                                                Else
                                                    YVal = MaxMinValUp / pcpipe.rho
                                                    wsOutNmMax = MaxMinValDn / pcpipe.rho
                                                End If
                                            Case transFilePipeEnum.transFilePipeVolFlowUp
                                                YVal = MaxMinValUp / pcpipe.rho
                                            Case transFilePipeEnum.transFilePipeVolFlowDown
                                                YVal = MaxMinValDn / pcpipe.rho
                                            Case transFilePipeEnum.transFilePipeVelocity
                                                If TransientControl.CavitationModel = CavitationEnum.DiscreteGasVapor Then
                                                    ' Velocity is mass flow divided by density times the
                                                    ' reduced solver area. Example: 10 / (62.4 * 0.5) is
                                                    ' about 0.32.
                                                    YVal = tempMaxMinAvg / (pcpipe.rho * pcpipe.Area(diaChangeEnum.diaSolverReduced))
                                                Else
                                                    YVal = MaxMinValUp / (pcpipe.rho * pcpipe.Area(diaChangeEnum.diaSolverReduced))
                                                    wsOutNmMax = MaxMinValDn / (pcpipe.rho * pcpipe.Area(diaChangeEnum.diaSolverReduced))
                                                End If
                                            Case transFilePipeEnum.transFilePipeVelocityUp
                                                YVal = MaxMinValUp / (pcpipe.rho * pcpipe.Area(diaChangeEnum.diaSolverReduced))
                                            Case transFilePipeEnum.transFilePipeVelocityDown
                                                YVal = MaxMinValDn / (pcpipe.rho * pcpipe.Area(diaChangeEnum.diaSolverReduced))
                                            Case transFilePipeEnum.transFilePipeVaporVolume
                                                YVal = CSng(pcpipe.VVSecNew(PipeSegFromTransputFile))
                                                ' A negative vapor volume is plotted as 0.
                                                If YVal < 0 Then YVal = 0
                                            Case transFilePipeEnum.transFilePipeVmVsm
                                                YVal = CSng(pcpipe.VmVsmSecNew(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipeIm
                                                YVal = CSng(pcpipe.ImSecNew(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipeFFactor
                                                YVal = CSng(pcpipe.ffactorSecNew(PipeSegFromTransputFile))
                                            Case transFilePipeEnum.transFilePipeElevation
                                                YVal = PipeObj(PipeIndex).ZSec(PipeSegFromTransputFile)
                                        End Select
                                        'apply graph offset
                                        YVal = tempOffsetY + tempFactorY * YVal
                                        ' NaN never equals itself with =, so Equals is used,
                                        ' since Single.NaN.Equals(Single.NaN) is True. Only a
                                        ' downstream value that was actually read gets
                                        ' converted.
                                        If wsOutNmMax.Equals(Single.NaN) Then


                                        Else
                                            wsOutNmMax = tempOffsetY + tempFactorY * wsOutNmMax
                                        End If
                                        pcpipe = Nothing
                                    Case paramValEnum.paramValDesignAlertMax, paramValEnum.paramValDesignAlertMin
                                        Dim AlertExists As Boolean
                                        Dim MaxAlertString As String = ""
                                        Dim MinAlertString As String = ""
                                        ' When an alert exists, YVal after the call is the
                                        ' value plotted. With no alert the point becomes NaN,
                                        ' which leaves a gap.
                                        If ProfilePlots(FlowPathIndex) = paramValEnum.paramValDesignAlertMax Then
                                            'DIR--Check for design alert and process it if one exists
                                            AlertExists = PipeObj(PipeIndex).DesignAlertExists_Impulse(OutputParameterYX, MaxMinEnum.MaxFlag, YVal, MaxAlertString)
                                        Else
                                            'DIR--Check for design alert and process it if one exists
                                            AlertExists = PipeObj(PipeIndex).DesignAlertExists_Impulse(OutputParameterYX, MaxMinEnum.MinFlag, YVal, MinAlertString)
                                        End If
                                        ' DesignAlerts needs at least 4 slots. Slots 0 and 1
                                        ' hold the first axis's max and min alert, and slots 2
                                        ' and 3 the second axis's. Only non-empty strings are
                                        ' written, so the last alert found along the path is
                                        ' the one kept.
                                        If DesignAlerts Is Nothing Then
                                        Else
                                            If MaxAlertString = "" Then
                                            Else
                                                If chartm = 1 Then DesignAlerts(0) = MaxAlertString Else DesignAlerts(2) = MaxAlertString
                                            End If
                                            If MinAlertString = "" Then
                                            Else
                                                If chartm = 1 Then DesignAlerts(1) = MinAlertString Else DesignAlerts(3) = MinAlertString
                                            End If
                                        End If
                                        If AlertExists Then
                                            Select Case OutputParameterYX
                                                Case transFilePipeEnum.transFilePipePressureStag, transFilePipeEnum.transFilePipePressureStatic
                                                    ' Absolute pressure units are converted here. Gauge
                                                    ' units fall through to the ambient-based conversion
                                                    ' below.
                                                    If IsPressAbsolute(tempUnits) Then YVal = ConvertPressure(YVal, "psia", tempUnits, -1)
                                                Case Else
                                                    YVal = tempOffsetY + tempFactorY * YVal
                                            End Select
                                        Else
                                            YVal = Single.NaN
                                        End If
                                End Select

                                'DIR--Store the x-location value...

                                If FirstPlot Or IsMultiScenario Then XData(LineNumber, SeriesPointIndex) = RelativeXOffset + XVal * PipeSegFromGraph / NumSegmentsForPipe

                                ' X above is the pipe's start plus its share of length at this
                                ' graph point. Example: offset 200, length 100, 4 sections and
                                ' point 3 give 275. X uses the graph index, so it rises along
                                ' the path even for reversed pipes. A localTimeStep of -2
                                ' blanks every Y on this call.
                                If localTimeStep = -2 Then
                                    YData(LineNumber, SeriesPointIndex) = Single.NaN
                                Else

                                    'Fixes the case where solver Imagine is processed in the Transient output file and plotted on the graph which could put values in where they do not belong.
                                    If OutputParameterYX = transFilePipeEnum.transFilePipeIm Then
                                        ' Negative Im values are left out as gaps.
                                        If YVal >= 0 Then
                                            YData(LineNumber, SeriesPointIndex) = YVal
                                        Else
                                            YData(LineNumber, SeriesPointIndex) = Single.NaN
                                        End If
                                    Else

                                        Select Case OutputParameterYX
                                            Case transFilePipeEnum.transFilePipeTemperatureInnerSurface, transFilePipeEnum.transFilePipeTemperatureOuterSurface, transFilePipeEnum.transFilePipeTemperatureSelectLoc
                                                ' Surface and selected-location temperatures at or
                                                ' below the value of GetSpecialOutputFlags(0, True)
                                                ' are shown as gaps.
                                                If YVal > GetSpecialOutputFlags(0, True) Then
                                                    YData(LineNumber, SeriesPointIndex) = YVal
                                                Else
                                                    YData(LineNumber, SeriesPointIndex) = Single.NaN
                                                End If
                                            Case transFilePipeEnum.transFilePipePressureStag, transFilePipeEnum.transFilePipePressureStatic
                                                ' Gauge units cannot be a fixed factor because they
                                                ' depend on ambient pressure. SetupGraph therefore
                                                ' left the factor at 1, and the value is converted
                                                ' here with the ambient pressure passed to
                                                ' ConvertPressure.
                                                needtoconvert = Not IsPressAbsolute(tempUnits)
                                                If needtoconvert Then
                                                    'DIR--If it is not an absolute pressure, convert it to one as we need absolute at this point
                                                    If SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then
                                                        ' Multi-scenario plots take the ambient pressure
                                                        ' from the output file; single plots take it from
                                                        ' the current system data.
                                                        If IsMultiScenario Then
                                                            y2Single = TransOutFile.GetPAmbientTransValue(0)
                                                        Else
                                                            y2Single = SystemData.PAmbientPSIA
                                                        End If

                                                    Else
                                                        y2Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, TransOutFile.GetPipeZSecElev(PipeTransientIndex, PipeSegFromTransputFile), 0)
                                                    End If
                                                    'DIR--Convert it from internal absolute pressure to graph pressure
                                                    YVal = ConvertPressure(YVal, "psia", tempUnits, y2Single)
                                                End If
                                                YData(LineNumber, SeriesPointIndex) = YVal
                                            Case Else
                                                YData(LineNumber, SeriesPointIndex) = YVal

                                        End Select
                                    End If
                                End If
                                If wsOutNmMax.Equals(Single.NaN) Then
                                Else
                                    ' Keys are (row, column) pairs and ExtraPoints is new on
                                    ' each call, so each key is added only once; Hashtable.Add
                                    ' throws on a duplicate key.
                                    ExtraPoints.Add(New System.Drawing.Point(LineNumber, SeriesPointIndex), wsOutNmMax)
                                End If

                            Next PipeSegFromGraph

                            'DIR--Update offset variable to reflect the length of the pipe we just plotted...
                            If FirstPlot Or IsMultiScenario Or ReverseFlowPath Then RelativeXOffset = RelativeXOffset + XVal

                            'DIR--Add a single label for each junction in the array...
                            If FirstPlot Then
                                ' The first junction of the first path is labeled once, at
                                ' column 1. After that, each pipe labels its downstream
                                ' junction at its last point. Labels are keyed by junction
                                ' index, so a junction shared by several lines keeps the first
                                ' position found.
                                Dim JctLabelDataa As JunctionLabelData
                                If JctLabelDict.Count = 0 Then
                                    JctLabelDataa = New JunctionLabelData(CStr(ProfileFlowPaths(i).JctIndex(1)), 1, 0, LineNumber - 1)
                                    If JctLabelDict.ContainsKey(JctLabelDataa.JctIndex) Then
                                    Else
                                        JctLabelDict.Add(JctLabelDataa.JctIndex, JctLabelDataa)
                                    End If
                                End If
                                JctLabelDataa = New JunctionLabelData(CStr(ProfileFlowPaths(i).JctIndex(PipeSegNum + 1)), SeriesPointIndex, SeriesPointIndex - 1, LineNumber - 1)
                                If JctLabelDict.ContainsKey(JctLabelDataa.JctIndex) Then
                                Else
                                    JctLabelDict.Add(JctLabelDataa.JctIndex, JctLabelDataa)

                                End If
                            End If
                        Next PipeSegNum

                    End If
                    ' LineNumber advances even for rows not rebuilt on this call, so row
                    ' numbers stay lined up with the chart series.
                    LineNumber += 1
                Next FlowPathIndex


            Next k
        Next

        ' Build time accumulates across calls until SetupGraph resets it.
        TimeBuildingArray = CSng(TimeBuildingArray + Microsoft.VisualBasic.DateAndTime.Timer - timer)
        timer = Microsoft.VisualBasic.DateAndTime.Timer


        'DIR--Load the array data onto the graph object...
        If FirstPlot Then
            ' Until this point XValue holds a column number and XSeriesIndex a zero-based row.
            ' Each label now gets the X value written at that slot.
            For Each jctlabelData As JunctionLabelData In JctLabelDict.Values
                jctlabelData.XValue = XData(jctlabelData.XSeriesIndex + 1, CInt(jctlabelData.XValue))
                FRMGraph.JunctionLabels.Add(jctlabelData)
            Next
        End If
        'DIR--Send chart with single points...
        LoadChart(XData, YData, FirstPlot, ExtraPoints, ScenarioIndex)

    End Sub
    ''' <summary>
    ''' DIR--Routine which plots a profile of the model after importing a frap file
    ''' </summary>
    ''' <param name="Time">Solver time at which output is desired</param>
    ''' <param name="localTimeStep">The local transient output file time step at which output is desired</param>
    ''' <param name="FirstPlot"> True if it is the first pipe of the chart for the scenario being plotted, this calculates the min and max values</param>
    ''' <param name="DesignAlerts">When you pass a string array, and design alerts exist, fill the array with the design alerts for max and min alerts</param>
    ''' <param name="ScenarioIndex">The index of the scenario being plotted</param>
    ''' <param name="IsMultiScenario">True if the function is being called from multiscenario</param>

    Friend Sub PlotProfileSteady(Optional ByRef Time As Single = 0.0!, Optional ByRef localTimeStep As Integer = -1, Optional ByRef FirstPlot As Boolean = False, Optional ByRef DesignAlerts() As String = Nothing, Optional ScenarioIndex As Integer = 0, Optional IsMultiScenario As Boolean = False)
        Dim RelativeXOffset As Single
        Dim PipeIndex As Integer
        Dim PipeTransientIndex As Integer
        Dim PipeTag As Integer
        Dim JctArrayIndex As Integer
        Dim JctTag As Integer
        Dim FlowPathIndex As Integer
        Dim PipeSegNum As Integer
        Dim plotParams As GraphProfileEnum
        Dim NumSegmentsForPipe As Integer
        Dim PipeSegFromTransputFile As Integer
        Dim PipeSegFromGraph As Integer
        Dim SeriesPointIndex As Integer
        Dim PipeLen As Single
        Dim XVal As Single
        Dim YVal As Single
        Dim y2total As Single
        Dim LineNumber As Integer
        Dim TempIndex As Integer
        Dim i As Integer
        Dim JctLabels As Boolean = False
        Dim ysum As Single, j As Integer, yCount As Integer
        Dim DesignLimitCount As Integer
        Dim labelstr As String
        Dim jctlabelData As JunctionLabelData
        Dim JctLabelDict As New Hashtable
        Dim ExtraPoints As New Hashtable
        Dim wsOutNmMax As Single
        Dim tempmin As Single, tempmax As Single
        Dim timer As Single
        Dim tempUnits As String
        Dim tempFactorX As Single
        Dim tempFactorY As Single, tempOffsetY As Single, tempFactorYY2 As Single, tempOffSetYY2 As Single
        Dim y2Single As Single
        Dim needtoconvert As Boolean
        Dim sTempMin As Single
        Dim UnitAbbrev As String
        Dim TimeStep As Integer
        Dim chartcount As Integer
        Dim dblodd As Single, dbleven As Single
        If OutputParameterY2 = -1 Then chartcount = 1 Else chartcount = 2

        timer = Microsoft.VisualBasic.DateAndTime.Timer
        'DIR--Set up the X and Y arrays to be sent to graph
        If FirstPlot Then
            ' This uses the same row layout as PlotProfile. The arrays are rebuilt only on the
            ' first plot; later calls change only the animated rows.
            ReDim YData(NumProfilePlots * ProfileGroups.Count * chartcount, NumProfilePoints)
            FRMGraph.JunctionLabels.Clear()

            ReDim XData(NumProfilePlots * ProfileGroups.Count * chartcount, NumProfilePoints)

            For FlowPathIndex = 1 To NumProfilePlots * ProfileGroups.Count * chartcount
                'DIR--Initialize to -1 to skip the path when rendering
                For PipeSegNum = 1 To NumProfilePoints
                    XData(FlowPathIndex, PipeSegNum) = -1
                Next
                'Make sure that you don’t Set x (0) To -1 for second grouping
                If chartcount = 2 And FlowPathIndex > NumProfilePlots * ProfileGroups.Count Then
                    ' Unlike PlotProfile, column 0 of every Y2 row is flagged here, so all Y2
                    ' rows go to the second axis.
                    XData(FlowPathIndex, 0) = -1
                End If
            Next
        End If


        If ProfilePlots.Contains(paramValEnum.paramValAnimateOutfile) Then
            TimeStep = localTimeStep
            ' A negative localTimeStep means the stored step nearest Time, as in PlotProfile.
            If TimeStep < 0 Then TimeStep = CInt(TransOutFile.GetNearestTimeStepInFile(Time))
        End If
        'Keep track of number of max/min design limits relevant to profile
        DesignLimitCount = NumProfilePlots
        If OutputParameterY2 = -1 Then
            If ProfilePlotMaxDesignAlert Then DesignLimitCount -= 1
            If ProfilePlotMinDesignAlert Then DesignLimitCount -= 1
        Else
            If ProfilePlotMaxDesignAlert Then DesignLimitCount -= 2
            If ProfilePlotMinDesignAlert Then DesignLimitCount -= 2
        End If
        'DIR--For each flow path group (1 to 3)...
        LineNumber = 1
        For chartm As Integer = 1 To chartcount
            If chartm = 1 Then
                ' plotParams is the axis parameter viewed as GraphProfileEnum. The conversion
                ' constants are chosen per axis as in PlotProfile.
                plotParams = CType(OutputParameter, GraphProfileEnum)
                tempFactorX = FactorX
                tempFactorY = FactorY
                tempOffsetY = OffSetY
                tempUnits = YUnits
            Else
                plotParams = CType(OutputParameterY2, GraphProfileEnum)
                tempFactorX = mvarFactorXY2
                tempFactorY = mvarFactorYY2
                tempOffsetY = mvarOffSetYY2
                tempUnits = YUnitsY2
            End If

            For k As Integer = 0 To ProfileGroups.Count - 1
                'DIR--Loop through the profile plots
                For FlowPathIndex = 1 To ProfilePlots.Count - 1
                    i = ProfileGroups(k)

                    'DIR--If it is the first plot or the plot is a transient plot, then compute the values...
                    If (FirstPlot = True Or ProfilePlots(FlowPathIndex) = paramValEnum.paramValAnimateOutfile Or ProfilePlots(FlowPathIndex) = paramValEnum.paramValAnimateSolver) Then

                        'DIR--Initial offset for segment lengths prior to first plotted one for each group
                        If FirstPlot = True Then RelativeXOffset = tempFactorX * ProfileFlowPaths(i).FlowPathLengthFeetOffSet
                        SeriesPointIndex = 0

                        'DIR--Loop through each pipe in the flow path...
                        For PipeSegNum = 1 To ProfileFlowPaths(i).NumPipes
                            'DIR--Make some local variables for better readability...

                            PipeIndex = ProfileFlowPaths(i).PipeIndex(PipeSegNum)
                            JctArrayIndex = ProfileFlowPaths(i).JctIndex(PipeSegNum)
                            PipeTag = ProfileFlowPaths(i)(PipeSegNum)
                            JctTag = ProfileFlowPaths(i).JctTag(PipeSegNum)
                            PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                            'DIR--Find the start point of the flow path
                            Dim Flowup As Integer = FindPipeEndpoint(PipeIndex, JctArrayIndex)

                            'DIR--Initial offset for segment lengths prior to first plotted one there...

                            If FirstPlot = True Then PipeLen = tempFactorX * PipeObj(PipeIndex).LengthTotalFeet

                            TempIndex = SeriesPointIndex
                            ' Here the section count comes from the pipe object, not from the
                            ' transient file as in PlotProfile.
                            NumSegmentsForPipe = CInt(PipeObj(PipeIndex).NumCompSections)
                            'DIR--Loop through each output point for pipe...
                            For PipeSegFromGraph = 0 To NumSegmentsForPipe
                                SeriesPointIndex += 1

                                If Flowup = 1 Then
                                    PipeSegFromTransputFile = PipeSegFromGraph

                                Else
                                    PipeSegFromTransputFile = NumSegmentsForPipe - PipeSegFromGraph
                                End If
                                'get the value for the profile params
                                Select Case ProfilePlots(FlowPathIndex)
                                    Case paramValEnum.paramValMaxMin
                                        ' MaxMin rows alternate: an odd FlowPathIndex gets the
                                        ' maximum and an even one the minimum.
                                        If IsEvenNumber(FlowPathIndex) Then
                                            YVal = tempOffsetY + tempFactorY * GetMaxMinValue(PipeIndex, PipeSegFromTransputFile, plotParams, MaxMinEnum.MinFlag)
                                        Else
                                            YVal = tempOffsetY + tempFactorY * GetMaxMinValue(PipeIndex, PipeSegFromTransputFile, plotParams, MaxMinEnum.MaxFlag)
                                        End If
                                    Case paramValEnum.paramValMax
                                        YVal = tempOffsetY + tempFactorY * GetMaxMinValue(PipeIndex, PipeSegFromTransputFile, plotParams, MaxMinEnum.MaxFlag)
                                    Case paramValEnum.paramValMin
                                        YVal = tempOffsetY + tempFactorY * GetMaxMinValue(PipeIndex, PipeSegFromTransputFile, plotParams, MaxMinEnum.MinFlag)
                                    Case paramValEnum.paramValAnimateOutfile
                                        'grShowModelOutputAtTimeX
                                        'DIR--Get the parameter value
                                        If FirstPlot = True Then
                                            If Not AnimationPlots.ContainsKey(LineNumber) Then AnimationPlots.Add(LineNumber, LineNumber)
                                        End If
                                        ' Values come back in base units, so the axis factor
                                        ' and offset are applied here.
                                        YVal = tempOffsetY + tempFactorY * GetSingleValue(ProfilePlots(FlowPathIndex), PipeTag, PipeSegFromTransputFile, plotParams, TimeStep, IsMultiScenario)

                                    Case paramValEnum.paramValSteadyState
                                        'DIR--Get the parameter value
                                        YVal = tempOffsetY + tempFactorY * TransOutFile.GetAxialPointParameter(plotParams, PipeTransientIndex, PipeSegFromTransputFile, 0, TimeStep, "None", True)

                                    Case paramValEnum.paramValDesignAlertMax, paramValEnum.paramValDesignAlertMin
                                        Dim AlertExists As Boolean
                                        Dim MaxAlertString As String = ""
                                        Dim MinAlertString As String = ""
                                        If ProfilePlots(FlowPathIndex) = paramValEnum.paramValDesignAlertMax Then
                                            'DIR--Check for design alert and process it if one exists
                                            AlertExists = PipeObj(PipeIndex).DesignAlertExists_FathomArrow(plotParams, MaxMinEnum.MaxFlag, YVal, MaxAlertString)
                                        Else
                                            'DIR--Check for design alert and process it if one exists
                                            AlertExists = PipeObj(PipeIndex).DesignAlertExists_FathomArrow(plotParams, MaxMinEnum.MinFlag, YVal, MinAlertString)
                                        End If
                                        ' Alert strings are copied only when the alert exists,
                                        ' using the same slots as PlotProfile: 0 and 1 for the
                                        ' first axis's max and min, 2 and 3 for the second
                                        ' axis's.
                                        If DesignAlerts Is Nothing Or Not AlertExists Then
                                        Else
                                            If MaxAlertString = "" Then
                                            Else
                                                If chartm = 1 Then DesignAlerts(0) = MaxAlertString Else DesignAlerts(2) = MaxAlertString
                                            End If
                                            If MinAlertString = "" Then
                                            Else
                                                If chartm = 1 Then DesignAlerts(1) = MinAlertString Else DesignAlerts(3) = MinAlertString
                                            End If
                                        End If
                                        If Not AlertExists Then
                                            ' No alert: the point is a gap, as in PlotProfile.
                                            YVal = Single.NaN
                                        Else
                                            YVal = tempOffsetY + tempFactorY * YVal
                                        End If

                                End Select


                                'DIR--Store the x-location value...
                                If FirstPlot = True Then
                                    ' Section ends are pinned to the pipe start and to its
                                    ' full length; only interior points use the X from
                                    ' InternalPipeResults. Flowup 2 mirrors this so reversed
                                    ' pipes still run forward. Any other Flowup leaves X at
                                    ' -1, and the point is skipped.
                                    If Flowup = 1 Then
                                        If PipeSegFromTransputFile = 0 Then
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset
                                        ElseIf PipeSegFromTransputFile = NumSegmentsForPipe Then
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset + tempFactorX * PipeObj(PipeIndex).LengthTotalFeet
                                        Else
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset + tempFactorX * InternalPipeResults(PipeIndex, PipeSegFromTransputFile).X
                                        End If
                                        If SeriesPointIndex > 1 Then 'fixes the fact that the floating point variable isn't exact Or how floating point Single works
                                            If XData(LineNumber, SeriesPointIndex) < XData(LineNumber, SeriesPointIndex - 1) Then XData(LineNumber, SeriesPointIndex) = XData(LineNumber, SeriesPointIndex - 1)
                                        End If
                                    ElseIf Flowup = 2 Then
                                        If PipeSegFromTransputFile = 0 Then
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset + tempFactorX * PipeObj(PipeIndex).LengthTotalFeet
                                        ElseIf PipeSegFromTransputFile = NumSegmentsForPipe Then
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset
                                        Else
                                            ' This is the mirrored position. Example: length 100
                                            ' and an interior X of 30 place the point 70 past
                                            ' the offset.
                                            XData(LineNumber, SeriesPointIndex) = RelativeXOffset + tempFactorX * (PipeObj(PipeIndex).LengthTotalFeet - InternalPipeResults(PipeIndex, PipeSegFromTransputFile).X)
                                        End If
                                    End If
                                End If
                                Select Case plotParams
                                    Case GraphProfileEnum.GraphProfilePressureStag, GraphProfileEnum.GraphProfilePressureStatic
                                        ' For gauge units with a varying ambient, the ambient
                                        ' pressure comes from GetPAmbientAt by elevation.
                                        needtoconvert = Not IsPressAbsolute(tempUnits)
                                        If needtoconvert Then
                                            'DIR--If it is not an absolute pressure, convert it to one as we need absolute at this point
                                            If SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then

                                                y2Single = SystemData.PAmbientPSIA


                                            Else
                                                y2total = PipeObj(PipeIndex).ZSec(PipeSegFromTransputFile)
                                                y2Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, y2total, 0)
                                            End If
                                            'DIR--Convert it from internal absolute pressure to graph pressure
                                            YVal = ConvertPressure(YVal, "psia", tempUnits, y2Single)
                                        End If

                                End Select
                                ' Y is written on every rebuilt row whether or not it was
                                ' converted; X is written only on the first plot.
                                YData(LineNumber, SeriesPointIndex) = YVal

                            Next PipeSegFromGraph

                            'DIR--Update offset variable to reflect the length of the pipe we just plotted...
                            If FirstPlot = True Then RelativeXOffset = RelativeXOffset + PipeLen

                            'DIR--Add a single label for each junction in the array...
                            If FirstPlot Then
                                If JctLabelDict.Count = 0 Then
                                    jctlabelData = New JunctionLabelData(CStr(ProfileFlowPaths(i).JctIndex(1)), 1, 0, LineNumber - 1)
                                    If JctLabelDict.ContainsKey(jctlabelData.JctIndex) Then
                                    Else
                                        JctLabelDict.Add(jctlabelData.JctIndex, jctlabelData)
                                    End If
                                End If
                                jctlabelData = New JunctionLabelData(CStr(ProfileFlowPaths(i).JctIndex(PipeSegNum + 1)), SeriesPointIndex, SeriesPointIndex - 1, LineNumber - 1)
                                If JctLabelDict.ContainsKey(jctlabelData.JctIndex) Then
                                Else
                                    JctLabelDict.Add(jctlabelData.JctIndex, jctlabelData)

                                End If
                            End If
                        Next PipeSegNum

                    End If
                    LineNumber = LineNumber + 1
                Next FlowPathIndex


            Next k
        Next
        TimeBuildingArray = CSng(TimeBuildingArray + Microsoft.VisualBasic.DateAndTime.Timer - timer)
        timer = Microsoft.VisualBasic.DateAndTime.Timer

        'The Jctlabel, repositioning has to be done directly before load chart in either bar, profile, or gradeline.
        If FirstPlot Then
            For Each jctlabelData In JctLabelDict.Values
                jctlabelData.XValue = XData(jctlabelData.XSeriesIndex + 1, CInt(jctlabelData.XValue))
                FRMGraph.JunctionLabels.Add(jctlabelData)
            Next
        End If

        LoadChart(XData, YData, FirstPlot, ExtraPoints, ScenarioIndex)

    End Sub
    ''' <summary>
    ''' DIR--Routine that calls the get transient parameter value function
    ''' </summary>
    ''' <param name="Param">Parameter to retrieve</param>
    ''' <param name="Pipetag">Pipe user ID</param>
    ''' <param name="nSec">Computational section number to retrieve</param>
    ''' <param name="Time">Solver time being retrieved</param>
    ''' <param name="localTimeStep">Local transient output file time step being retrieved</param>
    ''' <param name="Units">Units to return value in</param>
    ''' <param name="ReturnInBaseUnits">Return value in base units</param>
    ''' <returns>The value desired in either the output units requested or the base units</returns>
    ''' <remarks>N.B. You should not try to get anything but ID values when passing in values such as Time, localtimestep</remarks>
    '''
    Public Function GetSinglePipeValue(ByRef Param As transFilePipeEnum, ByRef Pipetag As Integer, ByRef nSec As Long, Optional ByRef Time As Single = 0.0!, Optional ByRef localTimeStep As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

        Dim StoredParam As transFilePipeEnum = StoredFlowParam(Param)
        If StoredParam = -1 Then Return Single.NaN
        Return TransOutFile.GetSinglePipeXStreamValue(StoredParam, Pipetag, nSec, Time, localTimeStep, Units, ReturnInBaseUnits)

    End Function
    Public Function GetMaxMinSummaryValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef nSec As Long,
                                ByRef MaxMin As MaxMinEnum, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single
        Dim StoredParam As transFilePipeEnum = StoredFlowParam(Param)
        If StoredParam = -1 Then Return Single.NaN
        Return TransOutFile.GetMaxMinXStreamSummaryValue(StoredParam, PipeTag, nSec, MaxMin, Units, ReturnInBaseUnits)
    End Function

    ''' <summary>
    ''' The output file keeps one flow, velocity and Reynolds number per section: an upstream
    ''' variant reads that value, a downstream variant has none (-1, so no second point is drawn).
    ''' </summary>
    Private Function StoredFlowParam(ByVal Param As transFilePipeEnum) As transFilePipeEnum
        Select Case Param
            Case transFilePipeEnum.transFilePipeMassFlowUp : Return transFilePipeEnum.transFilePipeMassFlow
            Case transFilePipeEnum.transFilePipeVolFlowUp : Return transFilePipeEnum.transFilePipeVolFlow
            Case transFilePipeEnum.transFilePipeVelocityUp : Return transFilePipeEnum.transFilePipeVelocity
            Case transFilePipeEnum.transFilePipeReynoldsNumUp : Return transFilePipeEnum.transFilePipeReynoldsNum
            Case transFilePipeEnum.transFilePipeMassFlowDown, transFilePipeEnum.transFilePipeVolFlowDown, transFilePipeEnum.transFilePipeVelocityDown, transFilePipeEnum.transFilePipeReynoldsNumDown
                Return CType(-1, transFilePipeEnum)
        End Select
        Return Param
    End Function
    ''' <summary>
    ''' DIR--This function receives the data & initializes the graph.  It sets up the plotting scales.  Then
    ''' DIR--it calls a subroutine to fill in the data.
    ''' </summary>
    ''' <param name="x">Array of x-values to be used (PointsArrayR)</param>
    ''' <param name="y">Array of y-values to be used (BarArray)</param>
    ''' <param name="FirstPlot">Set to true if it is the 1st pipe in the chart for the scenario being plotted</param>
    ''' <param name="ScenarioIndex">The index of the scenario being plotted</param>
    Public Sub LoadChart(ByVal x As Single(,), ByVal y As Single(,), ByVal FirstPlot As Boolean, Optional ByVal Extrapoints As Hashtable = Nothing, Optional ScenarioIndex As Integer = 0)

        'DIR--Check to see if there is data to plot...
        If SkipData = 0 Then SkipData = 1

        ' A Step of 0 would never advance the point loops, which is why SkipData is forced to
        ' 1 above. The chart layout is suspended while series are rebuilt and resumed once at
        ' the end.
        FRMGraph.GRA_Data.SuspendLayout()
        FRMGraph.GRA_Data.RefreshDataOnRepaint = False
        FRMGraph.GRA_Data.CacheToMemory = True
        FRMGraph.GRA_Data.RuntimeHitTesting = False
        FRMGraph.GRA_Data.BeginInit()
        Dim tempVisiblityCache As Boolean

        Dim indexofFirstLabel As Integer = -1
        ' Scenario 0 starts a new chart; later scenarios add their series after the existing
        ' ones.
        If FirstPlot Then

            'DIR--Format/initialize the chart
            If ScenarioIndex = 0 Then FRMGraph.GRA_Data.Series.Clear()

            'DIR--Recreate/add the points
            For LineNumber As Integer = 1 To x.GetUpperBound(0)
                ' One series is added per row even when every X in the row is -1. This keeps
                ' series positions tied to row numbers for the refresh and Y2 code below.
                Dim ChartSeries As DevExpress.XtraCharts.Series = FRMGraph.GraphSeriesSwiftNew()

                Try
                    Dim y2Value As Single

                    'DIR--Loop through each point in the pipe
                    For i As Integer = 1 To y.GetUpperBound(1) Step SkipData
                        'DIR--Append the single point...


                        If x(LineNumber, i) = -1 Then
                            ' -1 in XData marks an unused slot. Rows are sized for the longest
                            ' flow path, and shorter paths leave the remaining slots at -1.
                            Continue For
                        End If

                        FRMGraph.GraphSeriesAddPoint(ChartSeries, x(LineNumber, i), y(LineNumber, i), True)
                        If Extrapoints Is Nothing Then
                        Else
                            ' A second value at the same X, the downstream value of a split
                            ' pair, is added right after the main point, so the line joins
                            ' both values at that X.
                            If Extrapoints.ContainsKey(New System.Drawing.Point(LineNumber, i)) Then
                                FRMGraph.GraphSeriesAddPoint(ChartSeries, x(LineNumber, i), CSng(Extrapoints.Item(New System.Drawing.Point(LineNumber, i))), True)
                            End If
                        End If
                    Next i

                Catch ex As Exception
                    Call WriteLog(ex)
                End Try
                FRMGraph.GRA_Data.Series.Add(ChartSeries)
                ' Column 0 of a row is -1 only on rows the plot routines flagged for the
                ' second axis. The first such row marks where the second-axis series begin.
                If x(LineNumber, 0) = -1 Then
                    If indexofFirstLabel = -1 Then
                        indexofFirstLabel = LineNumber
                    End If
                End If

            Next

        Else
            'DIR--Loop through each plot on the graph
            For LineNumber As Integer = 1 To x.GetUpperBound(0)
                ' Only rows registered as animated during the first plot are refreshed. Other
                ' series keep the points they were given then.
                If AnimationPlots.ContainsKey(LineNumber) Then
                    Try
                        Dim sindex As Integer = ScenarioIndex
                        Dim CS As DevExpress.XtraCharts.Series
                        If ScenarioIndex = 0 Then
                            ' Scenario 0's series were added one per row in row order, so row
                            ' n is series n - 1.
                            CS = FRMGraph.GRA_Data.Series(LineNumber - 1)
                        Else
                            'existing series visiblity is unchanged
                            Dim J As Integer = (ProfilePlots.Count - 1) * ProfileGroups.Count
                            If OutputParameterY2 <> -1 Then
                                J = J + J
                            End If
                            ' Later scenarios' series follow scenario 0's, so the series index
                            ' is offset by the number of rows per scenario: ProfilePlots.Count - 1
                            ' rows per group and axis, doubled when there is a Y2 axis. Example:
                            ' 4 entries in ProfilePlots, one group and a Y2 axis give 6 rows per
                            ' scenario, so row 5 of scenario 2 maps to series 12 + 4 = 16.
                            J = J * ScenarioIndex
                            J = J + LineNumber - 1
                            CS = FRMGraph.GRA_Data.Series(J)
                        End If

                        ' The series is hidden while its points are cleared and added again,
                        ' then set back to the visibility it had before.
                        tempVisiblityCache = CS.Visible
                        CS.Visible = False
                        CS.Points.Clear()

                        'DIR--Loop through each point in the pipe
                        For i As Integer = 1 To y.GetUpperBound(1) Step SkipData
                            'DIR--Append the single point...
                            If x(LineNumber, i) = -1 Then Continue For
                            FRMGraph.GraphSeriesAddPoint(CS, x(LineNumber, i), y(LineNumber, i), True)
                            If Extrapoints Is Nothing Then
                            Else
                                If Extrapoints.ContainsKey(New System.Drawing.Point(LineNumber, i)) Then
                                    FRMGraph.GraphSeriesAddPoint(CS, x(LineNumber, i), CSng(Extrapoints.Item(New System.Drawing.Point(LineNumber, i))), True)
                                End If
                            End If
                        Next i


                        CS.Visible = tempVisiblityCache
                    Catch ex As Exception
                    End Try

                End If


            Next

        End If
        FRMGraph.GRA_Data.ResumeLayout()
        FRMGraph.GRA_Data.EndInit()
        If indexofFirstLabel > -1 Then
            GlobalDeclarations.FORMGraph.GraphAxisY2AddSwift()
            ' Y2 rows are the upper half of each scenario's rows and are added last, so the
            ' last indexofFirstLabel - 1 series move to the second axis. Example: with 12 rows
            ' and Y2 starting at row 7, indexofFirstLabel is 7. With 12 series the loop then
            ' moves series 11 down to 6, which are rows 7 to 12.
            For i As Integer = GlobalDeclarations.FORMGraph.GRA_Data.Series.Count - 1 To GlobalDeclarations.FORMGraph.GRA_Data.Series.Count - indexofFirstLabel + 1 Step -1
                CType(GlobalDeclarations.FORMGraph.GRA_Data.Series(i).View, DevExpress.XtraCharts.SwiftPlotSeriesView).AxisY = GlobalDeclarations.FORMGraph.GraphAxisY2
            Next

        End If

    End Sub
    ''' <summary>
    ''' DIR--This function receives the data & initializes the gradeline graph.  It sets up the plotting scales.  Then
    ''' DIR--it calls a subroutine to fill in the data.
    ''' </summary>
    ''' <param name="x">Array of x-values to be used (PointsArrayR)</param>
    ''' <param name="y">Array of y-values to be used (BarArray)</param>
    ''' <param name="ClearGraph"></param>
    ''' <param name="skipdata"></param>
    Public Sub LoadChartGR(ByVal x As Single(,), ByVal y As Single(,), skipdata As Integer, ClearGraph As Boolean)
        Try

            Dim ChartSeriesList As New List(Of DevExpress.XtraCharts.Series)
            ' ClearGraph starts a new chart. Otherwise the rows are added after the existing
            ' series.
            If ClearGraph Then FRMGraph.GRA_Data.Series.Clear()
            For LineNumber As Integer = 1 To x.GetUpperBound(0)
                Dim ChartSeries As DevExpress.XtraCharts.Series = FRMGraph.GraphSeriesSwiftNew
                Try
                    Dim emptyseries As Boolean = False
                    'DIR--Loop through each point in the pipe
                    For i As Integer = 1 To y.GetUpperBound(1) Step skipdata
                        'DIR--Append the single point...
                        If x(LineNumber, i) = -1 Then
                            Continue For
                        End If
                        ' emptyseries turns True as soon as any coordinate is a real number,
                        ' and rows with only NaN values are hidden. NaN is tested with Equals
                        ' because = never matches it.
                        If Not x(LineNumber, i).Equals(Single.NaN) Then emptyseries = True
                        If Not y(LineNumber, i).Equals(Single.NaN) Then emptyseries = True
                        FRMGraph.GraphSeriesAddPoint(ChartSeries, x(LineNumber, i), y(LineNumber, i), True)
                    Next i
                    If Not emptyseries Then
                        ChartSeries.Visible = False
                    End If

                Catch ex As Exception
                    Call WriteLog(ex)
                End Try
                ' A row is added even if building its points failed, which keeps series
                ' positions tied to rows.
                ChartSeriesList.Add(ChartSeries)
            Next

            ' All rows are added in one AddRange call.
            FRMGraph.GRA_Data.Series.AddRange(ChartSeriesList.ToArray)
        Catch ex As Exception
            Call WriteLog(ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' DIR--This function receives the data & initializes the gradeline graph.  It sets up the plotting scales.  Then
    ''' DIR--it calls a subroutine to fill in the data.
    ''' </summary>
    ''' <param name="x">Array of x-values to be used (PointsArrayR)</param>
    ''' <param name="y">Array of y-values to be used (BarArray)</param>
    ''' <param name="skipdata"></param>
    Public Sub LoadChartGRY2(ByVal x As Single(,), ByVal y As Single(,), ByVal skipdata As Integer, Optional MovetoY2 As Boolean = True)

        Try

            Dim ChartSeriesList As New List(Of DevExpress.XtraCharts.Series)
            'DIR--Recreate/add the points
            For LineNumber As Integer = 1 To x.GetUpperBound(0)
                Dim ChartSeries As DevExpress.XtraCharts.Series = FRMGraph.GraphSeriesSwiftNew
                Try
                    Dim emptyseries As Boolean = False
                    'DIR--Loop through each point in the pipe
                    For i As Integer = 1 To y.GetUpperBound(1) Step skipdata
                        'DIR--Append the single point...


                        If x(LineNumber, i) = -1 Then
                            Continue For
                        End If
                        If Not x(LineNumber, i).Equals(Single.NaN) Then emptyseries = True
                        If Not y(LineNumber, i).Equals(Single.NaN) Then emptyseries = True
                        FRMGraph.GraphSeriesAddPoint(ChartSeries, x(LineNumber, i), y(LineNumber, i), True)
                    Next i
                    If Not emptyseries Then
                        ChartSeries.Visible = False
                    End If

                Catch ex As Exception
                    Call WriteLog(ex)
                End Try
                ChartSeriesList.Add(ChartSeries)
            Next
            FRMGraph.GRA_Data.Series.AddRange(ChartSeriesList.ToArray)
            ' With MovetoY2, each new series is put on the axis that GraphAxisY2AddSwift
            ' returns.
            If MovetoY2 Then
                For Each chartseries As DevExpress.XtraCharts.Series In ChartSeriesList
                    DirectCast(chartseries.View, DevExpress.XtraCharts.SwiftPlotSeriesView).AxisY = GlobalDeclarations.FORMGraph.GraphAxisY2AddSwift()
                Next
            End If
        Catch ex As Exception
            Call WriteLog(ex)
        Finally
        End Try
        Exit Sub

    End Sub
    ''' <summary>
    ''' DIR--Gets a Parameter value used for profile and gradeline plotting
    ''' </summary>
    ''' <param name="PipeIndex">The user ID of the pipe</param>
    ''' <param name="n"></param>
    ''' <param name="OutputParameter"></param>
    ''' <returns></returns>
    ''' <remarks>See document XML file for complete list of parameters</remarks>
    Private Function GetInternalParameter_DEAD(ByVal PipeIndex As Integer, ByVal n As Long, ByVal OutputParameter As GraphProfileEnum) As Single
    End Function
    ''' <summary>
    ''' DIR--This function determines the maximum number of points to be plotted for any flowpath
    ''' </summary>
    ''' <param name="TimeStep">Local transient output file time step at which output is desired</param>
    ''' <returns>Integer</returns>
    ''' <remarks>This is required in sizing arrays for charting of values</remarks>
    Friend Function GetMaxPointsInAnyProfileFlowPath(ByVal TimeStep As Integer) As Integer
        Dim NumPoints As Integer
        Dim NumCompSections As Integer

        'DIR--Initialize the function result, and a local variable
        GetMaxPointsInAnyProfileFlowPath = 0
        NumPoints = 0
        'DIR--for each Flowpath in the Profile Plots
        Dim Flowpath As FlowPath
        Dim TN As Integer, pipetype As Integer
        Dim jl As Integer
        ' A path needs the sum of sections + 1 over its pipes, matching how PlotProfile
        ' numbers points. Example: pipes with 4 and 6 sections need 5 + 7 = 12 columns. The
        ' result is the largest count over all profile plots.
        For i As Integer = 1 To NumProfilePlots
            NumPoints = 0
            jl = ProfileFlowPathIndexForPlot(i)
            ' ProfileFlowPathIndexForPlot returns 0 for an index outside 1 to NumProfilePlots,
            ' and slot 0 exists from construction unless it was cleared.
            If jl >= 0 Then
                Flowpath = ProfileFlowPaths(jl)
                For j As Integer = 1 To Flowpath.NumPipes
                    TN = Flowpath.PipeIndex(j)
                    'get pipetype
                    pipetype = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(TN).Number, 0)
                    'get the number of computational sections...
                    NumCompSections = TransOutFile.PipeNumComputeSec(pipetype)
                    NumPoints += NumCompSections + 1
                Next
                Flowpath = Nothing

                'DIR--If this is the greatest number of pipes so far encounted so far, set the result...
                If NumPoints > GetMaxPointsInAnyProfileFlowPath Then GetMaxPointsInAnyProfileFlowPath = NumPoints
            End If
        Next
    End Function
    ''' <summary>
    ''' DIR--This function determines the maximum number of points to be plotted for any flowpath
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' <remarks>This is required in sizing arrays for charting of values</remarks>
    Friend Function GetMaxPointsInAnyGradelineFlowPath() As Integer
        Dim PointNum As Integer
        Dim NumCompSections As Integer
        Dim i As Integer
        Dim j As Integer
        Dim JctPJctTagidx As Integer

        'DIR--Initialize the function result, and a local variable
        GetMaxPointsInAnyGradelineFlowPath = 0
        PointNum = 0

        Return GetMaxPointsInAnyGradelineFlowPath

    End Function
    ''' <summary>
    ''' DIR--This function sets the FlowPathLengthFeetOffset setting in the profile FlowPath class
    ''' </summary>
    ''' <remarks>This is used to left-align profiles with multiple flow paths</remarks>
    Friend Sub SetupProfileOffsets()
        Dim i As Integer
        Dim j As Integer
        Dim MaxOverallLength As Single
        Dim SomethingUpdated As Boolean
        Dim TempIndex As Integer
        Dim JctPJctTagidx As Integer

        'DIR--Initialize all Flow PathOffsets to a negative number; negative is an alert that it still needs to be 
        'DIR----computed...
        For i = 1 To NumProfilePlots
            ' -1 marks an offset not yet computed. The passes below only change offsets that
            ' are still negative.
            JctPJctTagidx = ProfileFlowPathIndexForPlot(i)
            If JctPJctTagidx >= 0 Then ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet = -1
        Next

        'DIR--Loop through flow paths so long as updates are being made...keep looping until no
        'DIR----updates are being made...
        SomethingUpdated = True
        ' Every path visited with an unset offset gets one in the same pass. A later pass only
        ' has work if an offset came out negative.
        Do While SomethingUpdated = True
            'DIR--Initalize the control variable
            SomethingUpdated = False

            'DIR--Loop through each flow path setting the offset for those that have
            'DIR--not yet been set but are required to be...
            For i = 1 To NumProfilePlots
                MaxOverallLength = -1
                JctPJctTagidx = ProfileFlowPathIndexForPlot(i)
                If JctPJctTagidx >= 0 Then

                    If ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet < 0 Then
                        'DIR--This one has not been set...
                        For j = 1 To NumProfilePlots
                            TempIndex = ProfileFlowPathIndexForPlot(j)
                            If TempIndex <> JctPJctTagidx And ProfileFlowPaths(TempIndex).FlowPathLengthFeetOffSet < 0 Then
                                If ProfileFlowPaths(JctPJctTagidx).PipeIndexCommon = ProfileFlowPaths(TempIndex).PipeIndexCommon Then
                                    'DIR--Profile lines have nodes in common; if determine accordingly...
                                    SomethingUpdated = True
                                    ' Paths that share their first pipe add nothing to
                                    ' MaxOverallLength, so they get offset 0 and start
                                    ' together.
                                    If ProfileFlowPaths(JctPJctTagidx).PipeIndexCommon = ProfileFlowPaths(JctPJctTagidx).PipeIndexFirst And ProfileFlowPaths(TempIndex).PipeIndexCommon = ProfileFlowPaths(TempIndex).PipeIndexFirst Then

                                        'DIR--The 1st pipes of both lines are connected
                                    ElseIf ProfileFlowPaths(JctPJctTagidx).PipeIndexCommon = ProfileFlowPaths(JctPJctTagidx).PipeIndexLast And ProfileFlowPaths(TempIndex).PipeIndexCommon = ProfileFlowPaths(TempIndex).PipeIndexLast Then

                                        'DIR--The last pipes of both lines are connected
                                        If ProfileFlowPaths(JctPJctTagidx).PathLengthFeet > MaxOverallLength Then MaxOverallLength = ProfileFlowPaths(JctPJctTagidx).PathLengthFeet
                                        ' Paths that share their last pipe take the longer of
                                        ' the two path lengths.
                                        If ProfileFlowPaths(TempIndex).PathLengthFeet > MaxOverallLength Then MaxOverallLength = ProfileFlowPaths(TempIndex).PathLengthFeet
                                    Else

                                        'DIR--Some other cases here...need to see if this gets reached...
                                    End If
                                End If
                            End If
                        Next

                        'DIR--At this point, the maximum length has been found.  If it is nonzero, set everything to it and set the local offset to 0...
                        If MaxOverallLength > 0 Then
                            ' The path is shifted so it ends where the longest partner ends.
                            ' Example: lengths of 300 and 500 sharing a last pipe give offsets
                            ' of 200 and 0, so both lines end at 500.
                            ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet = MaxOverallLength - ProfileFlowPaths(JctPJctTagidx).PathLengthFeet
                        Else
                            ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet = 0
                        End If

                        'DIR--Set any other lengths to MaxOverallLength - their own flowpath length...

                        For j = 1 To NumProfilePlots
                            TempIndex = ProfileFlowPathIndexForPlot(j)
                            If TempIndex <> JctPJctTagidx And ProfileFlowPaths(TempIndex).FlowPathLengthFeetOffSet < 0 Then
                                If ProfileFlowPaths(JctPJctTagidx).PipeIndexCommon = ProfileFlowPaths(TempIndex).PipeIndexCommon Then
                                    If MaxOverallLength > 0 Then
                                        ' Partners with the same common pipe get their offsets
                                        ' now, measured against the same length.
                                        ProfileFlowPaths(TempIndex).FlowPathLengthFeetOffSet = MaxOverallLength - ProfileFlowPaths(TempIndex).PathLengthFeet
                                    Else
                                        ProfileFlowPaths(TempIndex).FlowPathLengthFeetOffSet = 0
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

            Next
        Loop

        'DIR--At this point, all offsets should be nonnegative.  If they are not, alert!
        For i = 1 To NumProfilePlots
            JctPJctTagidx = ProfileFlowPathIndexForPlot(i)
            If JctPJctTagidx >= 0 Then
                ' Any offset still negative is clamped to 0.
                If ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet < 0 Then
                    ProfileFlowPaths(JctPJctTagidx).FlowPathLengthFeetOffSet = 0
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' DIR--Routine that calls the get transient parameter value function
    ''' </summary>
    ''' <param name="PlotType">Profile plot type for setting min max scale, values are included in enum pDSProfilePlotTypes</param>
    ''' <param name="PipeTag">Pipe user ID</param>
    ''' <param name="PipeSeg">Computational section number to retrieve</param>
    ''' <param name="OutputParameter">Parameter to retrieve from the GraphProfileEnum (additional parameters to transient can be added to this enum)</param>
    ''' <param name="TimeStep">Solver time being retrieved</param>
    ''' <param name="IsMultiScenario"></param>
    ''' <returns>The value desired in either the output units requested or the base units</returns>
    ''' <remarks>N.B. You should not try to get anything but ID values when passing in values such as Time, localtimestep</remarks>
    '''
    Private Function GetSingleValue(ByRef PlotType As paramValEnum, ByRef PipeTag As Integer, ByRef PipeSeg As Integer,
        ByRef OutputParameter As GraphProfileEnum, ByRef TimeStep As Integer, IsMultiScenario As Boolean) As Single

        Dim PipeIndex As Integer = PipeIndexFromTag(PipeTag)
        Dim PipeTransientIndex As Integer = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
        Dim tempArray() As Double
        Dim BCType As Integer
        Dim Blank As String = ""
        Dim YesFlagB As Boolean = False
        Dim YesFlagA As Boolean = False
        Dim SectionRestriction As Boolean = False

        ' Section 0 reads the pipe's inlet output type and the last axial point reads its
        ' outlet type. Interior sections read the axial point parameter.
        If PipeSeg = 0 Or SectionRestriction = True Then
            BCType = Graphics.PipeProfileParameters(OutputParameter).InletPipeOutputType
            If PlotType = paramValEnum.paramValSteadyState And IsMultiScenario = False Then
                'DIR--Make the tempArray variable one larger so it has a 0 cell in it...
                ReDim tempArray(PipeIndex)
                ' The array is sized to reach PipeIndex, and only element PipeIndex is read
                ' back.
                GetPipeOutputVars(tempArray, BCType, Blank, PipeIndex, YesFlagA, YesFlagB, TimeStep, False)
                Return CSng(tempArray(PipeIndex))
            Else
                Return GlobalDeclarations.TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, PipeTransientIndex, BCType, 0, TimeStep, "None", True, 0)

            End If

        ElseIf PipeSeg = GlobalDeclarations.TransOutFile.GetNumAxPointsForPipe(PipeTransientIndex, 0, TimeStep) - 1 Then
            BCType = Graphics.PipeProfileParameters(OutputParameter).OutletPipeOutputType
            If PlotType = paramValEnum.paramValSteadyState And IsMultiScenario = False Then
                'DIR--Make the tempArray variable one larger so it has a 0 cell in it...
                ReDim tempArray(PipeIndex)
                GetPipeOutputVars(tempArray, BCType, Blank, PipeIndex, YesFlagB, YesFlagA, TimeStep, False)
                Return CSng(tempArray(PipeIndex))
            Else
                Return GlobalDeclarations.TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, PipeTransientIndex, BCType, 0, TimeStep, "None", True, 0)
            End If
        Else
            Return GlobalDeclarations.TransOutFile.GetAxialPointParameter(OutputParameter, PipeTransientIndex, PipeSeg, 0, TimeStep, "None", True)
        End If


    End Function
    ''' <summary>
    ''' DIR--This function sets the min and max value after the graph setup for profile and gradeline
    ''' </summary>       
    ''' <param name="Graph1">Chart type control</param>        
    ''' <param name="PlotType">PipeProfile or Gradeline (see enum profileplotTypes for values being passed)</param>
    ''' <remarks>We want to guarantee that the scale is based on the offset and factor values</remarks>
    Friend Sub SetupMaxMinScale(ByRef Graph1 As DevExpress.XtraCharts.ChartControl, ByRef PlotType As Integer)
        Dim FlowPathIndex As Integer
        Dim PipeTag As Integer
        Dim PipeSegment As Integer
        Dim PipeTransientIndex As Integer
        Dim MaxMarginNegative As Double = -1.0E+30
        Dim MinMarginPositive As Double = 1.0E+30
        Dim PlotValue As Double
        Dim MaxMinPointer As Integer
        Dim Increment As Double
        Dim xtics As Int32
        Dim GradelineParam As transFilePipeEnum

        Dim MaxYAxis As Double
        Dim MinYAxis As Double
        Dim SeriesIndex As Integer
        Dim PointIndex As Integer
        Dim TickNum As Double
        ' The first pass takes the overall maxima and minima from the transient output. These
        ' are converted with the primary-axis FactorY and OffSetY.
        Select Case PlotType
            Case ProfilePlotTypeEnum.pDS_PlotProfile
                'DIR--This is for pipe profile...
                For FlowPathIndex = 1 To NumProfilePlots
                    Dim TempPt As Integer
                    Dim plotTemp As Integer
                    plotTemp = ProfileFlowPathIndexForPlot(FlowPathIndex)
                    If plotTemp >= 0 Then
                        With ProfileFlowPaths(plotTemp)
                            'DIR--Loop through each pipe in the flow path setting values on the graph...
                            For PipeSegment = 1 To .NumPipes
                                PipeTag = ProfileFlowPaths(plotTemp)(PipeSegment)
                                PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                                PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(OutputParameter, PipeTag, MaxMinPointer, MaxMinEnum.MaxFlag, "None", True)
                                If PlotValue > MaxMarginNegative Then MaxMarginNegative = PlotValue


                                PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(OutputParameter, PipeTag, MaxMinPointer, MaxMinEnum.MinFlag, "None", True)
                                If PlotValue < MinMarginPositive Then MinMarginPositive = PlotValue
                            Next PipeSegment
                        End With
                    End If
                Next FlowPathIndex
            Case ProfilePlotTypeEnum.pDS_PlotGradeline
                'DIR--This is for gradeline...
                For FlowPathIndex = 1 To NumGradelinePlots
                    Dim TempPt As Integer
                    Dim plotTemp As Integer
                    plotTemp = GradelineFlowPathIndexForPlot(FlowPathIndex)
                    GradelineParam = CType(GradelineParameterForPlot(FlowPathIndex), transFilePipeEnum)
                    With GradelineFlowPaths(plotTemp)
                        'DIR--Loop through each pipe in the flow path setting values on the graph...
                        For PipeSegment = 1 To .NumPipes
                            PipeTag = GradelineFlowPaths(plotTemp)(PipeSegment)
                            PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                            Select Case GradelineParam
                                Case transFilePipeEnum.transFilePipeHGL, transFilePipeEnum.transFilePipeEGL
                                    'DIR--Get HGL/EGL value...
                                    PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(GradelineParam, PipeTag, MaxMinPointer, MaxMinEnum.MaxFlag, "None", True)
                                    If PlotValue > MaxMarginNegative Then MaxMarginNegative = PlotValue
                                    PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(GradelineParam, PipeTag, MaxMinPointer, MaxMinEnum.MinFlag, "None", True)
                                    If PlotValue < MinMarginPositive Then MinMarginPositive = PlotValue
                                Case transFilePipeEnum.transFilePipeElevation
                                    'DIR--Get the lowest point and use it for the MaxvalNegative and highest for minval/positive
                                    Try
                                    Catch ex As Exception
                                    End Try
                            End Select
                        Next PipeSegment
                    End With
                Next FlowPathIndex

        End Select
        With Graph1
            ' Every point already on the chart, on every series, widens the range, so the
            ' scale also covers extra points and other scenarios. Infinite and NaN values,
            ' which stand for gaps, are skipped.
            For SeriesIndex = 0 To .Series.Count - 1
                For PointIndex = 0 To .Series(SeriesIndex).Points.Count - 1
                    PlotValue = .Series(SeriesIndex).Points(PointIndex).Values(0)
                    If Not (Double.IsInfinity(PlotValue) Or Double.IsNaN(PlotValue)) Then
                        If PlotValue > MaxMarginNegative Then
                            MaxMarginNegative = PlotValue
                        End If
                        If PlotValue < MinMarginPositive Then
                            MinMarginPositive = PlotValue
                        End If
                    End If
                Next
            Next
        End With

        ' MaxMarginNegative holds the running maximum and MinMarginPositive the running
        ' minimum. If nothing was found they keep their starting values of -1E+30 and 1E+30. A
        ' set of values that are all equal leaves the two the same. In either case the axis is
        ' reset instead of scaled.
        If MaxMarginNegative <= MinMarginPositive Then
            ' no data to plot
            Call FRMGraph.GraphSetMinMaxReset(Graph1)
        Else
            Increment = MaxMarginNegative - MinMarginPositive
            'find one value to get a sense of magnitude
            Dim ZeroValue As Double = 0
            If Math.Abs(MaxMarginNegative) > Math.Abs(MinMarginPositive) Then
                ZeroValue = Math.Abs(ZeroValue / MaxMarginNegative)
            Else
                ZeroValue = Math.Abs(ZeroValue / MinMarginPositive)
            End If
            ' determine tick spacing

            xtics = 4
            ' All data are at or above zero and the spread is larger than the minimum, so the
            ' axis runs up from zero. temp is the signed power of ten at or below the maximum,
            ' because Int floors the base-10 log, so the maximum divided by temp falls between
            ' 1 and 10. The upper end is that ratio rounded out on the ladder 1.2, 1.5, 2, 3,
            ' 4, 5, 6, 8, 10. Example: a maximum of 347 gives temp 100 and ratio 3.47, so the
            ' upper end is 400 with 8 ticks of 50.
            If Increment > MinMarginPositive And MinMarginPositive >= 0 Then
                'range from zero However less than max values : ensures zero is always shown 
                MaxYAxis = 0
                Dim temp As Double = System.Math.Pow(10, Int(Math.Log(Math.Abs(MaxMarginNegative)) / Math.Log(10))) * Math.Sign(MaxMarginNegative)
                '.2 to 1.2
                Dim tempcalc As Double = Math.Abs(MaxMarginNegative / temp)
                If tempcalc < 1.2 Then
                    MinYAxis = 1.2 * temp
                    xtics = 6 'we need to make sure the xtics here are not negative to avoid two 0 values
                ElseIf tempcalc < 1.5 Then
                    MinYAxis = 1.5 * temp
                    xtics = 3
                ElseIf tempcalc < 2 Then
                    MinYAxis = 2 * temp
                    xtics = 4
                ElseIf tempcalc < 3 Then
                    MinYAxis = 3 * temp
                    xtics = 6
                ElseIf tempcalc < 4 Then
                    MinYAxis = 4 * temp
                    xtics = 8
                ElseIf tempcalc < 5 Then
                    MinYAxis = 5 * temp
                    xtics = 5
                ElseIf tempcalc < 6 Then
                    MinYAxis = 6 * temp
                    xtics = 6
                ElseIf tempcalc < 8 Then
                    MinYAxis = 8 * temp
                    xtics = 4
                Else
                    MinYAxis = 10 * temp
                    xtics = 4
                End If
            ElseIf Increment > Math.Abs(MaxMarginNegative) And MaxMarginNegative <= 0 Then
                'range from zero however less than min values 
                MinYAxis = 0
                ' This is the mirror case: all data are at or below zero and the spread is
                ' larger than the maximum's magnitude. Zero becomes the upper end (MinYAxis).
                ' The lower end is the minimum rounded out on the same ladder. temp carries
                ' the minimum's sign, so -347 gives temp -100, ratio 3.47 and a lower end of
                ' -400.
                Dim temp As Double = System.Math.Pow(10, Int(Math.Log(Math.Abs(MinMarginPositive)) / Math.Log(10))) * Math.Sign(MinMarginPositive)
                Dim tempcalc As Double = Math.Abs(MinMarginPositive / temp)
                If tempcalc < 1.2 Then
                    MaxYAxis = 1.2 * temp
                    xtics = 6
                ElseIf tempcalc < 1.5 Then
                    MaxYAxis = 1.5 * temp
                    xtics = 3
                ElseIf tempcalc < 2 Then
                    MaxYAxis = 2 * temp
                    xtics = 4
                ElseIf tempcalc < 3 Then
                    MaxYAxis = 3 * temp
                    xtics = 6

                ElseIf tempcalc < 4 Then
                    MaxYAxis = 4 * temp
                    xtics = 8
                ElseIf tempcalc < 5 Then
                    MaxYAxis = 5 * temp
                    xtics = 5
                ElseIf tempcalc < 6 Then
                    MaxYAxis = 6 * temp
                    xtics = 6
                ElseIf tempcalc < 8 Then
                    MaxYAxis = 8 * temp
                    xtics = 4
                Else
                    MaxYAxis = 10 * temp
                    xtics = 4
                End If
            Else
                ' Neither end is anchored at zero here. temp and temp2 are the signed decades
                ' of the maximum and the minimum. When they match, both ends lie in the same
                ' decade with the same sign.
                Dim temp As Double = System.Math.Pow(10, Int(Math.Log(Math.Abs(MaxMarginNegative)) / Math.Log(10))) * Math.Sign(MaxMarginNegative)
                Dim temp2 As Double = System.Math.Pow(10, Int(Math.Log(Math.Abs(MinMarginPositive)) / Math.Log(10))) * Math.Sign(MinMarginPositive)
                If temp = temp2 Then
                    ' The upper end is the maximum rounded outward on the ladder 1.2, 1.5, 2,
                    ' 3, 4, 5, 6, 8, 10 times temp.
                    Dim tempcalc As Double = Math.Abs(MaxMarginNegative / temp)
                    If tempcalc < 1.2 Then
                        MinYAxis = 1.2 * temp
                    ElseIf tempcalc < 1.5 Then
                        MinYAxis = 1.5 * temp
                    ElseIf tempcalc < 2 Then
                        MinYAxis = 2 * temp
                    ElseIf tempcalc < 3 Then
                        MinYAxis = 3 * temp
                    ElseIf tempcalc < 4 Then
                        MinYAxis = 4 * temp
                    ElseIf tempcalc < 5 Then
                        MinYAxis = 5 * temp
                    ElseIf tempcalc < 6 Then
                        MinYAxis = 6 * temp
                    ElseIf tempcalc < 8 Then
                        MinYAxis = 8 * temp
                    Else
                        MinYAxis = 10 * temp
                    End If
                    ' A positive minimum in the same decade: the lower end steps one rung down
                    ' a shifted ladder (1, 1.2, 1.5, 2, 3, ...) so the lowest data stay above
                    ' the bottom of the axis. Example: min 310 and max 347 give temp 100, an
                    ' upper end of 400, a lower end of 300 and a span of 1 * temp, which picks
                    ' 4 ticks.
                    If MinMarginPositive > 0 Then
                        'range from zero However less than max values : ensures zero is always shown 
                        Dim tempcalc2 As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc2 < 1.2 Then
                            MaxYAxis = 1 * temp2 'has to be one to avoid negative interger of NUM token greater than XLONG_MAX
                        ElseIf tempcalc2 < 1.5 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc2 < 2 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc2 < 3 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc2 < 4 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc2 < 5 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc2 < 6 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc2 < 8 Then
                            MaxYAxis = 6 * temp2
                        Else
                            MaxYAxis = 8 * temp2
                        End If
                        ' The tick count is chosen from how many multiples of temp the span
                        ' covers. Spans are compared through NearRealNumbers instead of =,
                        ' because values built from products such as 1.2 * temp rarely match
                        ' exactly in floating point.
                        If NearRealNumbers(MinYAxis - MaxYAxis, 0.2 * temp, 0.99999) Then
                            xtics = 4

                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 0.3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 0.5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 0.8 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 1 * temp, 0.99999) Then
                            'DIR--We were having problems with certain axes having different scales than others, since the scales were generally based on the max and min difference, the smaller difference was getting multiplied by a larger increment.
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 1.8 * temp, 0.99999) Then
                            xtics = 9 ' 1.8 incremement in DE is not set correctly when there are 4-5 ticks: automatic axis in DE chooses a intial value
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 2 * temp, 0.99999) Then

                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 2.5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 4 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 6 * temp, 0.99999) Then
                            xtics = 6
                        Else
                            xtics = 4
                        End If
                    ElseIf Math.Abs(MinMarginPositive) < MaxMarginNegative And MaxMarginNegative > 0 Then
                        Dim tempcalc2 As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc2 < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc2 < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc2 < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc2 < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc2 < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc2 < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc2 < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc2 < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If
                        If NearRealNumbers(MinYAxis, temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 1.2 * temp, 0.99999) Then
                            xtics = 12
                        ElseIf NearRealNumbers(MinYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 8
                        ElseIf NearRealNumbers(MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 10
                        ElseIf NearRealNumbers(MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 8 * temp, 0.99999) Then
                            xtics = 8
                        ElseIf NearRealNumbers(MinYAxis, 10 * temp, 0.99999) Then
                            xtics = 10
                        Else
                            xtics = 4 ' Max Y axis is the same as the Minyaxis or phantom line.
                        End If
                    ElseIf Math.Abs(MinMarginPositive) > Math.Abs(MaxMarginNegative) And MaxMarginNegative > 0 Then
                        Dim tempcalc2 As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc2 < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc2 < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc2 < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc2 < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc2 < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc2 < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc2 < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc2 < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If
                        ' The negative side is larger, so the axis is made symmetric about
                        ' zero. The lower end is the minimum rounded outward, negative through
                        ' temp2, and the upper end is its mirror. Example: a minimum of -347
                        ' rounds to -400, giving an axis from -400 to 400.
                        MinYAxis = -MaxYAxis

                        If NearRealNumbers(MinYAxis, temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 1.2 * temp, 0.99999) Then
                            xtics = 12
                        ElseIf NearRealNumbers(MinYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 8
                        ElseIf NearRealNumbers(MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 10
                        ElseIf NearRealNumbers(MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 8 * temp, 0.99999) Then
                            xtics = 8
                        ElseIf NearRealNumbers(MinYAxis, 10 * temp, 0.99999) Then
                            xtics = 10
                        Else
                            xtics = 4
                        End If
                    Else
                        Dim tempcalc2 As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc2 < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc2 < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc2 < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc2 < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc2 < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc2 < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc2 < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc2 < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If
                        ' Both ends are negative and in the same decade. The lower end rounds
                        ' away from zero on the full ladder, and the upper end rounds toward
                        ' zero one rung down. Example: min -347 and max -310 give temp -100, a
                        ' lower end of -400 and an upper end of -300.
                        Dim tempcalc3 As Double = Math.Abs(MaxMarginNegative / temp)
                        If tempcalc3 < 1.2 Then
                            MinYAxis = 1 * temp
                        ElseIf tempcalc3 < 1.5 Then
                            MinYAxis = 1.2 * temp
                        ElseIf tempcalc3 < 2 Then
                            MinYAxis = 1.5 * temp
                        ElseIf tempcalc3 < 3 Then
                            MinYAxis = 2 * temp
                        ElseIf tempcalc3 < 4 Then
                            MinYAxis = 3 * temp
                        ElseIf tempcalc3 < 5 Then
                            MinYAxis = 4 * temp
                        ElseIf tempcalc3 < 6 Then
                            MinYAxis = 5 * temp
                        ElseIf tempcalc3 < 8 Then
                            MinYAxis = 6 * temp
                        Else
                            MinYAxis = 8 * temp
                        End If
                        ' Both ends are negative here, so temp is negative and the span is
                        ' taken as lower minus upper to share its sign. Example: -400 - (-300)
                        ' = -100, which is 1 * temp and picks 4 ticks.
                        If NearRealNumbers(MaxYAxis - MinYAxis, 0.2 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 0.3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 0.5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 0.8 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 1 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 1.8 * temp, 0.99999) Then
                            xtics = 9 ' 1.8 incremement in DE is not set correctly when there are 4-5 ticks: automatic axis in DE chooses a intial value
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 2.5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 3 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 6
                        Else
                            xtics = 4
                        End If
                    End If

                Else
                    ' The two ends are in different decades or have different signs. The upper
                    ' end is again the maximum rounded outward on the ladder.
                    Dim tempcalc2 As Double = Math.Abs(MaxMarginNegative / temp)
                    If tempcalc2 < 1.2 Then
                        MinYAxis = 1.2 * temp
                    ElseIf tempcalc2 < 1.5 Then
                        MinYAxis = 1.5 * temp
                    ElseIf tempcalc2 < 2 Then
                        MinYAxis = 2 * temp
                    ElseIf tempcalc2 < 3 Then
                        MinYAxis = 3 * temp
                    ElseIf tempcalc2 < 4 Then
                        MinYAxis = 4 * temp
                    ElseIf tempcalc2 < 5 Then
                        MinYAxis = 5 * temp
                    ElseIf tempcalc2 < 6 Then
                        MinYAxis = 6 * temp
                    ElseIf tempcalc2 < 8 Then
                        MinYAxis = 8 * temp
                    Else
                        MinYAxis = 10 * temp
                    End If
                    ' A positive minimum in a lower decade: the lower end rounds one rung down
                    ' within the minimum's own decade, and the tick count comes from the span
                    ' measured in multiples of temp2. Example: min 80 and max 120 give temp
                    ' 100 and temp2 10. The upper end is 150 and the lower end 80, so the span
                    ' is 70 = 7 * temp2, giving 7 ticks of 10.
                    If MinMarginPositive > 0 Then
                        'range from zero However less than max values : ensures zero is always shown 
                        Dim tempcalc As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc < 1.2 Then
                            MaxYAxis = 1 * temp2 'has to be one to avoid negative interger of NUM token greater than XLONG_MAX
                        ElseIf tempcalc < 1.5 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc < 2 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc < 3 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc < 4 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc < 5 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc < 6 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc < 8 Then
                            MaxYAxis = 6 * temp2
                        Else
                            MaxYAxis = 8 * temp2
                        End If
                        If NearRealNumbers(MinYAxis - MaxYAxis, 2 * temp2, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 4 * temp2, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 5 * temp2, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 6 * temp2, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 7 * temp2, 0.99999) Then
                            xtics = 7
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 9 * temp2, 0.99999) Then
                            xtics = 9
                        ElseIf NearRealNumbers(MinYAxis - MaxYAxis, 12 * temp2, 0.99999) Then
                            xtics = 6
                        Else
                            xtics = 4
                        End If
                    ElseIf Math.Abs(MinMarginPositive) < MaxMarginNegative And MaxMarginNegative > 0 Then

                        Dim tempcalc As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If

                        If NearRealNumbers(MinYAxis, temp, 0.99999) Then
                            xtics = 2
                        ElseIf NearRealNumbers(MinYAxis, 1.2 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 2
                        ElseIf NearRealNumbers(MinYAxis, 3 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 8 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 10 * temp, 0.99999) Then
                            xtics = 5
                        Else
                            xtics = 2
                        End If

                    ElseIf Math.Abs(MinMarginPositive) > Math.Abs(MaxMarginNegative) And MaxMarginNegative > 0 Then
                        Call WriteLog()
                        Dim tempcalc As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If
                        MinYAxis = -MaxYAxis
                        If NearRealNumbers(MinYAxis, temp, 0.99999) Then
                            xtics = 2
                        ElseIf NearRealNumbers(MinYAxis, 1.2 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MinYAxis, 1.5 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 2
                        ElseIf NearRealNumbers(MinYAxis, 3 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 3
                        ElseIf NearRealNumbers(MinYAxis, 8 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MinYAxis, 10 * temp, 0.99999) Then
                            xtics = 5
                        Else
                            xtics = 2
                        End If
                    Else
                        Dim tempcalc As Double = Math.Abs(MinMarginPositive / temp2)
                        If tempcalc < 1.2 Then
                            MaxYAxis = 1.2 * temp2
                        ElseIf tempcalc < 1.5 Then
                            MaxYAxis = 1.5 * temp2
                        ElseIf tempcalc < 2 Then
                            MaxYAxis = 2 * temp2
                        ElseIf tempcalc < 3 Then
                            MaxYAxis = 3 * temp2
                        ElseIf tempcalc < 4 Then
                            MaxYAxis = 4 * temp2
                        ElseIf tempcalc < 5 Then
                            MaxYAxis = 5 * temp2
                        ElseIf tempcalc < 6 Then
                            MaxYAxis = 6 * temp2
                        ElseIf tempcalc < 8 Then
                            MaxYAxis = 8 * temp2
                        Else
                            MaxYAxis = 10 * temp2
                        End If
                        Dim tempcalc3 As Double = Math.Abs(MaxMarginNegative / temp)
                        If tempcalc3 < 1.2 Then
                            MinYAxis = 1 * temp
                        ElseIf tempcalc3 < 1.5 Then
                            MinYAxis = 1.2 * temp
                        ElseIf tempcalc3 < 2 Then
                            MinYAxis = 1.5 * temp
                        ElseIf tempcalc3 < 3 Then
                            MinYAxis = 2 * temp
                        ElseIf tempcalc3 < 4 Then
                            MinYAxis = 3 * temp
                        ElseIf tempcalc3 < 5 Then
                            MinYAxis = 4 * temp
                        ElseIf tempcalc3 < 6 Then
                            MinYAxis = 5 * temp
                        ElseIf tempcalc3 < 8 Then
                            MinYAxis = 6 * temp
                        Else
                            MinYAxis = 8 * temp
                        End If
                        If NearRealNumbers(MaxYAxis - MinYAxis, 2 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 4 * temp, 0.99999) Then
                            xtics = 4
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 5 * temp, 0.99999) Then
                            xtics = 5
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 6 * temp, 0.99999) Then
                            xtics = 6
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 7 * temp, 0.99999) Then
                            xtics = 7
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 9 * temp, 0.99999) Then
                            xtics = 9
                        ElseIf NearRealNumbers(MaxYAxis - MinYAxis, 12 * temp, 0.99999) Then
                            xtics = 6
                        Else
                            xtics = 4
                        End If
                    End If
                End If
            End If

            With Graph1
                Dim MinVal As Double
                Dim MaxVal As Double
                ' From here on, MinYAxis holds the upper end of the axis and MaxYAxis the
                ' lower end: MaxVal takes MinYAxis and MinVal takes MaxYAxis. When the lower
                ' end is at or above zero, or the upper end at or below it, the tick spacing is
                ' the span divided by xtics. Example: upper 400, lower 300 and xtics 4 give a
                ' spacing of 25; upper 0, lower -400 and xtics 8 give 50.
                If MaxYAxis >= 0 Or MinYAxis <= 0 Then
                    Increment = (MinYAxis - MaxYAxis) / xtics 'Increment is changed to xtics to control graph
                    MaxVal = MinYAxis
                    MinVal = (MaxYAxis)
                Else
                    ' With a negative lower end and a positive upper end, the spacing comes
                    ' from the upper end alone.
                    ' The lower bound then becomes the first multiple of that spacing, trying
                    ' up to ten, whose size passes the lower end's magnitude, so zero falls on
                    ' a tick. Example: upper 400 and xtics 8 give 50, and for a lower end of
                    ' -170 the fourth multiple, 200, is the first past 170, so MinVal is -200.
                    Increment = MinYAxis / xtics 'Increment is changed to xtics to control graph
                    MaxVal = MinYAxis
                    For i As Integer = 1 To 10
                        If (i * Increment) > Math.Abs(MaxYAxis) Then
                            MinVal = -1 * (i * Increment)
                            Exit For
                        End If
                    Next
                End If
                TickNum = CommonNumbers.RoundNumber(Increment / 2, 0, 4)
                ' WholeRange is assigned again just below with the unrounded MaxVal and
                ' MinVal, so those are the bounds that remain on the axis.
                FRMGraph.GraphAxisY.WholeRange.SetMinMaxValues(CommonNumbers.RoundNumber(MinVal, -1, 2), CommonNumbers.RoundNumber(MaxVal, 1, 2))
                FRMGraph.GraphSetTicks(FRMGraph.GRA_Data, Graph_UC.GraphAreaEnum.GraphAreaY, GraphAxisXYEnum.GraphAxisY, CommonNumbers.RoundNumber(Increment, 0, 4))

                FRMGraph.GraphAxisY.WholeRange.MaxValue = MaxVal
                FRMGraph.GraphAxisY.WholeRange.MinValue = MinVal

            End With
        End If

    End Sub

    ''' <summary>
    ''' DIR--Gets the maximum of the maxima and the minimum of the minimums for the transient in the output unuts requested
    ''' </summary>
    ''' <param name="PlotType">Specifies profile or gradeline plot type defined in pDSProfilePlotTypes enum</param>
    ''' <remarks>For more on plotType values that includes the min/max setting see XML help file</remarks>
    Friend Sub SetupMaxMinVals(ByRef PlotType As Integer)
        Dim FlowPathIndex As Integer
        Dim PipeTag As Integer
        Dim PipeSegment As Integer
        Dim PipeTransientIndex As Integer
        Dim PlotValue As Double
        Dim WSNum As Integer
        Dim FirstYAxis As Integer
        Dim LastYAxis As Integer
        Dim index As Integer
        Dim OutputParameterEnum0 As transFilePipeEnum
        Dim FactorY0 As Single, OffSeT0 As Single
        Dim MaxVal As Double = -1.0E+30
        Dim MinVal As Double = 1.0E+30
        ' These are reset to 0 before the search. For profiles, they end up holding the
        ' extrema found, or Double.MinValue and Double.MaxValue if no value passed.
        YMin = 0
        YMax = 0
        Y2Min = 0
        Y2Max = 0
        Dim numYPlots As Integer = 1
        Dim IsGaugeUnits As Boolean


        'DIR--This is for pressures...

        If OutputParameterY2 = -1 Then
        Else
            numYPlots = 2

        End If
        Dim units As String
        Dim unitfamilyenum As Integer
        For yplots As Integer = 1 To numYPlots
            MaxVal = Double.MinValue
            MinVal = Double.MaxValue
            Select Case PlotType
                Case 0 'profile

                    If yplots = 1 Then
                        FirstYAxis = 1
                        ' With a Y2 axis, the first pass runs on to 2 * NumProfilePlots.
                        ' ProfileFlowPathIndexForPlot returns 0 for indices above
                        ' NumProfilePlots, so that upper half reads flow path 0.
                        If numYPlots = 1 Then LastYAxis = NumProfilePlots Else LastYAxis = NumProfilePlots + NumProfilePlots
                        OutputParameterEnum0 = OutputParameter
                        FactorY0 = FactorY
                        OffSeT0 = OffSetY
                    Else
                        ' The second axis plots the same flow paths, 1 to NumProfilePlots.
                        FirstYAxis = 1
                        LastYAxis = NumProfilePlots
                        OutputParameterEnum0 = OutputParameterY2
                        FactorY0 = mvarFactorYY2
                        OffSeT0 = mvarOffSetYY2
                    End If

                    For FlowPathIndex = FirstYAxis To LastYAxis
                        Dim TempPt As Integer
                        Dim plotTemp As Integer
                        plotTemp = ProfileFlowPathIndexForPlot(FlowPathIndex)
                        ' IsGaugeUnits ends up True only for units in family 6 that
                        ' IsPressAbsolute rejects, that is, gauge units.
                        IsGaugeUnits = False
                        If yplots = 1 Then
                            unitfamilyenum = 6
                            ' looking to see if Pressure in Y1 is gauge
                            If IsUnitsInFamily(unitfamilyenum, YUnits) Then
                                If Not IsPressAbsolute(YUnits) Then
                                    IsGaugeUnits = True
                                End If
                            End If
                        Else

                            unitfamilyenum = 6
                            If IsUnitsInFamily(unitfamilyenum, YUnitsY2) Then
                                If Not IsPressAbsolute(YUnitsY2) Then
                                    IsGaugeUnits = True
                                End If
                            End If
                        End If

                        If plotTemp >= 0 Then
                            With ProfileFlowPaths(plotTemp)
                                'DIR--Loop through each pipe in the flow path setting values on the graph...
                                For PipeSegment = 1 To .NumPipes
                                    PipeTag = ProfileFlowPaths(plotTemp)(PipeSegment)
                                    PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                                    ' Gauge values are requested already in graph units,
                                    ' because converting them needs the ambient pressure and
                                    ' cannot be done with FactorY0.
                                    If IsGaugeUnits Then
                                        'DIR--Gauge pressures are returned directly in the graph units
                                        If yplots = 1 Then
                                            'DIR--Get the max of the maxima
                                            PlotValue = TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MaxFlag, YUnits, False)
                                            If PlotValue > MaxVal Then MaxVal = PlotValue
                                            'DIR--Get the min of the minima
                                            PlotValue = TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MinFlag, YUnits, False)
                                            If PlotValue < MinVal Then MinVal = PlotValue
                                        Else
                                            'DIR--Get the max of the maxima
                                            PlotValue = TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MaxFlag, YUnitsY2, False)
                                            If PlotValue > MaxVal Then MaxVal = PlotValue
                                            'DIR--Get the min of the minima
                                            PlotValue = TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MinFlag, YUnitsY2, False)
                                            If PlotValue < MinVal Then MinVal = PlotValue
                                        End If
                                    Else
                                        'DIR--Get the max of the maxima
                                        PlotValue = OffSeT0 + FactorY0 * TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MaxFlag, "None", True)
                                        ' Converted values at or below the value of
                                        ' GetSpecialOutputFlags(0, True) are left out of the
                                        ' range.
                                        If PlotValue > GetSpecialOutputFlags(0, True) Then
                                            If PlotValue > MaxVal Then MaxVal = PlotValue
                                        End If
                                        'DIR--Get the min of the minima
                                        PlotValue = OffSeT0 + FactorY0 * TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MinFlag, "None", True)
                                        If PlotValue > GetSpecialOutputFlags(0, True) Then
                                            If PlotValue < MinVal Then MinVal = PlotValue
                                        End If
                                    End If
                                Next PipeSegment
                            End With
                        End If
                        ' These are written after every flow path, so the last write holds the
                        ' extrema over all of this axis's paths.
                        If yplots = 1 Then
                            YMax = MaxVal
                            YMin = MinVal
                        Else
                            Y2Max = MaxVal
                            Y2Min = MinVal
                        End If
                    Next FlowPathIndex
                Case 1 'gradeline
                    'DIR--This is for gradeline...
                    For FlowPathIndex = 1 To NumGradelinePlots
                        Dim TempPt As Integer
                        Dim plotTemp As Integer
                        plotTemp = GradelineFlowPathIndexForPlot(FlowPathIndex)
                        OutputParameterEnum0 = CType(GradelineParameterForPlot(FlowPathIndex), transFilePipeEnum)
                        With GradelineFlowPaths(plotTemp)
                            'DIR--Loop through each pipe in the flow path setting values on the graph...
                            For PipeSegment = 1 To .NumPipes
                                PipeTag = GradelineFlowPaths(plotTemp)(PipeSegment)
                                PipeTransientIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                                Select Case OutputParameterEnum0
                                    Case transFilePipeEnum.transFilePipeHGL, transFilePipeEnum.transFilePipeEGL
                                        'DIR--Get HGL/EGL value...
                                        PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MaxFlag, "None", True)
                                        If PlotValue > MaxVal Then MaxVal = PlotValue
                                        'DIR--Get the min of the minima
                                        PlotValue = OffSetY + FactorY * TransOutFile.GetMaxMinWHValueOverall(OutputParameterEnum0, PipeTag, WSNum, MaxMinEnum.MinFlag, "None", True)
                                        If PlotValue < MinVal Then MinVal = PlotValue
                                    Case transFilePipeEnum.transFilePipeElevation
                                        'DIR--Get the lowest point and use it for the MaxvalNegative and highest for minval/positive
                                        Try
                                            PlotValue = OffSetY + FactorY * PipeObj(PipeTag).ZSec(WSNum)
                                        Catch ex As Exception

                                        End Try
                                End Select
                            Next PipeSegment
                        End With
                    Next FlowPathIndex
            End Select
        Next

    End Sub
    ''' <summary>
    ''' DIR--Gets the min and max values for a pipe over the time interval (all time steps)
    ''' </summary>
    ''' <param name="PipeIndex">Index of the pipe for which we want max/min values</param>
    ''' <param name="PipeSeg">Pipe segment for which values are required</param>
    ''' <param name="OutputParameter">This is the GraphProfileEnum of the type of output value expected from the tranOutfile</param>
    ''' <returns>The maximum or minimum value encountered in the time interval for the value passed as the MaxMin parameter.</returns>
    ''' <remarks>This routine always returns values in the native units of the variable it is being searched to return.
    ''' </remarks>
    Private Function GetMaxMinValue(ByRef PipeIndex As Integer, ByRef PipeSeg As Integer, ByRef OutputParameter As GraphProfileEnum, Optional ByRef MaxMin As MaxMinEnum = MaxMinEnum.MinFlag) As Single
        ' The pipe is looked up by its Number and the value is read in base units; callers
        ' apply the axis factor and offset.
        Dim PipeTransientIndex As Integer = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(PipeIndex).Number, 0)

        Return GlobalDeclarations.TransOutFile.GetMaxMinAxialPointValue(PipeTransientIndex, OutputParameter, PipeSeg, MaxMin, True, 0, -1, -1, -1, "None", True)

    End Function

End Class
