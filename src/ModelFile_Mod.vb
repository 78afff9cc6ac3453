Imports System.IO
Imports System.Reflection

''' <summary>A model file line that cannot be read; the message names the line and its section.</summary>
Friend Class ModelFileException
    Inherits Exception

    Friend Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class

''' <summary>
''' The model file: one text file with a section per kind of data. "[SYSTEM]", "[TRANSIENT]",
''' "[SECTIONING]" and "[PFA]" hold Name=Value lines of ComponentData.SystemData (fluid constants
''' as ProjectFluid(1).Name=Value), TransientControl, SectioningData and PFAParameters; "[SOLVER]"
''' the GasTranSettings dictionary; "[PIPES]", "[JUNCTIONS]", "[DESIGNALERTS]" and "[FORCESETS]"
''' one comma-separated record per line (Pipe_Cls.BuildData, JunctionCommon.BuildData,
''' DesignAlertGroup.BuildData, and ID, name, applied, from pipe and length, to pipe and length,
''' length units); "[PIPERESULTS]" and "[PIPECOSTS]" each pipe's steady-result and cost archives
''' (Pipe_Cls.ArchiveOutput, ArchiveCostOutput), read back into the pipe the record's first field
''' numbers; "[MATERIALS]" one record per pipe material or insulation of the model (see
''' ReadMaterial), which replaces the properties of the library entry of that name or is added to
''' the library. Numbers are written with a period for the decimal point.
''' </summary>
Module ModelFile_Mod

    Friend Const ModelFileExtension As String = ".xstm"
    Friend Const ModelFileFilter As String = "Model files (*.xstm)|*.xstm|All files (*.*)|*.*"

    ''' <summary>Full path of the open model's file; "" while the model has never been saved.</summary>
    Friend ModelFilePath As String = ""

    Private ReadOnly SectionNames() As String = {"[SYSTEM]", "[TRANSIENT]", "[SECTIONING]", "[SOLVER]", "[PFA]", "[PIPES]", "[JUNCTIONS]", "[DESIGNALERTS]", "[FORCESETS]", "[PIPERESULTS]", "[PIPECOSTS]", "[MATERIALS]"}

    Private Const AllFields As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>A model read from a file, held apart until the whole file has been read.</summary>
    Private Class ModelData
        Friend Pipes As New List(Of Pipe_Cls) From {Nothing}
        Friend Jcts As New List(Of JunctionCommon) From {Nothing}
        Friend System As New ComponentData.SystemProperties
        Friend Transient As Object = New ComponentData.TransientControlStyle
        Friend Sectioning As Object = New ComponentData.SectioningProperties
        Friend PFA As Object = New ComponentData.PFAParamsStruct
        Friend Settings As New SolverGasTranSettings
        Friend AlertMgr As New DesignAlertMgr_Cls
        Friend ForceSets As New ForceSetManager_Cls
        Friend PipeMaterials As List(Of ComponentData.PipeMaterial) = ComponentData.BuildPipeMaterialLibrary()
        Friend Insulations As List(Of ComponentData.MaterialPropertyData) = ComponentData.BuildInsulationLibrary()
    End Class

#Region "Save"

    ''' <summary>Writes the open model to FilePath, which becomes the model's file.</summary>
    Friend Sub SaveModelFile(ByVal FilePath As String)
        Dim Text As New Text.StringBuilder
        Text.AppendLine("[SYSTEM]")
        WriteSettings(Text, "", ComponentData.SystemData)
        Text.AppendLine("[TRANSIENT]")
        WriteSettings(Text, "", ComponentData.TransientControl)
        Text.AppendLine("[SECTIONING]")
        WriteSettings(Text, "", ComponentData.SectioningData)
        Text.AppendLine("[SOLVER]")
        For Each Setting As KeyValuePair(Of String, String) In ComponentData.GasTranSettings.CreateDictionary()
            Text.AppendLine(Setting.Key & "=" & Setting.Value)
        Next
        Text.AppendLine("[PFA]")
        WriteSettings(Text, "", ComponentData.PFAParameters)
        Text.AppendLine("[PIPES]")
        For i As Integer = 1 To MaxPipeIndex
            Text.AppendLine(PipeObj(i).BuildData())
        Next
        Text.AppendLine("[JUNCTIONS]")
        For i As Integer = 1 To MaxJctIndex
            Text.AppendLine(JctObj(i).BuildData())
        Next
        Text.AppendLine("[DESIGNALERTS]")
        For i As Integer = 1 To ComponentData.DesignAlertMgr.NumDesignAlertSets
            Text.AppendLine(ComponentData.DesignAlertMgr.DesignAlertSet(i).BuildData())
        Next
        Text.AppendLine("[FORCESETS]")
        For i As Integer = 1 To ForceSetManager.NumberofForceSets
            Dim Record As New Text.StringBuilder
            With ForceSetManager(i)
                AddFields(Record, .ForceSetID, .Name, .Apply, .FromPipeTag, .FromPipeLength, .ToPipeTag, .ToPipeLength, ForceSetManager.ForceSetLengthUnits)
            End With
            Text.AppendLine(Record.ToString)
        Next
        Text.AppendLine("[PIPERESULTS]")
        For i As Integer = 1 To MaxPipeIndex
            Text.AppendLine(PipeObj(i).ArchiveOutput())
        Next
        Text.AppendLine("[PIPECOSTS]")
        For i As Integer = 1 To MaxPipeIndex
            Text.AppendLine(PipeObj(i).ArchiveCostOutput())
        Next
        Text.AppendLine("[MATERIALS]")
        For Each Material As ComponentData.MaterialPropertyData In ComponentData.PipeMaterialList.Skip(1).Cast(Of ComponentData.MaterialPropertyData).Concat(ComponentData.CustomInsulationObj.Skip(1))
            If Material.FromModelFile Then Text.AppendLine(BuildMaterial(Material))
        Next
        File.WriteAllText(FilePath, Text.ToString)
        SetModelFile(FilePath)
    End Sub

    ''' <summary>
    ''' Name=Value lines of every field of Source (a structure or class): numbers, flags, texts and
    ''' enum codes as model-file fields, number arrays joined by ";", data tables as records, and
    ''' arrays of objects element by element (1-based) under the prefix Name(i).
    ''' </summary>
    Private Sub WriteSettings(ByVal Text As Text.StringBuilder, ByVal Prefix As String, ByVal Source As Object)
        For Each F As FieldInfo In Source.GetType().GetFields(AllFields)
            Dim Value As Object = F.GetValue(Source)
            If F.FieldType.IsArray AndAlso Not F.FieldType.GetElementType().IsValueType Then
                If Value Is Nothing Then Continue For
                Dim Items As Array = CType(Value, Array)
                For i As Integer = 1 To Items.GetUpperBound(0)
                    If Items.GetValue(i) IsNot Nothing Then WriteSettings(Text, Prefix & F.Name & "(" & i & ").", Items.GetValue(i))
                Next
            Else
                Text.AppendLine(Prefix & F.Name & "=" & SettingText(Value))
            End If
        Next
    End Sub

    Private Function SettingText(ByVal Value As Object) As String
        If TypeOf Value Is Array Then
            Dim Parts As New List(Of String)
            For Each Item As Object In CType(Value, Array)
                Parts.Add(FieldText(Item))
            Next
            Return String.Join(";", Parts)
        ElseIf TypeOf Value Is RawDataSet Then
            ' A start field is put in front and taken off again, so an empty first field (no X units) keeps its place.
            Dim Record As New Text.StringBuilder("0")
            AddRawDataSet(Record, CType(Value, RawDataSet))
            Return Record.ToString.Substring(2)
        ElseIf TypeOf Value Is ViscosityModel Then
            Return CType(Value, ViscosityModel).BuildData()
        ElseIf TypeOf Value Is String Then
            Return CStr(Value)
        End If
        Return FieldText(Value)
    End Function

#End Region

#Region "Open"

    ''' <summary>
    ''' Reads the model in FilePath and makes it the open model. The whole file is read into new
    ''' objects first; a line that cannot be read throws a ModelFileException naming the line,
    ''' and the model that was open stays as it was.
    ''' </summary>
    Friend Sub OpenModelFile(ByVal FilePath As String)
        Dim Lines() As String = File.ReadAllLines(FilePath)
        Dim Model As New ModelData
        Dim Section As String = ""
        For n As Integer = 0 To Lines.Length - 1
            Dim Line As String = Lines(n)
            If Line.Trim = "" Then Continue For
            Try
                If Line.Trim.StartsWith("[") AndAlso Line.Trim.EndsWith("]") Then
                    If Array.IndexOf(SectionNames, Line.Trim.ToUpperInvariant) < 0 Then Throw New ModelFileException("there is no section " & Line.Trim)
                    Section = Line.Trim.ToUpperInvariant
                Else
                    ReadLine(Model, Section, Line)
                End If
            Catch ex As Exception
                Throw New ModelFileException(String.Format("{0}, line {1}{2}: {3}", Path.GetFileName(FilePath), n + 1,
                                                           If(Section = "", "", " (section " & Section & ")"), ex.Message))
            End Try
        Next
        UseModel(Model, FilePath)
    End Sub

    Private Sub ReadLine(ByVal Model As ModelData, ByVal Section As String, ByVal Line As String)
        Select Case Section
            Case "[SYSTEM]" : ReadSetting(Model.System, Line)
            Case "[TRANSIENT]" : Model.Transient = ReadSetting(Model.Transient, Line)
            Case "[SECTIONING]" : Model.Sectioning = ReadSetting(Model.Sectioning, Line)
            Case "[PFA]" : Model.PFA = ReadSetting(Model.PFA, Line)
            Case "[SOLVER]"
                Dim Eq As Integer = Line.IndexOf("="c)
                If Eq < 1 Then Throw New ModelFileException("a Name=Value line is expected")
                Model.Settings.LoadChangesFromDictionary(New Dictionary(Of String, String) From {{Line.Substring(0, Eq), Line.Substring(Eq + 1)}})
            Case "[PIPES]"
                Dim Pipe As New Pipe_Cls With {.ThisIsATempObj = True}
                Pipe.ParseData(Line)
                CheckRecord(Line, Pipe.BuildData(), "pipe", True)
                Model.Pipes.Add(Pipe)
            Case "[JUNCTIONS]"
                Dim Jct As New JunctionCommon
                Jct.ParseData(Line)
                Model.Jcts.Add(Jct)
            Case "[DESIGNALERTS]"
                Dim Group As New DesignAlertGroup
                Group.ParseData(Line, True)
                CheckRecord(Line, Group.BuildData(), "design-alert group")
                Model.AlertMgr.AddDASet(Group)
            Case "[FORCESETS]"
                Dim Index As Integer = 1
                Dim FS As New ForceSet With {.ForceSetID = ReadInteger(Line, Index), .Name = ReadText(Line, Index), .Apply = ReadBoolean(Line, Index),
                                             .FromPipeTag = ReadInteger(Line, Index), .FromPipeLength = ReadSingle(Line, Index),
                                             .ToPipeTag = ReadInteger(Line, Index), .ToPipeLength = ReadSingle(Line, Index)}
                Model.ForceSets.ForceSetLengthUnits = ReadText(Line, Index)
                Model.ForceSets.AddForceSet(FS)
            Case "[PIPERESULTS]"
                ArchivedPipe(Model, Line).UnarchiveOutput(Line)
            Case "[PIPECOSTS]"
                ArchivedPipe(Model, Line).UnarchiveCostOutput(Line)
            Case "[MATERIALS]"
                ReadMaterial(Model, Line)
            Case Else
                Throw New ModelFileException("the line is in no section")
        End Select
    End Sub

    ''' <summary>The pipe of the model whose number is the archive record's first field.</summary>
    Private Function ArchivedPipe(ByVal Model As ModelData, ByVal Line As String) As Pipe_Cls
        Dim Number As Integer = ReadInteger(Line, 1)
        Dim Pipe As Pipe_Cls = Model.Pipes.Find(Function(P) P IsNot Nothing AndAlso P.Number = Number)
        If Pipe Is Nothing Then Throw New ModelFileException("there is no pipe " & Number)
        Return Pipe
    End Function

    ''' <summary>
    ''' A material record: "Pipe" (a pipe material) or "Insulation", the name, the temperature
    ''' units of the data, then for density, thermal conductivity and specific heat in turn the
    ''' curve-fit type (1 a polynomial in temperature, 2 the table), the number of coefficients,
    ''' the property units and five coefficients in ascending powers; last the table (see
    ''' AddRawDataSet): its temperatures in the material's temperature units (no X units) and one
    ''' Y group, the property of fit type 2.
    ''' </summary>
    Private Sub ReadMaterial(ByVal Model As ModelData, ByVal Line As String)
        Dim Index As Integer = 1
        Dim Kind As String = ReadText(Line, Index)
        Dim Name As String = ReadText(Line, Index)
        Dim Material As ComponentData.MaterialPropertyData
        Select Case Kind.Trim.ToUpperInvariant
            Case "PIPE"
                Material = Model.PipeMaterials.Skip(1).FirstOrDefault(Function(M) String.Equals(M.Name, Name, StringComparison.OrdinalIgnoreCase))
                If Material Is Nothing Then
                    Material = New ComponentData.PipeMaterial With {.Name = Name}
                    Model.PipeMaterials.Add(CType(Material, ComponentData.PipeMaterial))
                End If
            Case "INSULATION"
                Material = Model.Insulations.Skip(1).FirstOrDefault(Function(M) String.Equals(M.Name, Name, StringComparison.OrdinalIgnoreCase))
                If Material Is Nothing Then
                    Material = New ComponentData.MaterialPropertyData With {.Name = Name}
                    Model.Insulations.Add(Material)
                    ' Pipes of the library's sizes take their insulations from the schedules' data sets.
                    For Each Schedule As ComponentData.PipeTypeSchedule In Model.PipeMaterials.Skip(1).SelectMany(Function(M) M.PipeSize.Skip(1)).SelectMany(Function(S) S.PipeType.Skip(1))
                        Schedule.AddInsulationDataSet(Name)
                    Next
                End If
            Case Else
                Throw New ModelFileException("a material is ""Pipe"" or ""Insulation"", not """ & Kind & """")
        End Select
        With Material
            .FromModelFile = True
            .TemperatureUnits = ReadText(Line, Index)
            For Slot As Integer = 0 To 2
                .CurveFitType(Slot) = ReadInteger(Line, Index)
                .NumCurveFitConsts(Slot) = ReadInteger(Line, Index)
                .PropertyUnits(Slot) = ReadText(Line, Index)
                For Power As Integer = 0 To 4
                    .CurveFitConstant(Slot, Power) = ReadSingle(Line, Index)
                Next
            Next
            .RawDataSet = ReadRawDataSet(Line, Index)
        End With
    End Sub

    Private Function BuildMaterial(ByVal Material As ComponentData.MaterialPropertyData) As String
        Dim Record As New Text.StringBuilder
        With Material
            AddFields(Record, If(TypeOf Material Is ComponentData.PipeMaterial, "Pipe", "Insulation"), .Name, .TemperatureUnits)
            For Slot As Integer = 0 To 2
                AddFields(Record, .CurveFitType(Slot), .NumCurveFitConsts(Slot), .PropertyUnits(Slot))
                For Power As Integer = 0 To 4
                    AddFields(Record, .CurveFitConstant(Slot, Power))
                Next
            Next
            AddRawDataSet(Record, .RawDataSet)
        End With
        Return Record.ToString
    End Function

    ''' <summary>
    ''' Pipe_Cls.ParseData and DesignAlertGroup.ParseData report nothing, so what they read is
    ''' written again and compared with the line: the same number of fields, and a number wherever
    ''' the record holds a number. A pipe's length segments are read as one, so the segment fields
    ''' (from field 7) beyond the first segment are left out of the comparison.
    ''' </summary>
    Private Sub CheckRecord(ByVal Line As String, ByVal Rebuilt As String, ByVal What As String, Optional ByVal IsPipe As Boolean = False)
        Dim Given As New List(Of String)(Line.Split(","c))
        Dim Written() As String = Rebuilt.Split(","c)
        Dim Skipped As Integer = 0
        Dim Segments As Integer
        If IsPipe AndAlso Given.Count > 5 AndAlso Integer.TryParse(Given(5).Trim, Segments) AndAlso Segments > 1 AndAlso Given.Count >= 6 + 2 * Segments Then
            Skipped = 2 * Segments - 2
            Given.RemoveRange(6, Skipped)
        End If
        If Given.Count <> Written.Length Then
            Throw New ModelFileException(String.Format("the {0} record has {1} fields where {2} are expected", What, Given.Count + Skipped, Written.Length + Skipped))
        End If
        For i As Integer = 0 To Written.Length - 1
            If IsNumber(Written(i)) AndAlso Not IsNumber(Given(i)) Then
                Throw New ModelFileException(String.Format("field {0} (""{1}"") of the {2} record is not a number", i + 1 + If(i >= 6, Skipped, 0), Given(i), What))
            End If
        Next
    End Sub

    Private Function IsNumber(ByVal Text As String) As Boolean
        Dim Number As Double
        Return Double.TryParse(Text.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number)
    End Function

    ''' <summary>
    ''' Sets a field of Target from a Name=Value line (see WriteSettings) and returns Target. Visual
    ''' Basic passes on a structure held as Object as a copy, so the caller takes the returned copy.
    ''' </summary>
    Private Function ReadSetting(ByVal Target As Object, ByVal Line As String) As Object
        Dim Eq As Integer = Line.IndexOf("="c)
        If Eq < 1 Then Throw New ModelFileException("a Name=Value line is expected")
        Return SetField(Target, Line.Substring(0, Eq).Trim, Line.Substring(Eq + 1))
    End Function

    Private Function SetField(ByVal Target As Object, ByVal Name As String, ByVal Value As String) As Object
        Dim Dot As Integer = Name.IndexOf("."c)
        Dim FieldName As String = If(Dot > 0, Name.Substring(0, Dot), Name)
        Dim Element As Integer = -1
        Dim Paren As Integer = FieldName.IndexOf("("c)
        If Paren > 0 AndAlso FieldName.EndsWith(")") Then
            Element = ReadInteger(FieldName.Substring(Paren + 1, FieldName.Length - Paren - 2), 1)
            FieldName = FieldName.Substring(0, Paren)
        End If
        Dim F As FieldInfo = Target.GetType().GetField(FieldName, AllFields)
        If F Is Nothing Then Throw New ModelFileException("there is no setting " & Name)
        If Dot < 0 Then
            ' Through a ValueType variable the field is set in this copy of a structure, not in a new copy.
            Dim Struct As ValueType = TryCast(Target, ValueType)
            If Struct IsNot Nothing Then
                F.SetValue(Struct, ParseSetting(F.FieldType, Value))
                Return Struct
            End If
            F.SetValue(Target, ParseSetting(F.FieldType, Value))
            Return Target
        End If
        ' Name(i).Rest: element i of an array of objects, made when the file is the first to name it.
        If Element < 1 OrElse Not F.FieldType.IsArray Then Throw New ModelFileException("there is no setting " & Name)
        Dim Items As Array = CType(F.GetValue(Target), Array)
        If Items Is Nothing OrElse Items.GetUpperBound(0) < Element Then
            Dim Grown As Array = Array.CreateInstance(F.FieldType.GetElementType(), Element + 1)
            If Items IsNot Nothing Then Array.Copy(Items, Grown, Items.Length)
            Items = Grown
            F.SetValue(Target, Items)
        End If
        If Items.GetValue(Element) Is Nothing Then Items.SetValue(Activator.CreateInstance(F.FieldType.GetElementType(), True), Element)
        SetField(Items.GetValue(Element), Name.Substring(Dot + 1), Value)
        Return Target
    End Function

    Private Function ParseSetting(ByVal FieldType As Type, ByVal Value As String) As Object
        If FieldType Is GetType(String) Then Return Value
        If FieldType Is GetType(RawDataSet) Then
            Dim Index As Integer = 1
            Return ReadRawDataSet(Value, Index)
        End If
        If FieldType Is GetType(ViscosityModel) Then
            Dim Model As New ViscosityModel
            Dim Index As Integer = 1
            Model.zs = CType(ReadInteger(Value, Index), viscModelConsts)
            Return Model
        End If
        If FieldType.IsArray Then
            Dim Parts() As String = If(Value.Trim = "", New String() {}, Value.Split(";"c))
            Dim Items As Array = Array.CreateInstance(FieldType.GetElementType(), Parts.Length)
            For i As Integer = 0 To Parts.Length - 1
                Items.SetValue(ParseSetting(FieldType.GetElementType(), Parts(i)), i)
            Next
            Return Items
        End If
        Dim Index1 As Integer = 1
        If FieldType Is GetType(Boolean) Then Return ReadBoolean(Value, Index1)
        Dim Number As Double = ReadDouble(Value, Index1)
        If FieldType.IsEnum Then Return [Enum].ToObject(FieldType, CLng(Number))
        Return Convert.ChangeType(Number, FieldType, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Makes a model read from FilePath the open model: the lists and data are replaced, the pipes
    ''' and junctions connected, each pipe's own derived values recalculated and its required data
    ''' checked (IsPipeDefined), and the model's name, folder and output file name set.
    ''' </summary>
    Private Sub UseModel(ByVal Model As ModelData, ByVal FilePath As String)
        PipeObj = Model.Pipes
        JctObj = Model.Jcts
        MaxPipeIndex = PipeObj.Count - 1
        MaxJctIndex = JctObj.Count - 1
        ComponentData.SystemData = Model.System
        ComponentData.TransientControl = CType(Model.Transient, ComponentData.TransientControlStyle)
        ComponentData.SectioningData = CType(Model.Sectioning, ComponentData.SectioningProperties)
        ComponentData.PFAParameters = CType(Model.PFA, ComponentData.PFAParamsStruct)
        ComponentData.GasTranSettings = Model.Settings
        ComponentData.DesignAlertMgr = Model.AlertMgr
        ComponentData.ConvertedAlertIDs.Clear()
        ComponentData.PipeTagRegister = New ComponentData.TagRegister
        ComponentData.ScenarioMgr = New ComponentData.ScenarioManager
        ForceSetManager = Model.ForceSets
        ComponentData.PipeMaterialList = Model.PipeMaterials
        ComponentData.CustomInsulationObj = Model.Insulations

        For i As Integer = 1 To MaxPipeIndex
            With PipeObj(i)
                .ThisIsATempObj = False
                .PipeIndex = i
                .UpstreamJctIndex = JctIndexFromTag(.UpstreamJctLabel)
                .DownstreamJctIndex = JctIndexFromTag(.DownstreamJctLabel)
                ComponentData.PipeTagRegister.UpdateTagIndexMap(.Number, i)
            End With
        Next
        For j As Integer = 1 To MaxJctIndex
            JctObj(j).SetConnectedPipes(False, True)
        Next
        For i As Integer = 1 To MaxPipeIndex
            With PipeObj(i)
                .SetPipeLength()
                .UpdatePipeOnMSTAndIDChange(True)
                .SetPipeOrientation()
                .UpdateHTResistanceOrder()
            End With
        Next
        For j As Integer = 1 To MaxJctIndex
            JctObj(j).UpdatePipeAreaForLoss(diaChangeEnum.diaInput)
            JctObj(j).UpdateJctLabel(False)
        Next
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).IsPipeDefined(True, True)
        Next
        ComponentData.DesignAlertMgr.ReMapAllObjectsAndSets()
        SetModelFile(FilePath)
    End Sub

    ''' <summary>The model's file is FilePath: its name is the project name and its folder the calculation folder.</summary>
    Private Sub SetModelFile(ByVal FilePath As String)
        ModelFilePath = Path.GetFullPath(FilePath)
        ProjectName = Path.GetFileNameWithoutExtension(ModelFilePath)
        FileIO_Mod.LastCalcDir = Path.GetDirectoryName(ModelFilePath)
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = FileIO_Mod.GetAvailableTransientOutputFilename()
    End Sub

#End Region

#Region "Record fields"

    ''' <summary>Appends each value as the next comma-separated field of Record.</summary>
    Friend Sub AddFields(ByVal Record As Text.StringBuilder, ByVal ParamArray Values() As Object)
        For Each Value As Object In Values
            If Record.Length > 0 Then Record.Append(","c)
            Record.Append(FieldText(Value))
        Next
    End Sub

    ''' <summary>A value as a field: a flag 1/0, a text with its commas marked, a number with a period for the decimal point.</summary>
    Friend Function FieldText(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        If TypeOf Value Is String Then Return CommonStrings.RemoveFluidComma(CStr(Value), "", True)
        If TypeOf Value Is Boolean Then Return CommonNumbers.CBooleanWrite(CBool(Value))
        Return CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(Value))
    End Function

    ''' <summary>
    ''' A table as fields: X units, the number of Y groups and their units, the number of rows, then
    ''' each row's X and Y values.
    ''' </summary>
    Friend Sub AddRawDataSet(ByVal Record As Text.StringBuilder, ByVal Data As RawDataSet)
        Dim Groups As Integer = NumYGroups(Data)
        AddFields(Record, Data.XUnits, Groups)
        For g As Integer = 1 To Groups
            AddFields(Record, Data.YUnits(g))
        Next
        AddFields(Record, Data.NumDataPoints)
        For Row As Integer = 1 To Data.NumDataPoints
            AddFields(Record, Data.XValue(Row))
            For g As Integer = 1 To Groups
                AddFields(Record, Data.YValue(Row, g))
            Next
        Next
    End Sub

    Friend Function ReadRawDataSet(ByVal Record As String, ByRef Index As Integer) As RawDataSet
        Dim Data As New RawDataSet
        Data.XUnits = ReadText(Record, Index)
        Dim Groups As Integer = ReadInteger(Record, Index)
        Data.ResetNumYGroups(Groups)
        For g As Integer = 1 To Groups
            Data.YUnits(g) = ReadText(Record, Index)
        Next
        Dim Rows As Integer = ReadInteger(Record, Index)
        Data.ReDimNumRows(Rows)
        For Row As Integer = 1 To Rows
            Dim X As Single = ReadSingle(Record, Index)
            For g As Integer = 1 To Groups
                Data.AddXYData(X, ReadSingle(Record, Index), g, Row)
            Next
        Next
        Return Data
    End Function

    ''' <summary>The number of Y groups of a table: YUnits has one entry for each (1-based), and no count is kept.</summary>
    Private Function NumYGroups(ByVal Data As RawDataSet) As Integer
        Dim Count As Integer = 0
        Try
            Do
                Dim Units As String = Data.YUnits(Count + 1)
                Count += 1
            Loop
        Catch ex As IndexOutOfRangeException
        End Try
        Return Count
    End Function

    Friend Function ReadInteger(ByVal Record As String, ByRef Index As Integer) As Integer
        Dim Value As Integer, Err As Integer, Start As Integer = Index
        ModelFileRead_Mod.GetIntegerData(Record, Index, 0, Value, Err)
        CheckField(Record, Start, Err, "a whole number")
        Return Value
    End Function

    Friend Function ReadSingle(ByVal Record As String, ByRef Index As Integer) As Single
        Dim Value As Single, Err As Integer, Start As Integer = Index
        ModelFileRead_Mod.GetSingleData(Record, Index, 0, Value, Err)
        CheckField(Record, Start, Err, "a number")
        Return Value
    End Function

    Friend Function ReadDouble(ByVal Record As String, ByRef Index As Integer) As Double
        Dim Value As Double, Err As Integer, Start As Integer = Index
        ModelFileRead_Mod.GetDoubleData(Record, Index, 0, Value, Err)
        CheckField(Record, Start, Err, "a number")
        Return Value
    End Function

    Friend Function ReadBoolean(ByVal Record As String, ByRef Index As Integer) As Boolean
        Dim Value As Boolean, Err As Integer, Start As Integer = Index
        ModelFileRead_Mod.GetBooleanData(Record, Index, 0, Value, Err)
        CheckField(Record, Start, Err, "a flag (1 or 0)")
        Return Value
    End Function

    ''' <summary>A text field, its comma markers turned back into commas.</summary>
    Friend Function ReadText(ByVal Record As String, ByRef Index As Integer) As String
        Dim Value As String = "", Err As Integer, Start As Integer = Index
        ModelFileRead_Mod.GetStringData(Record, Index, 0, Value, Err, True)
        CheckField(Record, Start, Err, "a text")
        Return CommonStrings.AddFluidComma(Value, True)
    End Function

    ''' <summary>Throws for a field that was not there or not of the kind asked for, naming the field by its position.</summary>
    Private Sub CheckField(ByVal Record As String, ByVal Start As Integer, ByVal Err As Integer, ByVal Kind As String)
        If Err = 0 Then Exit Sub
        Dim FieldNumber As Integer = 1
        If Start > 1 Then FieldNumber += Record.Substring(0, Math.Min(Start - 1, Record.Length)).Count(Function(c) c = ","c)
        If Err = ModelFileRead_Mod.ReadPastEnd Then
            Throw New ModelFileException(String.Format("the record ends before field {0} ({1})", FieldNumber, Kind))
        End If
        Dim Field As String = Record.Substring(Math.Min(Start - 1, Record.Length)).Split(","c)(0)
        Throw New ModelFileException(String.Format("field {0} (""{1}"") is not {2}", FieldNumber, Field, Kind))
    End Sub

#End Region

End Module
