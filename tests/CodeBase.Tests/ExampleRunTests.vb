Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The examples and the junction, event, checkpoint, force and design-alert behaviour of the run,
''' each through Analysis > Run Transient (or Continue From Checkpoint) on a model file.
''' </summary>
Public Class ExampleRunTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ExampleRunTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        SetVersionInfo()
        FORMMDI = New MDI_Form
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CodeBase.My.MyProject.Forms.FORMSolutionProgress = Nothing
        TransOutFile.CloseFile(True)
        FORMMDI.Dispose()
        FORMMDI = Nothing
        MessageManager.ClearMessages()
        SolutionStage = SolutionStageEnum.NotStarted
        SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Opens a copy of an example (or of a test model under tests/models) in the test's folder, as File > Open does.</summary>
    Private Function OpenCopy(ByVal Name As String, Optional ByVal Edit As Func(Of String, String) = Nothing) As String
        Dim Dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Dir.FullName, "examples", "a-reservoir-valve.xstm"))
            Dir = Dir.Parent
        Loop
        Dim Source As String = Path.Combine(Dir.FullName, "examples", Name)
        If Not File.Exists(Source) Then Source = Path.Combine(Dir.FullName, "tests", "models", Name)
        Dim Text As String = File.ReadAllText(Source)
        If Edit IsNot Nothing Then Text = Edit(Text)
        Dim Copy As String = Path.Combine(Folder, Name)
        File.WriteAllText(Copy, Text)
        ModelFile_Mod.OpenModelFile(Copy)
        Return Copy
    End Function

    Private Shared ReadOnly Shown As New List(Of String)

    Private Shared Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If F.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim Field = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Shown.Add(If(Field Is Nothing, F.Text, CStr(Field.GetValue(F))))
            F.Close()
        Next
    End Sub

    ''' <summary>Runs a menu command; no message box may appear and the run must complete.</summary>
    Private Shared Sub RunMenu(ByVal Command As Action)
        Shown.Clear()
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, AddressOf CloseMessageBoxes
            Closer.Start()
            Command()
        End Using
        Assert.True(Shown.Count = 0, String.Join(vbLf, Shown))
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
    End Sub

    ''' <summary>The junction messages of the run, in time order.</summary>
    Private Shared Function JunctionMessages(ByVal Number As Integer) As List(Of KeyValuePair(Of Single, String))
        Return JctObj.Skip(1).First(Function(J) J.Number = Number).TransientMessages
    End Function

    ''' <summary>A pipe station's values at every stored step (index 1 is time 0) from the run's output file.</summary>
    Private Shared Function History(ByVal Param As transFilePipeEnum, ByVal PipeTag As Integer, ByVal Station As Long, Optional ByRef Times As Single() = Nothing) As Single()
        If Not TransOutFile.FileIsOpen Then TransOutFile.OpenFile(False, -1, True, False)
        Dim NumPoints As Long, Values As Single() = Nothing
        TransOutFile.GetRangePipeXStreamValues(Param, PipeTag, Station, NumPoints, Values, 0, -1, 0, Integer.MaxValue, "None", True, True, Times)
        Return Values
    End Function

    <Fact>
    Public Sub CompressorTripClosesTheCheckValveOnReverseFlowWhileTheControlValveHoldsItsSetPoint()
        OpenCopy("c-compressor-check-control.xstm")
        RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)

        ' The compressor runs down from 0.5 s; the check valve closes once the flow into it turns back.
        Dim Times As Single() = Nothing
        Dim Flow As Single() = History(transFilePipeEnum.transFilePipeMassFlow, 2, PipeObj(2).NSections, Times)
        Dim Closing = Assert.Single(JunctionMessages(3), Function(M) M.Value.EndsWith("closed at Time: " & M.Key & " seconds"))
        Assert.InRange(Closing.Key, 0.5, 1.5)
        Dim i As Integer = Array.FindIndex(Times, Function(T) T >= Closing.Key)
        Assert.True(Flow(i - 1) < 0.5 * Flow(1), "flow falling before the valve closed")
        Assert.Equal(0, Flow(Times.Length - 1), 3)

        ' The flow control valve keeps 12 ft/s in the 6 in pipe (2.406 ft3/s) while the compressor
        ' still delivers enough pressure.
        Dim VolumeSetPoint As Double = 12 * PipeObj(3).Area(diaChangeEnum.diaSolverReduced)
        Dim V As Single() = History(transFilePipeEnum.transFilePipeVelocity, 3, PipeObj(3).NSections)
        For k As Integer = 1 To Array.FindIndex(Times, Function(T) T >= 2)
            Assert.InRange(V(k) * PipeObj(3).Area(diaChangeEnum.diaSolverReduced), 0.97 * VolumeSetPoint, 1.03 * VolumeSetPoint)
        Next
    End Sub

    <Fact>
    Public Sub FittingsNetworkRunsToTheEndAndFlowsBalanceAtTheBranches()
        ' The first half second of the example's two.
        OpenCopy("d-fittings-network.xstm", Function(Text) Text.Replace("StopTimeSeconds=2" & vbLf & "StopTime=2", "StopTimeSeconds=0.5" & vbLf & "StopTime=0.5"))
        RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        ' At the tee (J4) pipe 3 feeds pipes 4 and 5; at the manifold (J7) pipes 7 and 10 feed 8 and 9.
        Dim Last As Func(Of Integer, Double) = Function(P) PipeObj(P).FlowUpSecNew(PipeObj(P).NSections)
        Dim First As Func(Of Integer, Double) = Function(P) PipeObj(P).FlowUpSecNew(0)
        Assert.InRange(First(4) + First(5), 0.995 * Last(3), 1.005 * Last(3))
        Assert.InRange(First(8) + First(9), 0.995 * (Last(7) + Last(10)), 1.005 * (Last(7) + Last(10)))
    End Sub

End Class
