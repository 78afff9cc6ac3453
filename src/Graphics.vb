''' <summary>
''' Workspace drawing helpers. Called as Graphics.X: inside CodeBase this module hides
''' System.Drawing.Graphics, so that class must be written System.Drawing.Graphics here.
''' </summary>
Module Graphics

    ''' <summary>Twips per pixel at the 96 dpi the old (twips-based) model files were drawn at.</summary>
    Private Const TwipsPerPixel As Single = 15

    ''' <summary>A horizontal distance in twips (1/1440 inch) as workspace pixels.</summary>
    Friend Function ConvertTwipsToPixelsX(ByVal Twips As Single) As Single
        Return Twips / TwipsPerPixel
    End Function

    ''' <summary>A vertical distance in twips (1/1440 inch) as workspace pixels.</summary>
    Friend Function ConvertTwipsToPixelsY(ByVal Twips As Single) As Single
        Return Twips / TwipsPerPixel
    End Function

    ''' <summary>The pipe output parameters (SolveMod.PipeOutParamEnum) giving a profile parameter at a pipe's inlet and outlet.</summary>
    Friend Structure PipeProfileParameter
        Friend InletPipeOutputType As Integer
        Friend OutletPipeOutputType As Integer
    End Structure

    ''' <summary>The pipe-end output parameters of a profile parameter; one without pipe-end results gives 0 (not applicable).</summary>
    Friend ReadOnly Property PipeProfileParameters(ByVal Param As GraphProfileEnum) As PipeProfileParameter
        Get
            Dim InOut() As SolveMod.PipeOutParamEnum = {0, 0}
            Select Case Param
                Case GraphProfileEnum.GraphProfilePressureStatic : InOut = {PipeOutParamEnum.PStaticIn, PipeOutParamEnum.PStaticOut}
                Case GraphProfileEnum.GraphProfilePressureStagnation : InOut = {PipeOutParamEnum.PStagIn, PipeOutParamEnum.PStagOut}
                Case GraphProfileEnum.GraphProfileTemperatureStatic : InOut = {PipeOutParamEnum.TStaticIn, PipeOutParamEnum.TStaticOut}
                Case GraphProfileEnum.GraphProfileTemperatureStagnation : InOut = {PipeOutParamEnum.TStagIn, PipeOutParamEnum.TStagOut}
                Case GraphProfileEnum.GraphProfileDensityStatic : InOut = {PipeOutParamEnum.RhoIn, PipeOutParamEnum.RhoOut}
                Case GraphProfileEnum.GraphProfileEnthalpyStagnation : InOut = {PipeOutParamEnum.HStagIn, PipeOutParamEnum.HStagOut}
                Case GraphProfileEnum.GraphProfileMachNumber : InOut = {PipeOutParamEnum.MachIn, PipeOutParamEnum.MachOut}
                Case GraphProfileEnum.GraphProfileVelocitySonic : InOut = {PipeOutParamEnum.SonicIn, PipeOutParamEnum.SonicOut}
                Case GraphProfileEnum.GraphProfileVelocity : InOut = {PipeOutParamEnum.VelocityIn, PipeOutParamEnum.VelocityOut}
                Case GraphProfileEnum.GraphProfileVolumetricFlowrate : InOut = {PipeOutParamEnum.VolFlowIn, PipeOutParamEnum.VolFlowOut}
                Case GraphProfileEnum.GraphProfileMassFlowrate : InOut = {PipeOutParamEnum.MassFlow, PipeOutParamEnum.MassFlow}
                Case GraphProfileEnum.GraphProfileCompressibilityFactor : InOut = {PipeOutParamEnum.ZIn, PipeOutParamEnum.ZOut}
                Case GraphProfileEnum.GraphProfileFrictionFactor : InOut = {PipeOutParamEnum.FrictionFactor, PipeOutParamEnum.FrictionFactor}
                Case GraphProfileEnum.GraphProfileViscosity : InOut = {PipeOutParamEnum.Viscosity, PipeOutParamEnum.Viscosity}
                Case GraphProfileEnum.GraphProfileReynoldsNumber : InOut = {PipeOutParamEnum.Reynolds, PipeOutParamEnum.Reynolds}
            End Select
            Return New PipeProfileParameter With {.InletPipeOutputType = InOut(0), .OutletPipeOutputType = InOut(1)}
        End Get
    End Property

    ''' <summary>
    ''' A colour-map layer's evaluated parameter: the value for each pipe (by pipe index) in Units,
    ''' and whether the value is written on the workspace next to the pipe.
    ''' </summary>
    Friend Class ColorMapInfo
        Friend AddValueToWorkspace As Boolean
        Friend Units As String = ""
        Friend PipeValues As New Dictionary(Of Integer, Double)

        ''' <summary>The pipe's value and units as text; "" when the layer has no value for the pipe.</summary>
        Friend Function GetEvaluatedValueStringForPipe(ByVal PipeIndex As Integer) As String
            If Not PipeValues.ContainsKey(PipeIndex) Then Return ""
            Return (PipeValues(PipeIndex).ToString("G6") & " " & Units).Trim
        End Function
    End Class


    ''' <summary>Marks input controls whose value is missing or not valid.</summary>
    Private ReadOnly UndefinedIcons As New ErrorProvider With {.BlinkStyle = ErrorBlinkStyle.NeverBlink}

    ''' <summary>Shows the undefined mark beside Control (on the side Direction points from; Left puts it left) with Message as its tip.</summary>
    Friend Sub ShowControlUndefinedIcon(ByVal Control As Control, ByVal Direction As ArrowDirection, ByVal Reserved As Object, ByVal Message As String)
        UndefinedIcons.SetIconAlignment(Control, If(Direction = ArrowDirection.Left, ErrorIconAlignment.MiddleLeft, ErrorIconAlignment.MiddleRight))
        UndefinedIcons.SetError(Control, If(String.IsNullOrEmpty(Message), "Undefined", Message))
    End Sub

    Friend Sub HideControlUndefinedIcon(ByVal Control As Control)
        UndefinedIcons.SetError(Control, "")
    End Sub

    ''' <summary>True when Control carries no undefined mark.</summary>
    Friend Function ControlDefined(ByVal Control As Control) As Boolean
        Return UndefinedIcons.GetError(Control) = ""
    End Function

    ''' <summary>How the Visual Report colours the pipes.</summary>
    Friend Enum PipeAnimationTypeEnum
        ''' <summary>The parameter's value at the step shown.</summary>
        Absolute
        ''' <summary>The change of the value from step 0.</summary>
        Relative
        ''' <summary>The run's highest value.</summary>
        Maximum
        ''' <summary>The run's lowest value.</summary>
        Minimum
    End Enum

    ''' <summary>The Visual Report's settings: parameter, its units, the colour scale's ends, pipes left out.</summary>
    Friend Class VisualOutputSettings
        Friend AnimateParameter As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStatic
        Friend AnimateParameterUnits As String = "psia"
        Friend AnimateDataType As PipeAnimationTypeEnum = PipeAnimationTypeEnum.Absolute
        Friend AnimateScaleMin As Single
        Friend AnimateScaleMax As Single = 1
        ''' <summary>Numbers of the pipes not coloured.</summary>
        Friend AnimatePipeTagsDisabled As New List(Of Integer)
        ''' <summary>Index of the picture shown behind the report (-1: none).</summary>
        Friend CurrentVRImage As Integer = -1
    End Class

    Friend VisualOutput As New VisualOutputSettings

    ''' <summary>The annotation being made or edited on the Visual Report.</summary>
    Friend GoCurrentAnnotation As AFTView_Annotation
    ''' <summary>The diagram object picked last.</summary>
    Friend SelectedGoObject As Northwoods.Go.GoObject
    ''' <summary>Junctions drawn highlighted while objects are dragged.</summary>
    Friend TempJunctions As New List(Of AFTView_Junction)
    ''' <summary>A workspace layer was made from the Visual Report's settings.</summary>
    Friend ConvertedVRParamLayerCreated As Boolean

    ''' <summary>
    ''' A pixel position as a user coordinate on an axis from UserMin to UserMax that spans
    ''' PixelSpan pixels.
    ''' </summary>
    Friend Function ConvertFromPixelsUserX(ByVal Pixel As Single, ByVal UserMin As Double, ByVal UserMax As Double, ByVal PixelSpan As Integer) As Double
        Return UserMin + Pixel * (UserMax - UserMin) / PixelSpan
    End Function

    Friend Function ConvertFromPixelsUserY(ByVal Pixel As Single, ByVal UserMin As Double, ByVal UserMax As Double, ByVal PixelSpan As Integer) As Double
        Return UserMin + Pixel * (UserMax - UserMin) / PixelSpan
    End Function

    ''' <summary>
    ''' The colour of Value on a scale from ScaleMin (first colour) to ScaleMax (last colour),
    ''' blended between neighbouring colours; values past the ends take the end colours.
    ''' </summary>
    Friend Function SelectColorFromSpectrum(ByVal Colors() As Color, ByVal Value As Single, ByVal ScaleMin As Single, ByVal ScaleMax As Single) As Color
        Dim Fraction As Single = If(ScaleMax = ScaleMin, 0.5F, (Value - ScaleMin) / (ScaleMax - ScaleMin))
        Fraction = Math.Max(0, Math.Min(1, Fraction)) * (Colors.Length - 1)
        Dim Low As Integer = Math.Min(CInt(Math.Floor(Fraction)), Colors.Length - 2)
        Dim T As Single = Fraction - Low
        Dim A As Color = Colors(Low), B As Color = Colors(Low + 1)
        Return Color.FromArgb(CInt(A.R + (CInt(B.R) - A.R) * T), CInt(A.G + (CInt(B.G) - A.G) * T), CInt(A.B + (CInt(B.B) - A.B) * T))
    End Function

    Friend Function Distance(ByVal A As PointF, ByVal B As PointF) As Single
        Return CSng(Math.Sqrt((B.X - A.X) ^ 2 + (B.Y - A.Y) ^ 2))
    End Function

    ''' <summary>The point FromStart along the line from A towards B; a negative FromStart gives the midpoint.</summary>
    Friend Function GetPointOnLine(ByVal A As PointF, ByVal B As PointF, ByVal FromStart As Single) As PointF
        Dim Length As Single = Distance(A, B)
        If FromStart < 0 OrElse Length = 0 Then Return New PointF((A.X + B.X) / 2, (A.Y + B.Y) / 2)
        Return New PointF(A.X + (B.X - A.X) * FromStart / Length, A.Y + (B.Y - A.Y) * FromStart / Length)
    End Function

    ''' <summary>The parameters the Visual Report can colour the pipes by, with the units they are shown in.</summary>
    Friend ReadOnly VisualOutputParameters As (Name As String, Param As transFilePipeEnum, Units As String)() = {
        ("Static Pressure", transFilePipeEnum.transFilePipePressureStatic, "psia"),
        ("Stagnation Pressure", transFilePipeEnum.transFilePipePressureStag, "psia"),
        ("Static Temperature", transFilePipeEnum.transFilePipeTemperature, "deg. F"),
        ("Velocity", transFilePipeEnum.transFilePipeVelocity, "feet/sec"),
        ("Mass Flow Rate", transFilePipeEnum.transFilePipeMassFlow, "lbm/sec")}

    Friend Function GetVisualOutputParameterName(ByVal Param As transFilePipeEnum) As String
        For Each P In VisualOutputParameters
            If P.Param = Param Then Return P.Name
        Next
        Return Param.ToString
    End Function

End Module
