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

End Module
