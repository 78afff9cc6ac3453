Imports System.IO

''' <summary>The model file (File > Open / Save) and the pipe and junction backup (Edit > Back Up / Restore).</summary>
Public Class ModelFileTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a 32-digit hex Guid so that runs in
    ''' parallel never share files; the constructor creates it and Dispose deletes it with
    ''' everything saved into it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ModelFileTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Example As String = TestModel.FindExample("a-reservoir-valve.xstm")

    ' The open model before the test, put back afterwards.
    Private ReadOnly SavedModel As New TestModel

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts with an empty folder of its
    ''' own.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' The open model is put back first, then the folder is deleted recursively, because the tests
    ''' leave several saved model files in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SavedModel.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub ExampleOpenedSavedAndOpenedAgainIsTheSameModel()
        ModelFile_Mod.OpenModelFile(Example)
        ' The round trip goes example to First, then First to Second. Equal texts show that every
        ' field the writer puts out is read back to a value that writes out identically.
        Dim First As String = Path.Combine(Folder, "first.xstm"), Second As String = Path.Combine(Folder, "second.xstm")
        ' An output value is set before the first save, so the later assertion shows that results
        ' travel through the file as well as input.
        PipeObj(2).OutputPressureStag(1) = 95.5
        ModelFile_Mod.SaveModelFile(First)
        ModelFile_Mod.OpenModelFile(First)
        ModelFile_Mod.SaveModelFile(Second)

        Assert.Equal(File.ReadAllText(First), File.ReadAllText(Second))
        ' The project name and calculation folder are expected to follow the file saved last, here
        ' Second, with the name taken without its extension.
        Assert.Equal("second", ProjectName)
        Assert.Equal(Folder, FileIO_Mod.LastCalcDir)
        Assert.Equal(2, MaxPipeIndex)
        Assert.Equal(3, MaxJctIndex)
        Assert.Equal(1000.0F, PipeObj(1).LengthTotal)
        Assert.Equal(95.5, PipeObj(2).OutputPressureStag(1))
        Assert.True(PipeObj(2).IsPipeDefined(False, True))
        ' Junction 2 lists pipe 1 as +1 and pipe 2 as -2. This matches the sign rule of the
        ' renumbering test in PipeTests, where the junction at a pipe's upstream end holds the
        ' negated number.
        Assert.Equal({1, -2}, {JctObj(2).PipeIndexSigned(1), JctObj(2).PipeIndexSigned(2)})
        Assert.Equal(600.0F, JctObj(2).JValve.SteadyCv)
        Assert.Equal(4, JctObj(2).TransientData0.NumDataPoints)
        Assert.Equal(0.0F, JctObj(2).TransientData0.YValue(3, 1))
        Assert.Equal(28.9647, ComponentData.SystemData.ProjectFluid(1).MolecularWeight)
        Assert.Equal(3.0F, ComponentData.TransientControl.StopTimeSeconds)
        Assert.Equal("Supply line, valve end", ForceSetManager(1).Name)
    End Sub

    <Theory>
    <InlineData("[PIPES]", "1,Supply Line,", "feet,feet,0,1,1000,", "feet,feet,x,1,1000,", "field 5 (""x"") of the pipe record is not a number")>
    <InlineData("[JUNCTIONS]", "8,2,Closing Valve,", ",600,0,0.7,", ",six hundred,0,0.7,", "(""six hundred"") is not a number")>
    Public Sub MalformedLineIsNamedAndTheOpenModelStays(ByVal Section As String, ByVal LineStart As String, ByVal Good As String, ByVal Bad As String, ByVal Expected As String)
        ModelFile_Mod.OpenModelFile(Example)
        Dim OpenPipes As List(Of Pipe_Cls) = PipeObj, OpenJcts As List(Of JunctionCommon) = JctObj
        Dim Lines() As String = File.ReadAllLines(Example)
        ' The first line starting with LineStart is taken. The prefix must exist, or FindIndex
        ' gives -1 and the index below fails.
        Dim LineIndex As Integer = Array.FindIndex(Lines, Function(L) L.StartsWith(LineStart))
        ' Only this line is changed, and every occurrence of Good within it becomes Bad.
        Lines(LineIndex) = Lines(LineIndex).Replace(Good, Bad)
        Dim BadFile As String = Path.Combine(Folder, "bad.xstm")
        File.WriteAllLines(BadFile, Lines)

        Dim Problem = Assert.Throws(Of ModelFileException)(Sub() ModelFile_Mod.OpenModelFile(BadFile))
        ' LineIndex counts from 0, while the message counts file lines from 1.
        Assert.Contains("line " & (LineIndex + 1) & " (section " & Section & ")", Problem.Message)
        Assert.Contains(Expected, Problem.Message)
        ' Assert.Same checks object identity. A failed open must leave the previously open pipe
        ' and junction lists in place, not even swap in copies of them.
        Assert.Same(OpenPipes, PipeObj)
        Assert.Same(OpenJcts, JctObj)
        Assert.Equal("a-reservoir-valve", ProjectName)
    End Sub

    <Fact>
    Public Sub DesignAlertGroupSurvivesTheRoundTrip()
        ModelFile_Mod.OpenModelFile(Example)
        Dim Group As New DesignAlertGroup With {.DASetID = 7, .DASetName = "Valve, closing", .DASetObjType = ComponentData.objtypesEnum.objtypeValveSummary,
                                                .ActionType = DesignAlertGroup.actiontypeEnum.actiontypeAll_AND}
        ' Clearing first means the one AddDAParameter call leaves exactly the single parameter
        ' that the count check below expects.
        Group.ClearAllDAParameters()
        Group.AddDAParameter(ComponentData.dalertTypeEnum.dalertValveCv, 0, 12.5, "")
        ComponentData.DesignAlertMgr.AddDASet(Group)
        Dim Saved As String = Path.Combine(Folder, "alerts.xstm")
        ModelFile_Mod.SaveModelFile(Saved)
        ModelFile_Mod.OpenModelFile(Saved)

        ' The set is looked up by its ID, 7, so the check does not depend on where the reader puts
        ' it in the list.
        Dim Read As DesignAlertGroup = ComponentData.DesignAlertMgr.DesignAlertSet(ComponentData.DesignAlertMgr.GetDAIndexFromSetID(7))
        Assert.Equal("Valve, closing", Read.DASetName)
        Assert.Equal(ComponentData.objtypesEnum.objtypeValveSummary, Read.DASetObjType)
        Assert.Equal(DesignAlertGroup.actiontypeEnum.actiontypeAll_AND, Read.ActionType)
        Assert.Equal(1, Read.NumDesignAlertParams)
        Assert.Equal(CInt(ComponentData.dalertTypeEnum.dalertValveCv), Read.DesignAlertParam(1).Parameter)
        Assert.Equal(12.5F, Read.DesignAlertParam(1).Value)
        ' The pipes still name the example's own group.
        Assert.Equal(1, PipeObj(1).DesignAlertSetID(1))
        ' A found set has an index above 0, so the example's own set 1 must still be present next
        ' to the added one.
        Assert.True(ComponentData.DesignAlertMgr.GetDAIndexFromSetID(1) > 0)
    End Sub

    <Fact>
    Public Sub RestoreReturnsTheBackedUpPipeAndJunction()
        ModelFile_Mod.OpenModelFile(Example)
        Dim Backup As New BackupObjMgr
        Backup.SaveObjects(backupEnum.backupPipesAndJunctions)
        PipeObj(1).ID = 8
        JctObj(2).JValve.SteadyCv = 100
        ' This confirms the edit took effect, so the values checked after the restore can only
        ' come from the backup.
        Assert.Equal(8.0F, PipeObj(1).ID)
        Backup.RestoreObjects(backupEnum.backupPipesAndJunctions)
        ' 6.065 is the example's inner diameter, as read from the file.
        Assert.Equal(6.065F, PipeObj(1).ID)
        Assert.Equal(600.0F, JctObj(2).JValve.SteadyCv)
    End Sub

End Class
