Imports System.Drawing.Printing

''' <summary>Printing of the program's text lists (the bill of materials) on the default printer.</summary>
Module Printer_Mod

    ''' <summary>
    ''' Prints the rows of a list box, one line each with its tabs as columns, on as many pages as
    ''' they take. With no printer installed, the same pages (letter paper, one-inch margins) are
    ''' shown in a print preview window instead.
    ''' </summary>
    Friend Sub PrintText(ByVal List As ListBox)
        Dim Lines As New List(Of String)
        For Each Item As Object In List.Items
            Lines.Add(List.GetItemText(Item))
        Next
        Dim NextLine As Integer
        If PrinterSettings.InstalledPrinters.Count > 0 Then
            Using Document As New PrintDocument
                Document.DocumentName = List.FindForm.Text
                AddHandler Document.BeginPrint, Sub() NextLine = 0
                AddHandler Document.PrintPage, Sub(sender As Object, e As PrintPageEventArgs) e.HasMorePages = PrintLines(e.Graphics, e.MarginBounds, Lines, NextLine, List.Font)
                Document.Print()
            End Using
            Exit Sub
        End If
        Using Preview As New Form With {.Text = "Print Preview (no printer installed) - " & List.FindForm.Text, .Size = New Size(900, 900),
                                        .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False, .KeyPreview = True}
            AddHandler Preview.KeyDown, Sub(sender As Object, e As KeyEventArgs) If e.KeyCode = Keys.Escape Then Preview.Close()
            Dim Pages As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
            Dim More As Boolean
            Do
                ' A page in hundredths of an inch, one pixel each.
                Dim Page As New Bitmap(850, 1100)
                Using G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Page)
                    G.Clear(Color.White)
                    More = PrintLines(G, New Rectangle(100, 100, 650, 900), Lines, NextLine, List.Font)
                End Using
                Pages.Controls.Add(New PictureBox With {.Image = Page, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(10)})
            Loop While More
            Preview.Controls.Add(Pages)
            Preview.ShowDialog(List.FindForm)
            For Each Shown As PictureBox In Pages.Controls
                Shown.Image.Dispose()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Draws Lines from NextLine on down inside Bounds, as many as fit, and moves NextLine past
    ''' them; True while lines are left for another page.
    ''' </summary>
    Private Function PrintLines(ByVal G As System.Drawing.Graphics, ByVal Bounds As Rectangle, ByVal Lines As List(Of String), ByRef NextLine As Integer, ByVal TextFont As Font) As Boolean
        Using Format As New StringFormat
            ' Tab stops in hundredths of an inch: the second column at 1/2 inch, the third at 4 inches.
            Format.SetTabStops(0, {50.0F, 350.0F})
            Dim LineHeight As Single = TextFont.GetHeight(G)
            Dim Y As Single = Bounds.Top
            Do While NextLine < Lines.Count AndAlso Y + LineHeight <= Bounds.Bottom
                G.DrawString(Lines(NextLine), TextFont, Brushes.Black, New RectangleF(Bounds.Left, Y, Bounds.Width, LineHeight), Format)
                Y += LineHeight
                NextLine += 1
            Loop
        End Using
        Return NextLine < Lines.Count
    End Function

End Module
