Imports Northwoods.Go

''' <summary>
''' Writes an annotation's text. ShowAnnotation takes the diagram and the annotation (Nothing for a
''' new one, placed where the mouse last went down on the diagram); OK puts the annotation on the
''' diagram with the text written (a new one also into the model's annotations), Cancel puts an
''' existing one back unchanged.
''' </summary>
Friend Class Annotation_Form
    Inherits Form

    ''' <summary>The window the annotation is on (2: the Visual Report).</summary>
    Friend ParentFormType As Integer
    Private Diagram As RENVEVIADiagram
    Private Annotation As AFTView_Annotation
    Private ReadOnly TXT_Text As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill}
    Private WithEvents BTN_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private WithEvents BTN_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Friend Sub New()
        Text = "Annotation"
        ClientSize = New Size(320, 140)
        StartPosition = FormStartPosition.CenterParent
        Dim Buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        Buttons.Controls.AddRange({BTN_OK, BTN_Cancel})
        Controls.AddRange({TXT_Text, Buttons})
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
    End Sub

    Friend Sub ShowAnnotation(ByVal OnDiagram As RENVEVIADiagram, ByVal Shown As AFTView_Annotation)
        Diagram = OnDiagram
        Annotation = Shown
        TXT_Text.Text = If(Shown Is Nothing, "", Shown.Text)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If Annotation Is Nothing Then
            Annotation = New AFTView_Annotation With {.Location = Diagram.LastMouseDownDoc}
            Annotation.Text = TXT_Text.Text
            ComponentData.AnnotationMgr.AddAnnotation(Annotation)
        Else
            Annotation.Text = TXT_Text.Text
            ComponentData.AnnotationMgr.StoreLocation(ComponentData.AnnotationMgr.GetAnnotationIndex(Annotation))
        End If
        PutBack()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        PutBack()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        PutBack()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>Puts the annotation (if there is one) back on the diagram, in front.</summary>
    Private Sub PutBack()
        If Annotation IsNot Nothing Then Diagram.Document.Add(Annotation)
    End Sub

End Class
