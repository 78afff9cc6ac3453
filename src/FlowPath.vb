''' <summary>
''' A flow path for a profile graph: connected pipes in path order, each with the junction it
''' starts from (JctIndex(NumPipes + 1) is the junction the path ends at).
''' </summary>
Friend Class FlowPath

    Private mPipeTags As New List(Of Integer)
    Private mJctIndex As New List(Of Integer) From {0}

    ''' <summary>Offset (feet) of the path's start on the graph's X axis; set by GraphTransient.SetupProfileOffsets.</summary>
    Friend FlowPathLengthFeetOffSet As Single

    ''' <summary>The pipe (index) this path shares with the other paths of the graph: paths sharing it are aligned on it.</summary>
    Friend PipeIndexCommon As Integer

    ''' <summary>The pipe tag (number) of the Index-th pipe along the path (from 1).</summary>
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As Integer
        Get
            Return mPipeTags(Index - 1)
        End Get
    End Property

    Friend ReadOnly Property NumPipes As Integer
        Get
            Return mPipeTags.Count
        End Get
    End Property

    Friend ReadOnly Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return PipeIndexFromTag(mPipeTags(Index - 1))
        End Get
    End Property

    ''' <summary>The junction (index) the Index-th pipe starts from along the path; NumPipes + 1 is the path's last junction.</summary>
    Friend ReadOnly Property JctIndex(ByVal Index As Integer) As Integer
        Get
            Return mJctIndex(Index)
        End Get
    End Property

    Friend ReadOnly Property JctTag(ByVal Index As Integer) As Integer
        Get
            Return JctObj(mJctIndex(Index)).Number
        End Get
    End Property

    Friend ReadOnly Property PipeIndexFirst As Integer
        Get
            Return PipeIndex(1)
        End Get
    End Property

    Friend ReadOnly Property PipeIndexLast As Integer
        Get
            Return PipeIndex(NumPipes)
        End Get
    End Property

    ''' <summary>The length of all the path's pipes, feet.</summary>
    Friend ReadOnly Property PathLengthFeet As Single
        Get
            Dim Total As Single = 0
            For i As Integer = 1 To NumPipes
                Total += PipeObj(PipeIndex(i)).LengthTotalFeet
            Next
            Return Total
        End Get
    End Property

    ''' <summary>
    ''' Makes the path of the pipes PipeTags in that order (FORMGraphData.FindFlowPath sets each
    ''' pipe's direction). False, with the path left empty, when a pipe does not start where the one
    ''' before it ends.
    ''' </summary>
    Friend Function SetPipes(ByVal PipeTags As List(Of Integer)) As Boolean
        Dim SubPathPipes As New List(Of Integer), SubPathTags As New List(Of Integer), Directions As String = ""
        mPipeTags.Clear() : mJctIndex.Clear() : mJctIndex.Add(0)
        If PipeTags.Count = 0 Then Return False
        FindFlowPath(PipeTags, SubPathPipes, SubPathTags, Directions, False, Nothing, False)
        Dim PathJct As Integer = SubPathPipes(0)
        For i As Integer = 0 To SubPathTags.Count - 1
            Dim ThisPipe As Pipe_Cls = PipeObj(PipeIndexFromTag(SubPathTags(i)))
            Dim StartJct As Integer = If(Directions(i) = "F"c, ThisPipe.UpstreamJctLabel, ThisPipe.DownstreamJctLabel)
            If StartJct <> PathJct Then
                mPipeTags.Clear() : mJctIndex.Clear() : mJctIndex.Add(0)
                Return False
            End If
            mPipeTags.Add(SubPathTags(i))
            mJctIndex.Add(JctIndexFromTag(StartJct))
            PathJct = If(Directions(i) = "F"c, ThisPipe.DownstreamJctLabel, ThisPipe.UpstreamJctLabel)
        Next
        mJctIndex.Add(JctIndexFromTag(PathJct))
        PipeIndexCommon = PipeIndexFirst
        Return True
    End Function

End Class
