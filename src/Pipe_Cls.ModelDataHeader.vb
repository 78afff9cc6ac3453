Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports stdole
Imports C1.Win.C1FlexGrid.Classic
Imports DevExpress.XtraEditors.Repository

Partial Friend Class Pipe_Cls

    ''' <summary>
    ''' Builds row 0 of LocalGrid as the header. Column 0 is always "Pipe". After it, each entry of
    ''' mvarMDParameters adds its columns in list order, and a value column comes before its units
    ''' column when it has one. D always holds the index of the last column written. At the end Cols
    ''' is cut to D + 1. With no parameters only the Pipe column remains; with Name and Length, D
    ''' ends at 3 and the grid has four columns. A code that matches no Case adds no column, and a
    ''' code listed twice gets its columns twice. Column positions depend on the list and on
    ''' ShowEquivalentLengths and IsHeatTransferModeled at the time of the call, so data written by
    ''' position has to follow the same list and the same conditions.
    ''' </summary>
    Friend Sub LoadMDHeader(ByRef LocalGrid As C1FlexGridClassic)

        ' iParameter holds the code of the current list entry. Select Case tests it against the
        ' Case clauses from top to bottom and runs only the first clause that matches, so each
        ' entry contributes the columns of exactly one case.
        Dim iParameter As Integer
        ' i is a position in mvarMDParameters, not a column index. One list entry can add anywhere
        ' from zero columns (RouteIndex) to 28 (HT_Geometry with heat transfer modelled), so i and
        ' D drift apart as soon as any entry adds other than one column.
        Dim i As Integer
        ' vName carries the shared prefix of the insulation titles, so all columns of one layer
        ' start with the same text. It is assigned only inside the HT_Geometry case, once per
        ' layer in the modelled branch and once in the other branch.
        Dim vName As String
        ' D starts at 0 for the Pipe column and only ever rises, by exactly one before each header
        ' write. Its value at the end sets the column count. A header written without first
        ' raising D would overwrite the previous title, and every later column would sit one place
        ' to the left.
        Dim D As Integer
        ' row is declared here only for the insulation loop in the HT_Geometry case. After that
        ' loop it holds 6, and nothing reads it afterwards.
        Dim row As Integer

        ' When EXE_Mode is set, any error in this routine is skipped and execution resumes at the
        ' next statement. A failing grid call then leaves that header cell unset and the routine
        ' still finishes, including the trim. Outside EXE_Mode an error goes back to the caller
        ' and the grid keeps whatever was written up to that point.
        If EXE_Mode Then
            ' Once set, this handler covers every statement that follows up to End Sub. A failure
            ' inside one case therefore does not stop the remaining list entries from being
            ' processed or D from advancing.
            On Error Resume Next
        End If

        ' Every member access that starts with a dot below goes to the grid passed in, so Row,
        ' Col, Text, Cols, TopRow and LeftCol all change that grid in place. LocalGrid itself is
        ' never assigned, so the caller's variable still refers to the same grid afterwards.
        With LocalGrid

            'this routine loads the correct heading and
            'adjusts cols and v borders the spreadsheet

            'first heading fixed, pipe #
            D = 0

            ' All header text goes through the current cell: Row stays 0, and each case moves Col
            ' to D before setting Text.
            .Row = 0
            ' D is still 0, so Pipe goes into column 0 whatever that cell held before. The loop
            ' never writes column 0 again because every case raises D before writing, which puts
            ' the first parameter at column 1.
            .Col = D
            .Text = "Pipe"
            ' Across the cases, value columns use RightBottom, units and text columns use
            ' LeftBottom, and Applied, Show and similar columns use CenterBottom. The other
            ' arguments are the same in every call.
            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            ' When mvarNumMDParameters is 0 or less the loop body never runs, and the trim leaves
            ' only the Pipe column.
            For i = 1 To mvarNumMDParameters

                'check if more columns needed
                If D >= .Cols - 4 Then
                    ' Growth happens in steps of 35 once D reaches Cols - 4, checked before each
                    ' parameter. Example: with Cols = 40, D = 35 passes unchanged and D = 36 makes
                    ' Cols 75. The final trim removes whatever was not used, so the step size only
                    ' affects how often the grid is resized.
                    .Cols = .Cols + 35
                    ' Row is set back to 0 after the resize so the .Text writes that follow keep
                    ' going to the header row.
                    .Row = 0
                End If

                ' Entries are read from index 1 to mvarNumMDParameters, and index 0 is never read.
                ' The array must hold at least that many entries.
                iParameter = mvarMDParameters(i)
                ' There is no Case Else, so a parameter code not listed below is passed over
                ' without adding a column or raising an error.
                Select Case iParameter

                    ' Single-column case. Example: if Name is the first entry of the list, its
                    ' title goes into column 1 and D leaves at 1, so the next entry starts writing
                    ' at column 2.
                    Case eMDParameter.Name
                        D = D + 1
                        .Col = D
                        .Text = "Name"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' vbNewLine splits the title over two lines inside one header cell. It does
                    ' not create another column, so D still rises by only one here, as it does for
                    ' every two-line title in this routine.
                    Case eMDParameter.DefinedPipe
                        D = D + 1
                        .Col = D
                        .Text = "Pipe" & vbNewLine & "Defined"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.PressureDuct Or eMDParameter.Valve

                    ' Value-then-units pattern: the right-aligned value column at D + 1, then the
                    ' left-aligned units column at D + 2. Example: entering with D = 5, Length
                    ' goes to column 6, Length Units to column 7, and D leaves at 7.
                    Case eMDParameter.Length
                        D = D + 1
                        .Col = D
                        .Text = "Length"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        ' D must be raised again before the second title. Without this step the
                        ' units title would replace the Length title in the same cell, and every
                        ' following column would shift one place to the left.
                        D = D + 1
                        .Col = D
                        .Text = "Length" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Same two-column pair as Length. The units title abbreviates Diameter as
                    ' Diam., which matters to any code that finds columns by their header text
                    ' rather than by position.
                    Case eMDParameter.HydraulicDiameter
                        D = D + 1
                        .Col = D
                        .Text = "Hydraulic" & vbNewLine & "Diameter"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Hydraulic" & vbNewLine & "Diam. Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' This case adds three columns: a centered Friction Data Set column, then the
                    ' roughness value, then its units. Example: entering with D = 7, they land in
                    ' columns 8, 9 and 10, and D leaves at 10.
                    Case eMDParameter.Roughness
                        D = D + 1
                        .Col = D
                        .Text = "Friction" & vbNewLine & "Data Set"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Roughness"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Roughness" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Losses
                        ' ShowEquivalentLengths switches this parameter between two columns (added
                        ' equivalent length and its units) and a single K column. Every later
                        ' column shifts by one between the two settings.
                        If ShowEquivalentLengths Then
                            ' In the equivalent length layout, both columns are left-aligned,
                            ' including the length value itself. The K layout right-aligns its
                            ' single value column.
                            D = D + 1
                            .Col = D
                            .Text = "Added Equivalent" & vbNewLine & "Length"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                            D = D + 1
                            .Col = D
                            .Text = "Equivalent" & vbNewLine & "Length Units"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else
                            ' Example: entering with D = 10, this branch leaves D at 11, while the
                            ' equivalent length branch leaves it at 12. This is the one-column
                            ' shift the comment above describes.
                            D = D + 1
                            .Col = D
                            .Text = "Losses (K)"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        End If

                    ' The three design factor cases each add one right-aligned column and differ
                    ' only in title. Their order in the grid follows the order of their codes in
                    ' mvarMDParameters, not the order of the Case clauses here. The same holds for
                    ' every case in this Select.
                    Case eMDParameter.DF_Pressure
                        D = D + 1
                        .Col = D
                        .Text = "Design" & vbNewLine & "Factor"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.DF_Losses

                        D = D + 1
                        .Col = D
                        .Text = "Design Factor" & vbNewLine & "For Losses"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' This column is titled Design Factor Heat Transfer, although the code is
                    ' K_Factor. It is a separate column from the Losses (K) column that the Losses
                    ' case writes when ShowEquivalentLengths is off.
                    Case eMDParameter.K_Factor
                        D = D + 1
                        .Col = D
                        .Text = "Design Factor" & vbNewLine & "Heat Transfer"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' RouteIndex is matched here but adds no column, so it leaves D unchanged.
                    Case eMDParameter.RouteIndex

                    ' A single right-aligned column. The percent sign is only part of the title
                    ' text, and nothing in this routine scales any value.
                    Case eMDParameter.ScalingFactor

                        D = D + 1
                        .Col = D
                        .Text = "Scaling" & vbNewLine & "Factor (%)"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Value and units pair built like HydraulicDiameter. When both codes are
                    ' listed, the grid gets four separate columns with distinct titles, and each
                    ' pair stays adjacent.
                    Case eMDParameter.ScaledHyd_Diam


                        D = D + 1
                        .Col = D
                        .Text = "Scaled" & vbNewLine & "Hyd. Diam."
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Scaled Hyd." & vbNewLine & "Diam. Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.NumParallelPipes
                        D = D + 1
                        .Col = D
                        .Text = "Number" & vbNewLine & "Parallel Pipes"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.InitQ_liquid_Vapor
                        D = D + 1
                        .Col = D
                        .Text = "Partially Full" & vbNewLine & "Initially"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The source column stands alone with no units column. The WAVESPEED case
                    ' below adds its own value and units pair, so the two codes together take
                    ' three columns.
                    Case eMDParameter.WaveSpeed_Source
                        D = D + 1
                        .Col = D
                        .Text = "Wavespeed Source"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.WAVESPEED

                        D = D + 1
                        .Col = D
                        .Text = "Wavespeed"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Wavespeed" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Impedance, like InitialFlow after it, follows the value-then-units pattern
                    ' and adds two columns per listed code.
                    Case eMDParameter.Impedance

                        D = D + 1
                        .Col = D
                        .Text = "Impedance"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Impedance" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.InitialFlow
                        D = D + 1
                        .Col = D
                        .Text = "Initial Flow"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Initial Flow" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Single column. The Up,Down note is title text only, and both ends share this
                    ' one cell rather than getting a column each.
                    Case eMDParameter.Junctions
                        D = D + 1
                        .Col = D
                        .Text = "Junctions" & vbNewLine & "(Up,Down)"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Geometry
                        D = D + 1
                        .Col = D
                        .Text = "Geometry"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                    Case eMDParameter.Material
                        D = D + 1
                        .Col = D
                        .Text = "Material"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The Schedule code writes a column titled Size, and Pipetype below writes one
                    ' titled Type. Anything that locates columns by header text has to search for
                    ' these titles, not for the code names.
                    Case eMDParameter.Schedule
                        D = D + 1
                        .Col = D
                        .Text = "Size"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Pipetype
                        D = D + 1
                        .Col = D
                        .Text = "Type"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' TB_Type and TB_Temp_Buried are matched by this Case clause and add no
                    ' column. In Visual Basic a Case clause ends where the next one begins, so the
                    ' Thermal Boundary statements below run only for TB_Style.
                    Case eMDParameter.TB_Type, eMDParameter.TB_Temp_Buried
                    Case eMDParameter.TB_Style

                        D = D + 1
                        .Col = D
                        .Text = "Thermal" & vbNewLine & "Boundary"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Ambient temperature value and its units, two columns. Example: entering with
                    ' D = 15, they land in columns 16 and 17.
                    Case eMDParameter.TB_Temp_Exposed
                        D = D + 1
                        .Col = D
                        .Text = "Ambient Temp."
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Ambient Temp." & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The ambient fluid is shown as text, so it is left-aligned like a units
                    ' column and has no units column of its own.
                    Case eMDParameter.TB_AmbientFluid
                        D = D + 1
                        .Col = D
                        .Text = "Ambient Fluid"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Value and units pair for the ambient fluid velocity. It sits apart from the
                    ' Ambient Fluid column, which only gets its neighbour when both codes are
                    ' listed next to each other.
                    Case eMDParameter.TB_AmbientV
                        D = D + 1
                        .Col = D
                        .Text = "Ambient Fluid" & vbNewLine & "Velocity"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Ambient Fluid" & vbNewLine & "Velocity Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Heat flux or rate value and its units, two columns. The units title has its
                    ' line break after Heat Flux/, so the slash ends the first line.
                    Case eMDParameter.TB_Const_Value
                        D = D + 1
                        .Col = D
                        .Text = "Heat Flux/Rate"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Heat Flux/" & vbNewLine & "Rate Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The heat trace type is one left-aligned column. Flux, power rate and turns
                    ' rate each add a value and units pair, so listing all four heat trace codes
                    ' adds seven columns.
                    Case eMDParameter.TB_HeatTraceType
                        D = D + 1
                        .Col = D
                        .Text = "Heat Trace Type"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.TB_HeatTraceFlux
                        D = D + 1
                        .Col = D
                        .Text = "Heat Trace Flux"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Heat Trace" & vbNewLine & "Flux Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.TB_TracePowerRate
                        D = D + 1
                        .Col = D
                        .Text = "Trace Power" & vbNewLine & "per Length"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Trace Power" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.TB_TraceTurnsRate
                        D = D + 1
                        .Col = D
                        .Text = "Trace Turns" & vbNewLine & "per Length"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Trace Turns" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case 151 ' temperature override: value and units in one cell
                        D = D + 1
                        .Col = D
                        .Text = "Temperature" & vbNewLine & "Override"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The general check at the top of the loop has already run for this entry, so
                    ' one HT_Geometry entry can grow the grid twice. Example: Cols = 40 and D = 39
                    ' gives 39 >= 36, so Cols becomes 75; then 39 >= 75 - 36 = 39, so Cols becomes
                    ' 111.
                    Case eMDParameter.HT_Geometry

                        'check if more columns needed
                        If D >= .Cols - 36 Then
                            ' HT_Geometry can write 28 columns in one case: 10 fixed, 5 for each
                            ' of three insulation layers, and 3 external. That is far more than
                            ' the general margin allows, so it has its own check. It grows by 36
                            ' once D reaches Cols - 36, which keeps D + 28 below Cols. Example:
                            ' Cols = 60 and D = 30 gives 30 >= 24, so Cols becomes 96 and the last
                            ' write lands at column 58. With D = 20 there is no growth and the
                            ' last write is column 48. If this case gains columns, both 36s must
                            ' stay above the new count.
                            .Cols = .Cols + 36
                            .Row = 0
                        End If

                        ' IsHeatTransferModeled chooses between 28 columns and 5 for this one
                        ' parameter. Every column after it shifts by 23 between the two modes.
                        If IsHeatTransferModeled() Then

                            ' Example: entering with D = 12, the Heat Transfer Geometry column is
                            ' 13, the three units columns are 14 to 16, the internal columns are
                            ' 17 to 19, and the pipe wall columns are 20 to 22. These are the 10
                            ' fixed columns.
                            D = D + 1
                            .Col = D
                            .Text = "Heat Transfer" & vbNewLine & "Geometry"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            ' The three units columns sit right after the geometry column and
                            ' apply to the values that follow. The internal, wall and insulation
                            ' values have no units column of their own.
                            D = D + 1
                            .Col = D
                            .Text = "Convection" & vbNewLine & "Units"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Conductivity" & vbNewLine & "Units"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Thickness" & vbNewLine & "Units"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            ' Each heat path in this block starts with a centered Applied column,
                            ' followed by right-aligned numeric columns. The internal and external
                            ' paths end with a convection value, and the wall ends with a
                            ' conductivity.
                            D = D + 1
                            .Col = D
                            .Text = "Internal" & vbNewLine & "Applied"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Internal" & vbNewLine & "Area Ratio"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Internal" & vbNewLine & "Convection Coef."
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            ' The pipe wall columns mirror the internal ones, with conductivity in
                            ' place of a convection coefficient. Their single units column is
                            ' Conductivity Units, written earlier in this branch.
                            D = D + 1
                            .Col = D
                            .Text = "Pipe Wall" & vbNewLine & "Applied"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Pipe Wall" & vbNewLine & "Area Ratio"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "Pipe Wall" & vbNewLine & "Conductivity"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            ' Here row only numbers the insulation layers: 3 to 5 becomes row - 2
                            ' = 1, 2, 3 in the titles. It is never used as a grid row, and all
                            ' writes stay in row 0. Each layer adds five columns, 15 in all.
                            For row = 3 To 5 'HT_Num_Insulations
                                ' Continuing the example from D = 22: layer 1 takes columns 23 to
                                ' 27, layer 2 takes 28 to 32, and layer 3 takes 33 to 37.
                                vName = "Insulation #" & ToSTR(row - 2)
                                ' Within a layer the order is Applied, Insulation Type, Area
                                ' Ratio, Thickness, Conductivity. A layer's thickness is always
                                ' the fourth of its five columns, and its conductivity the fifth.
                                D = D + 1
                                .Col = D
                                .Text = vName & vbNewLine & "Applied"
                                CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                                D = D + 1
                                .Col = D
                                .Text = vName & vbNewLine & "Insulation Type"
                                CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                                D = D + 1
                                .Col = D
                                .Text = vName & vbNewLine & "Area Ratio"
                                CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                                D = D + 1
                                .Col = D
                                .Text = vName & vbNewLine & "Thickness"
                                CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                                D = D + 1
                                .Col = D
                                .Text = vName & vbNewLine & "Conductivity"
                                CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            Next row

                            ' The external columns come after the 10 fixed columns and the 15
                            ' insulation columns, at offsets 26 to 28 from the column before this
                            ' block.
                            D = D + 1
                            ' In the running example the external columns are 38, 39 and 40, so D
                            ' leaves this branch at 40, which is 12 + 28.
                            .Col = D
                            .Text = "External" & vbNewLine & "Applied"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "External" & vbNewLine & "Area Ratio"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = "External" & vbNewLine & "Convection"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else
                            ' Example for this branch: entering with D = 12, Thickness Units is
                            ' column 13 and the Insulation #1 columns are 14 to 17. D leaves at
                            ' 17, which is 23 less than the 40 of the modelled branch.
                            D = D + 1
                            .Col = D
                            .Text = "Thickness" & vbNewLine & "Units"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            ' Without heat transfer modelling only the first insulation layer
                            ' appears, as four columns after a shared Thickness Units column. One
                            ' of them is Data Source, which the modelled branch does not have, and
                            ' this branch has no Area Ratio or Conductivity for the layer. Code
                            ' reading these columns has to tell the two layouts apart.
                            vName = "Insulation #1"
                            ' vName is a fixed title here rather than one built from row, so the
                            ' loop counter plays no part in this branch and only the first layer
                            ' appears.
                            D = D + 1
                            .Col = D
                            .Text = vName & vbNewLine & "Applied"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = vName & vbNewLine & "Insulation Type"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = vName & vbNewLine & "Thickness"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                            D = D + 1
                            .Col = D
                            .Text = vName & vbNewLine & "Data Source"
                            CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        End If

                    ' This parameter adds four columns: soil conductivity and buried depth, each
                    ' followed by its units.
                    Case eMDParameter.HT_SoilConductivity
                        ' This case adds four columns, the most of any case other than
                        ' HT_Geometry. The general margin at the top of the loop covers it: with D
                        ' = Cols - 5 there is no growth, and the last write lands at Cols - 1.
                        D = D + 1
                        .Col = D
                        .Text = "Soil" & vbNewLine & "Conductivity"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Soil" & vbNewLine & "Conductivity Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Buried Pipe" & vbNewLine & "Depth"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Buried Pipe" & vbNewLine & "Depth Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The viscosity model is a text column and is left-aligned. VISCOSITY_DATA
                    ' below is right-aligned. Neither has a units column, unlike the Viscosity
                    ' code further down, which adds a value and units pair.
                    Case eMDParameter.VISCOSITY_MODEL

                        D = D + 1
                        .Col = D
                        .Text = "Viscosity" & vbNewLine & "Model"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.VISCOSITY_DATA

                        D = D + 1
                        .Col = D
                        .Text = "Viscosity" & vbNewLine & "Data"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Single right-aligned column. The fluid itself has no units column, while the
                    ' initial pressure and temperature cases that follow each add a pair.
                    Case eMDParameter.Fluid
                        D = D + 1
                        .Col = D
                        .Text = "Fluid"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The titles say only Pressure and Temperature. Among all the headers here,
                    ' these two exact texts appear only in the Init_P and Init_T cases, so a
                    ' search by title finds a single column for each.
                    Case eMDParameter.Init_P
                        D = D + 1
                        .Col = D
                        .Text = "Pressure"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Pressure" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Init_T
                        D = D + 1
                        .Col = D
                        .Text = "Temperature"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Temperature" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Density, Viscosity, Bulk_Modulus and Vapor_Pressure each add a value and
                    ' units pair. Listing all four adds eight columns, in whatever order their
                    ' codes appear in the list.
                    Case eMDParameter.Density
                        D = D + 1
                        .Col = D
                        .Text = "Density"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Density" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Viscosity
                        D = D + 1
                        .Col = D
                        .Text = "Viscosity"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Viscosity" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Bulk_Modulus
                        D = D + 1
                        .Col = D
                        .Text = "Bulk Modulus"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Bulk Modulus" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Vapor_Pressure
                        D = D + 1
                        .Col = D
                        .Text = "Vapor Pressure"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Vapor Pressure" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' This wall thickness pair is separate from the insulation Thickness columns
                    ' of HT_Geometry. Both can appear in one grid, under different titles.
                    Case eMDParameter.ELASTIC_Wall_Thickness
                        D = D + 1
                        .Col = D
                        .Text = "Wall Thickness"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Wall Thickness" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Together with the wall thickness pair above and the Poisson ratio column
                    ' below, the elastic codes add at most five columns. The ratio is the only one
                    ' of them without a units column.
                    Case eMDParameter.ELASTIC_ModulusOfElasticity
                        D = D + 1
                        .Col = D
                        .Text = "Mod. of Elasticity"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Mod. of Elasticity" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.ELASTIC_PoissonsRatio
                        D = D + 1
                        .Col = D
                        .Text = "Poisson Ratio"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Restraint constant and restraint type are separate codes with one
                    ' right-aligned column each, so either can be listed without the other.
                    Case eMDParameter.RestraintConstant
                        D = D + 1
                        .Col = D
                        .Text = "Restraint" & vbNewLine & "Constant"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.RestraintType
                        D = D + 1
                        .Col = D
                        .Text = "Restraint" & vbNewLine & "Type"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Value and units pair for the rock or soil rigidity modulus. The units title
                    ' repeats the full value title on its first line.
                    Case eMDParameter.BuriedRockBulkModulus_FoundationModulus_kv
                        D = D + 1
                        .Col = D
                        .Text = "Mod. of Rock/Soil Rigidity"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Mod. of Rock/Soil Rigidity" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                    ' A single column with no units, unlike the WAVESPEED case, which writes its
                    ' own value and units pair.
                    Case eMDParameter.AWWA_Wavespeed_Increase
                        D = D + 1
                        .Col = D
                        .Text = "Wavespeed" & vbNewLine & "Increase"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Each of the outer and inner pipe cases adds a value and units pair. The
                    ' outer case titles its columns ID and the inner case titles its columns OD.
                    Case eMDParameter.Geometry_OuterPipeDiameter
                        D = D + 1
                        .Col = D
                        .Text = "Outer Pipe ID"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Outer Pipe ID" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Case eMDParameter.Geometry_InnerPipeDiameter
                        D = D + 1
                        .Col = D
                        .Text = "Inner Pipe OD"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Inner Pipe OD" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Duct width, duct height, flow area and wetted perimeter each add a value and
                    ' units pair, so listing all four adds eight columns.
                    Case eMDParameter.Geometry_DuctWidth
                        D = D + 1
                        .Col = D
                        .Text = "Duct Width"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Duct Width" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Geometry_DuctHeight
                        D = D + 1
                        .Col = D
                        .Text = "Duct Height"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Duct Height" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Case eMDParameter.Geometry_FlowArea
                        D = D + 1
                        .Col = D
                        .Text = "Flow Area"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Flow Area" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.Geometry_WettedPerimeter
                        D = D + 1
                        .Col = D
                        .Text = "Wetted Perim."
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Wetted Perim." & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Coil diameter value and units, two columns. It follows the same pattern as
                    ' the other geometry pairs above.
                    Case eMDParameter.HelicalCoilDiameter
                        D = D + 1
                        .Col = D
                        .Text = "Coil Diameter"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Coil Diameter" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                    Case eMDParameter.SpecialCondition
                        D = D + 1
                        .Col = D
                        .Text = "Special" & vbNewLine & "Condition"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' This case adds three columns: value, units, then a centered location column.
                    ' Example: entering with D = 30, they land in columns 31, 32 and 33, and D
                    ' leaves at 33.
                    Case eMDParameter.StagnantPressure
                        D = D + 1
                        .Col = D
                        .Text = "Stagnant Pressure"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        D = D + 1
                        .Col = D
                        .Text = "Stagnant Pressure" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                        ' The location column comes after the units column, so the value stays
                        ' directly beside its units, as in the two-column cases.
                        D = D + 1
                        .Col = D
                        .Text = "Stagnant Pressure" & vbNewLine & "Location"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.DesignAlerts
                        D = D + 1
                        .Col = D
                        .Text = "Design" & vbNewLine & "Alerts"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Although the code is PipeIndex, this case adds one centered column whose
                    ' title lists four items. It is still a single column.
                    Case eMDParameter.PipeIndex
                        D = D + 1
                        .Col = D
                        .Text = "Show" & vbNewLine & "Number/Name/Size/Schedule"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Case Is = compares by equality, just as the plain Case clauses around it do,
                    ' so this entry is matched like the rest.
                    Case Is = eMDParameter.ShowComponentsOnWorkspace

                        D = D + 1
                        .Col = D
                        .Text = "Show On" & vbNewLine & "Workspace"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.ShowComponentsInOutput

                        D = D + 1
                        .Col = D
                        .Text = "Show In" & vbNewLine & "Output"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Single column, like the two Show cases before it. Unlike those, this one
                    ' uses LeftBottom alignment.
                    Case eMDParameter.ShowComponentsInVisualReport

                        D = D + 1
                        .Col = D
                        .Text = "Show On" & vbNewLine & "Visual Report"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' SizingLevel, CommonSizeGroup, CandidatesSet, DesignRequirements,
                    ' ZeroCostIfInitialSize and CostLibraryUsed each add exactly one column, and
                    ' none of them has a units column.
                    Case eMDParameter.SizingLevel
                        D = D + 1
                        .Col = D
                        .Text = "Sizing" & vbNewLine & "Level"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.CommonSizeGroup
                        D = D + 1
                        .Col = D
                        .Text = "Common Size Group"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.CandidatesSet
                        D = D + 1
                        .Col = D
                        .Text = "Candidate Set"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.DesignRequirements
                        D = D + 1
                        .Col = D
                        .Text = "Design" & vbNewLine & "Requirements"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.ZeroCostIfInitialSize

                        D = D + 1
                        .Col = D
                        .Text = "Zero Cost" & vbNewLine & "If Initial"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.CostLibraryUsed
                        D = D + 1
                        .Col = D
                        .Text = "Cost Libraries" & vbNewLine & "Used"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' The four cost multiplier codes each add one left-aligned column whose second
                    ' title line is Cost Multiplier. Listing all four adds four columns.
                    Case eMDParameter.CostM_Material
                        D = D + 1
                        .Col = D
                        .Text = "Material" & vbNewLine & "Cost Multiplier"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Case eMDParameter.CostM_Install

                        D = D + 1
                        .Col = D
                        .Text = "Installation" & vbNewLine & "Cost Multiplier"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Case eMDParameter.CostM_Maintain
                        D = D + 1
                        .Col = D
                        .Text = "Maintenance" & vbNewLine & "Cost Multiplier"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Case eMDParameter.CostM_Fittings

                        D = D + 1
                        .Col = D
                        .Text = "Fittings & Losses" & vbNewLine & "Cost Multiplier"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' Service start and service end are separate codes with one column each, so
                    ' either can be listed without the other.
                    Case eMDParameter.ServiceStart
                        D = D + 1
                        .Col = D
                        .Text = "Service" & vbNewLine & "Start"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    Case eMDParameter.ServiceEnd
                        D = D + 1
                        .Col = D
                        .Text = "Service" & vbNewLine & "End"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    ' A single column holding a count, so there is no units column.
                    Case eMDParameter.Num_Intermediate_Elevations
                        D = D + 1
                        .Col = D
                        .Text = "Number of" & vbNewLine & "Int. Elevations"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    ' Listing this code only adds one column. Within this routine the Losses
                    ' layout depends solely on the ShowEquivalentLengths value read in that case,
                    ' not on whether this entry is present.
                    Case eMDParameter.Show_Equivalent_Lengths

                        D = D + 1
                        .Col = D
                        .Text = "Show Equiv." & vbNewLine & "Lengths"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                    ' This column is separate from the Equivalent Length Units column that the
                    ' Losses case writes when ShowEquivalentLengths is set. With both present, the
                    ' grid has two units columns with similar titles.
                    Case eMDParameter.Equivalent_Length_Units

                        D = D + 1
                        .Col = D
                        .Text = "Equiv. Length" & vbNewLine & "Units"
                        CommonControls.SetGridColAlignment(LocalGrid, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, D, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                End Select

            Next i

            'Trim Spreadsheet
            .Cols = D + 1

            ' Cols was cut to D + 1 just above. The current cell and scroll position go back to
            ' the top-left so the grid is not left on a column the trim removed.
            .Row = 0
            ' Example: if growth raised Cols to 75 and the last header went into column 40, the
            ' trim leaves 41 columns numbered 0 to 40. Column 0 always survives because D never
            ' drops below 0, so Cols is at least 1.
            .Col = 0
            .TopRow = 0
            .LeftCol = 0

        End With

    End Sub

End Class
