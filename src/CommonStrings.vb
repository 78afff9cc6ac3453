Module CommonStrings

    ' Row labels of the analysis-setup summary.
    Friend Const PARAMTEXT_SimulationMode As String = "Simulation Mode"
    Friend Const PARAMTEXT_UseSettlingCriteria As String = "Use Settling Criteria"
    Friend Const PARAMTEXT_SteadyTolerance As String = "Steady Tolerance"
    Friend Const PARAMTEXT_MaximumSettlingIterations As String = "Maximum Settling Iterations"
    Friend Const PARAMTEXT_NumberofSettlingSteps As String = "Number of Settling Steps"
    Friend Const PARAMTEXT_successiveblocksneeded As String = "Successive Blocks Needed"
    Friend Const PARAMTEXT_steadytosettledwarntolerance As String = "Steady to Settled Warning Tolerance"
    Friend Const PARAMTEXT_haltonexcessivesteadytosettledchanges As String = "Halt on Excessive Steady to Settled Changes"
    Friend Const PARAMTEXT_MinSectionsInShortestPipe As String = "Minimum Sections in Shortest Pipe"
    Friend Const PARAMTEXT_EstimatedMaxFluidTemperature As String = "Estimated Maximum Fluid Temperature"
    Friend Const PARAMTEXT_SimulationResolutionEstMaxMach As String = "Estimated Maximum Mach Number"
    Friend Const PARAMTEXT_AUTO_SECTIONING As String = "Automatic Sectioning"
    Friend Const PARAMTEXT_AdvancedParamsGeneral As String = "Advanced Parameters"
    Friend Const PARAMTEXT_AdvancedParamsInternalIteration As String = "Internal Solution Parameters"
    Friend Const PARAMTEXT_OutputResolution As String = "Output Resolution"
    Friend Const PARAMTEXT_RadialNodesPerLayer As String = "Radial Nodes per Layer"
    Friend Const PARAMTEXT_ConsiderAxialHeatTransfer As String = "Consider Axial Heat Transfer"

    ''' <summary>The text to the right of zero-based position StartPos (all of it for 0, "" past the end).</summary>
    Friend Function RightX(ByVal Text As String, ByVal StartPos As Integer) As String
        If Text Is Nothing OrElse StartPos >= Text.Length Then Return ""
        Return Text.Substring(Math.Max(StartPos, 0))
    End Function

    ''' <summary>Upper case that does not depend on the user's culture.</summary>
    Friend Function ToUpperAFT(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Return Text.ToUpperInvariant
    End Function

    ''' <summary>The file name of FullPath without folder and extension; "" means the open model.</summary>
    Friend Function FileNameWithoutExtension(ByVal FullPath As String) As String
        If String.IsNullOrEmpty(FullPath) Then Return ProjectName
        Return IO.Path.GetFileNameWithoutExtension(FullPath)
    End Function

    ''' <summary>Stands for a comma inside a text field of a comma-separated model-file record.</summary>
    Private Const FluidCommaMarker As String = "%2C"

    ''' <summary>A number or other value as text in the user's culture (an enum gives its number), trimmed.</summary>
    Friend Function ToSTR(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        If TypeOf Value Is [Enum] Then Return Convert.ToInt64(Value).ToString(Globalization.CultureInfo.InvariantCulture)
        Return CStr(Value).Trim
    End Function

    ''' <summary>True when a unit string is given: not empty, not blank and not "None".</summary>
    Friend Function UnitsExist(ByVal Units As String) As Boolean
        If String.IsNullOrWhiteSpace(Units) Then Return False
        Return Not String.Equals(Units.Trim, "None", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>True for Nothing, "" or a text of blanks only.</summary>
    Friend Function EmptyString(ByVal Text As String) As Boolean
        Return String.IsNullOrWhiteSpace(Text)
    End Function

    ''' <summary>
    ''' Makes a text safe for one field of a comma-separated record: each comma becomes Replacement,
    ''' or, when Replacement is "", the comma marker that AddFluidComma turns back into a comma.
    ''' </summary>
    Friend Function RemoveFluidComma(ByVal Text As String, ByVal Replacement As String, ByVal TrimText As Boolean) As String
        If Text Is Nothing Then Return ""
        If TrimText Then Text = Text.Trim
        Return Text.Replace(",", If(String.IsNullOrEmpty(Replacement), FluidCommaMarker, Replacement))
    End Function

    ''' <summary>Reverses RemoveFluidComma: each comma marker becomes a comma again.</summary>
    Friend Function AddFluidComma(ByVal Text As String, ByVal TrimText As Boolean) As String
        If Text Is Nothing Then Return ""
        If TrimText Then Text = Text.Trim
        Return Text.Replace(FluidCommaMarker, ",")
    End Function

    ''' <summary>Replaces every occurrence of Find in Text by ReplaceWith; IgnoreCase matches letters in any case.</summary>
    Friend Function ReplaceStringWithString(ByVal Text As String, ByVal Find As String, ByVal ReplaceWith As String, ByVal IgnoreCase As Boolean) As String
        If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(Find) Then Return If(Text, "")
        If ReplaceWith Is Nothing Then ReplaceWith = ""
        Dim Comparison As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Dim Result As New Text.StringBuilder
        Dim Start As Integer = 0
        Dim Found As Integer = Text.IndexOf(Find, Comparison)
        Do While Found >= 0
            Result.Append(Text, Start, Found - Start).Append(ReplaceWith)
            Start = Found + Find.Length
            Found = Text.IndexOf(Find, Start, Comparison)
        Loop
        Return Result.Append(Text, Start, Text.Length - Start).ToString
    End Function

    ''' <summary>
    ''' A name fit for one field of a comma-separated model-file record: commas, double quotes, tabs
    ''' and line breaks are removed, and so is every character of RemoveAlso (a String, a Char array
    ''' or Nothing). The result is trimmed.
    ''' </summary>
    Friend Function Clean_String(ByVal Text As String, ByVal RemoveAlso As Object) As String
        If Text Is Nothing Then Return ""
        Dim Unwanted As String = "," & ChrW(34) & vbTab & vbCr & vbLf
        If TypeOf RemoveAlso Is String Then
            Unwanted &= CStr(RemoveAlso)
        ElseIf TypeOf RemoveAlso Is Char() Then
            Unwanted &= New String(CType(RemoveAlso, Char()))
        End If
        Dim Result As New Text.StringBuilder(Text.Length)
        For Each Ch As Char In Text
            If Unwanted.IndexOf(Ch) < 0 Then Result.Append(Ch)
        Next
        Return Result.ToString.Trim
    End Function

    ''' <summary>
    ''' Notes without line breaks (nor characters of TrimAlso) at the start and the end; inner line
    ''' breaks stay. TrimBlanks also takes blanks and tabs off both ends.
    ''' </summary>
    Friend Function RemoveNotesCRLF(ByVal Notes As String, ByVal TrimAlso As String, ByVal TrimBlanks As Boolean) As String
        If Notes Is Nothing Then Return ""
        Dim TrimChars As String = vbCr & vbLf & If(TrimAlso, "") & If(TrimBlanks, " " & vbTab, "")
        Return Notes.Trim(TrimChars.ToCharArray)
    End Function

    ''' <summary>The global-edit combo choice whose text is Text (the inverse of GetGEPipeGridComboListText), -1 for none.</summary>
    Friend Function GetGEPipeGridComboListEnum(ByVal Text As String) As Integer
        For Choice As Integer = 0 To 14
            If GetGEPipeGridComboListText(Choice) = Text Then Return Choice
        Next
        Return -1
    End Function


    ''' <summary>Text in parentheses; with LeadingSpace a space goes in front.</summary>
    Friend Function AddParen(ByVal Text As String, ByVal LeadingSpace As Boolean) As String
        Return If(LeadingSpace, " (", "(") & Text & ")"
    End Function

End Module
