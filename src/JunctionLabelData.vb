''' <summary>
''' A junction's label on a profile graph. GraphTransient first stores the point's column in
''' XValue and the row less one in XSeriesIndex, then replaces XValue with that point's X.
''' </summary>
Friend Class JunctionLabelData

    ''' <summary>The junction's index in JctObj, as text.</summary>
    Friend JctIndex As String
    Friend XValue As Single
    Friend XSeriesIndex As Integer

    Friend Sub New(ByVal JctIndex As String, ByVal Column As Integer, ByVal PreviousColumn As Integer, ByVal SeriesIndex As Integer)
        Me.JctIndex = JctIndex
        XValue = Column
        XSeriesIndex = SeriesIndex
    End Sub

End Class
