Imports System.IO
Imports System.Windows.Forms

''' <summary>The open model's globals, captured on construction and put back on Dispose; and what the test classes share to find and run the examples.</summary>
Friend Class TestModel
    Implements IDisposable

    Private ReadOnly SavedPipes As List(Of Pipe_Cls) = PipeObj, SavedJcts As List(Of JunctionCommon) = JctObj
    Private ReadOnly SavedMaxPipe As Integer = MaxPipeIndex, SavedMaxJct As Integer = MaxJctIndex
    Private ReadOnly SavedSystem = ComponentData.SystemData, SavedTransient = ComponentData.TransientControl
    Private ReadOnly SavedSectioning = ComponentData.SectioningData, SavedPFA = ComponentData.PFAParameters
    Private ReadOnly SavedSettings = ComponentData.GasTranSettings, SavedAlerts = ComponentData.DesignAlertMgr
    Private ReadOnly SavedTags = ComponentData.PipeTagRegister, SavedScenarios = ComponentData.ScenarioMgr, SavedForces = ForceSetManager
    Private ReadOnly SavedMaterials = ComponentData.PipeMaterialList, SavedInsulations = ComponentData.CustomInsulationObj
    Private ReadOnly SavedName As String = ProjectName, SavedPath As String = ModelFile_Mod.ModelFilePath, SavedDir As String = FileIO_Mod.LastCalcDir

    Public Sub Dispose() Implements IDisposable.Dispose
        PipeObj = SavedPipes : JctObj = SavedJcts : MaxPipeIndex = SavedMaxPipe : MaxJctIndex = SavedMaxJct
        ComponentData.SystemData = SavedSystem : ComponentData.TransientControl = SavedTransient
        ComponentData.SectioningData = SavedSectioning : ComponentData.PFAParameters = SavedPFA
        ComponentData.GasTranSettings = SavedSettings : ComponentData.DesignAlertMgr = SavedAlerts
        ComponentData.PipeTagRegister = SavedTags : ComponentData.ScenarioMgr = SavedScenarios : ForceSetManager = SavedForces
        ComponentData.PipeMaterialList = SavedMaterials : ComponentData.CustomInsulationObj = SavedInsulations
        ProjectName = SavedName : ModelFile_Mod.ModelFilePath = SavedPath : FileIO_Mod.LastCalcDir = SavedDir
    End Sub

    ''' <summary>Closes the run's progress window, its output file and the main window.</summary>
    Friend Shared Sub CloseRunAndMainWindow()
        CodeBase.My.MyProject.Forms.FORMSolutionProgress = Nothing
        TransOutFile.CloseFile(True)
        If FORMMDI IsNot Nothing Then FORMMDI.Dispose()
    End Sub

    ''' <summary>Empties the open model, and closes the main window, the output file and the run's messages.</summary>
    Friend Shared Sub ClearModel()
        CloseRunAndMainWindow()
        FORMMDI = Nothing
        PipeObj.Clear() : PipeObj.Add(Nothing)
        JctObj.Clear() : JctObj.Add(Nothing)
        MaxPipeIndex = 0 : MaxJctIndex = 0
        ComponentData.PipeTagRegister = New ComponentData.TagRegister
        ComponentData.SystemData = New ComponentData.SystemProperties
        ComponentData.GasTranSettings = New SolverGasTranSettings
        ComponentData.TransientControl = New ComponentData.TransientControlStyle
        ComponentData.PFAParameters = New ComponentData.PFAParamsStruct
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = ""
        MessageManager.ClearMessages()
        SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime.Clear()
        SolutionStage = SolutionStageEnum.NotStarted
        SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
        SolveMod.CancelRequest = SolverErrorEnum.NO_ERRORS
        FileIO_Mod.LastCalcDir = Path.GetTempPath
        ModelFile_Mod.ModelFilePath = ""
        ProjectName = "Untitled"
    End Sub

    ''' <summary>Air as an ideal gas (cp 0.24 Btu/lbm-R gives gamma 1.4), at least Sections sections in the shortest pipe, run from 0 to StopTime seconds.</summary>
    Friend Shared Sub UseAir(ByVal StopTime As Single, ByVal Sections As Integer)
        With ComponentData.SystemData.ProjectFluid(1)
            .MolecularWeight = 28.964
            .CriticalTemperature = 238.5
            .CriticalPressure = 546.9
            .AcentricFactor = 0.035
            .CpCoefficients = {0.24}
        End With
        ComponentData.GasTranSettings.MinSectionsInShortestPipe = Sections
        ComponentData.TransientControl = New ComponentData.TransientControlStyle With {
            .StartTimeSeconds = 0, .StopTimeSeconds = StopTime, .StopTime = StopTime, .TimeUnits = "seconds", .TimeStepUnits = "seconds"}
        ComponentData.SectioningData = New ComponentData.SectioningProperties With {.MaxTempEst = 600, .MaxtempEst_Units = "deg. R"}
    End Sub

    ''' <summary>A model file of the repository (under examples/ unless Folder says otherwise), found upwards from the test binary.</summary>
    Friend Shared Function FindExample(ByVal Name As String, Optional ByVal Folder As String = "examples") As String
        Dim Dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Dir.FullName, Folder, Name))
            Dir = Dir.Parent
        Loop
        Return Path.Combine(Dir.FullName, Folder, Name)
    End Function

    ''' <summary>The text of the message boxes shown during a run; each is closed at once, so a failing run cannot hang the tests.</summary>
    Friend Shared ReadOnly Shown As New List(Of String)

    Private Shared Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If F.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim Field = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Shown.Add(If(Field Is Nothing, F.Text, CStr(Field.GetValue(F))))
            F.Close()
        Next
    End Sub

    Friend Shared Sub WatchMessageBoxes(ByVal Run As Action)
        Shown.Clear()
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, AddressOf CloseMessageBoxes
            Closer.Start()
            Run()
        End Using
    End Sub

    ''' <summary>Analysis > Run Transient; returns the lines of the error lists (PFA input, undefined model data) it showed, each closed at once.</summary>
    Friend Shared Function RunListingErrors() As List(Of String)
        Dim Listed As New List(Of String)
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, Sub()
                                        For Each Info As General_Info_Form In Application.OpenForms.OfType(Of General_Info_Form).ToList()
                                            Listed.AddRange(Info.LST_Data.Items.Cast(Of Object).Select(Function(Item) CStr(Item)))
                                            Info.Close()
                                        Next
                                    End Sub
            Closer.Start()
            RunTransient_Mod.RunTransientFromMenu()
        End Using
        Return Listed
    End Function

    ''' <summary>Runs a menu command; no message box may appear.</summary>
    Friend Shared Sub RunWithoutMessageBoxes(ByVal Command As Action)
        WatchMessageBoxes(Command)
        Assert.True(Shown.Count = 0, String.Join(vbLf, Shown))
    End Sub

    ''' <summary>Runs a menu command; no message box may appear and the run must complete.</summary>
    Friend Shared Sub RunMenu(ByVal Command As Action)
        RunWithoutMessageBoxes(Command)
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
    End Sub

End Class

''' <summary>Example (a) copied to a folder of its own, opened and run once as Analysis > Run Transient runs it, for all the tests of a class.</summary>
Public Class ExampleARun
    Implements IDisposable

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ExampleARun_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly SavedModel As New TestModel

    ''' <summary>Opened as File > Open does.</summary>
    Public Sub New()
        Me.New(Sub(Model) FORMMDI.OpenModel(Model))
    End Sub

    Protected Sub New(ByVal Open As Action(Of String))
        Directory.CreateDirectory(Folder)
        File.Copy(TestModel.FindExample("a-reservoir-valve.xstm"), Path.Combine(Folder, "a.xstm"))
        SetVersionInfo()
        FORMMDI = New MDI_Form
        Open(Path.Combine(Folder, "a.xstm"))
        ' The run's message boxes (none expected) would wait for a click: close any that appear.
        TestModel.WatchMessageBoxes(AddressOf RunTransient_Mod.RunTransientFromMenu)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        TestModel.CloseRunAndMainWindow()
        FORMMDI = Nothing
        SavedModel.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
