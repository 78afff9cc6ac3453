' Works out which pipe-list properties in the editing grid depend on an edited property, and which
' grid rows hold them. GetPipePropertiesDependentOnPipeProperty follows a fixed chain in which
' each property names the next, and collects every link into the caller's list.
' GetGridRowsOfDependentPipeProperties then matches that list against each row's RowData. HT
' resistance rows are matched by position instead, using the code 10000 plus their offset from the
' first such row.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.VBMath
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Math
Imports DevExpress.XtraEditors
Imports System.Linq
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb

Partial Friend Class Pipe_Cls

	''' <summary>
	''' Returns the row indices whose properties depend on pipeProperty, either directly or further
	''' down the chain.
	''' </summary>
	Public Function GetGridRowsOfDependentPipeProperties(ByVal GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal pipeProperty As Integer) As List(Of Integer)
		Dim r, firstHTResistanceRow As Integer
		Dim gridRows As List(Of Integer) = New List(Of Integer)
		Dim dependentPipeProperties As List(Of Integer) = New List(Of Integer)
		
		GetPipePropertiesDependentOnPipeProperty(GEGrid, pipeProperty, dependentPipeProperties)
		
		' Row 0 is skipped, so no data row has index 0 and a firstHTResistanceRow of 0 means no HT
		' resistance row has been seen yet.
		For r = 1 To GEGrid.Rows - 1
			If dependentPipeProperties.Contains(GEGrid.RowData(r)) Then
				gridRows.Add(r)
			ElseIf GEGrid.RowData(r) = pipelistItems.pipelistHTResistance Then
				If firstHTResistanceRow = 0 Then
					firstHTResistanceRow = r
				End If
				
				' Example: if the first HT resistance row is 12, then row 14 gives 14 - 12 + 10000
				' = 10002, so that row is added only when code 10002 is in the dependent list.
				If dependentPipeProperties.Contains(r - firstHTResistanceRow + 10000) Then
					gridRows.Add(r)
				End If
			End If
		Next 
		
		GetGridRowsOfDependentPipeProperties = gridRows
	End Function
		''' <summary>
		''' Appends the direct dependent of pipeProperty, then recurses on it, so the list follows
		''' the chain in order. The chain stops when a property has no Case and propAdd stays 0.
		''' Entries are appended without any duplicate check.
		''' </summary>
		Friend Sub GetPipePropertiesDependentOnPipeProperty(ByVal GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal pipeProperty As Integer, ByRef dependentPipeProperties As List(Of Integer))
		Dim propAdd As Integer
			
		Select Case pipeProperty
            Case pipelistItems.pipelistLength                   'Length
                propAdd = pipelistItems.pipelistElevationGain
			
            Case pipelistItems.pipelistElevationGain            'Elevation Gain
                propAdd = pipelistItems.pipelistAbsolutePipeRoughness
			
            Case pipelistItems.pipelistAbsolutePipeRoughness    'Absolute Pipe Roughness
                Dim appNum As String
                appNum = ""
                Dim currentApp = GetAppNumber(appNum)
                ' Application number 9 sends roughness edits to compressive strength instead of
                ' nominal diameter.
                If (currentApp = 9) Then
                    propAdd = pipelistItems.pipelistCompressiveStrength
                Else
                    propAdd = pipelistItems.pipelistNominalPipeDiameter
                End If
				
            Case pipelistItems.pipelistNominalPipeDiameter       'Nominal Pipe Diameter
                propAdd = pipelistItems.pipelistPipeInnerDiameter
				
            Case pipelistItems.pipelistPipeInnerDiameter        'Pipe Inner Diameter
                propAdd = pipelistItems.pipelistInternalVolume
			
            Case pipelistItems.pipelistInternalVolume        'Internal Volume
                propAdd = pipelistItems.pipelistPipeElongationDueToIntPressure_incrementalPiping
			
            Case pipelistItems.pipelistPipeElongationDueToIntPressure_incrementalPiping 'Pipe Elongation Due to Int Pressure (incremental pip)
                propAdd = pipelistItems.pipelistThermalExpansionCoefficient
			
            Case pipelistItems.pipelistThermalExpansionCoefficient 'Thermal Expansion Coefficent (Taps)
                propAdd = pipelistItems.pipelistThermalConductivityTapPipe
			
            Case pipelistItems.pipelistThermalConductivityTapPipe 'Thermal Conductivity (Taps)
                propAdd = pipelistItems.pipelistInternalTemperatureTransmitterLocation
			
            Case pipelistItems.pipelistInternalTemperatureTransmitterLocation    'Ambient Air Temperature Transmitter Location
                propAdd = pipelistItems.pipelistTransmitTemperatureRecord
			
            Case pipelistItems.pipelistTransmitTemperatureRecord
                propAdd = 67
			
            Case pipelistItems.pipelistCompressiveStrength                       'Compressive Strength
                propAdd = pipelistItems.pipelistWallThickness
			
            Case pipelistItems.pipelistWallThickness
                propAdd = 132
			
            ' These codes lead to 10005, the positional code of the HT resistance row five rows
            ' after the first, and 10005's own Case then leads to 25.
            Case 26, 141, 142, 143
                propAdd = 10005
			
            Case 21, 24, 27, 70, 144, 10001, 10002, 10003, 10004, 10005
                propAdd = 25
        End Select
			
        ' Zero is the default and means there is no further dependent.
        If (propAdd <> 0) Then
            dependentPipeProperties.Add(propAdd)
            GetPipePropertiesDependentOnPipeProperty(GEGrid, propAdd, dependentPipeProperties)
        End If
	End Sub
		
	''' <summary>
	''' Any InitialFlowType other than 0, 1 or 2 leaves the result at its default of 0.
	''' </summary>
	Private Function GetInitialFlowUnitFamily() As Integer
        If (InitialFlowType = 0) Then
            GetInitialFlowUnitFamily = 4
        ElseIf (InitialFlowType = 1) Then
            GetInitialFlowUnitFamily = 5
        ElseIf (InitialFlowType = 2) Then
            GetInitialFlowUnitFamily = 3
        End If
	End Function

	''' <summary>
	''' Only type 1 gives family 6, and every other type, including 0, gives 0.
	''' </summary>
	Private Function GetReferencePressureUnitFamily() As Integer
        If (ReferencePressureType = 1) Then
            GetReferencePressureUnitFamily = 6
        Else
            GetReferencePressureUnitFamily = 0
        End If
	End Function
End Class
