''' <summary>
''' The controls the main window docks: the graph area with its top tab and the pulsation (PFA) panel.
''' </summary>
Module FORMMDIControls

    Friend MdiControlsGraph1 As New MdiControlsGraph
    ''' <summary>The tabs of the main window's layer panel, and its Layers tab.</summary>
    Friend tabTop As New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill}
    Friend tbLayers As New DevExpress.XtraTab.XtraTabPage With {.Text = "Layers"}

    Friend Class MdiControlsGraph
        Inherits UserControl

        Friend TabTop As New TabControl With {.Dock = DockStyle.Top}
        Friend Splitter2 As New Splitter With {.Dock = DockStyle.Bottom, .Visible = False}
        Friend pnlPFA As New Panel With {.Dock = DockStyle.Bottom, .Visible = False}

        Friend Sub New()
            Controls.AddRange({TabTop, Splitter2, pnlPFA})
        End Sub

    End Class

End Module
