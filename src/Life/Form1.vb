' Runs Conway's Game of Life on a 449 by 299 cell grid, drawn as 2-pixel squares into a 900 by 600
' bitmap shown in PictureBox1. Cells are seeded at random or painted with the mouse. The Play
' handler computes each generation from life into life2, repaints only the cells that changed, and
' copies life2 back into life. Mouse painting writes into life2, so painted cells join the grid at
' the next copy. Colour panels set the shared colour fields the drawing code reads, and Pause sets
' a flag that Play polls while DoEvents lets other clicks run.
Namespace Life
Public Class Form1
    Dim bmp As New Bitmap(900, 600) 'Zeichenfläche: 900 x 600 Punkte
    ''' <summary>
    ''' All drawing goes through this Graphics on bmp. The picture box shows the result when a
    ''' handler assigns bmp to PictureBox1.Image.
    ''' </summary>
    Dim rect As Graphics = Graphics.FromImage(bmp)
    ''' <summary>
    ''' Every handler shares this one brush and sets col.Color just before it fills.
    ''' </summary>
    Dim col As SolidBrush = New SolidBrush(Color.FromArgb(200, 200, 150)) ' Farbe für Zeichnen
    ''' <summary>
    ''' The first index is the column n and the second the row m. Cell (n, m) is drawn as the 2x2
    ''' block at pixel (2n, 2m), so column 449 ends at pixel 899 and row 299 at pixel 599.
    ''' </summary>
    Dim life(450, 300) As Integer  '0 leer, 1 Zelle lebt, 2 Zelle wird geadded = erscheint 
    ''' <summary>
    ''' Buffer for the next generation and also the target of mouse painting, so a generation is
    ''' computed only from life and then copied over.
    ''' </summary>
    Dim life2(450, 300) As Integer
    Dim Wert1, Wert2, Flag As Integer
    Dim Breite As Integer = 250
    Dim Höhe As Integer = 200
    ''' <summary>
    ''' merk is 1 while the mouse button is held down over the picture. raus is 1 once Pause has
    ''' been clicked.
    ''' </summary>
    Dim merk, raus, X, Y As Integer
    Dim state, nb1, nb8, nb2, nb3, nb4, nb5, nb6, nb7 As Integer
    Dim summe, rot, gruen, blau, rot2, gruen2, blau2, rot3, gruen3, blau3, m, n, maxrnd As Integer
    ''' <summary>
    ''' Trail switch: -1 paints dying cells in the background colour, 1 paints them in the track
    ''' colour.
    ''' </summary>
    Dim track As Integer = -1
    Dim cnt As Integer
    ' rot, gruen, blau: Farbe des Background
    ' rot2, gruen2, blau2 : Farbe der Zelle
    ' rot3, gruen3, blau3 : Farbe des Tracks
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'alle Panels hier nochmal in ändern um die Farbe aufzumischen
        Panel1.BackColor = Color.FromArgb(67, 78, 84)
        Panel2.BackColor = Color.FromArgb(129, 130, 141)
        Panel3.BackColor = Color.FromArgb(56, 67, 103)
        Panel4.BackColor = Color.FromArgb(81, 96, 149)
        Panel5.BackColor = Color.FromArgb(8, 98, 128)
        Panel6.BackColor = Color.FromArgb(60, 70, 78)
        Panel7.BackColor = Color.FromArgb(135, 138, 146)
        Panel8.BackColor = Color.FromArgb(59, 74, 109)
        Panel9.BackColor = Color.FromArgb(89, 99, 155)
        Panel10.BackColor = Color.FromArgb(16, 106, 135)
        Panel11.BackColor = Color.FromArgb(255, 55, 5)
        Panel12.BackColor = Color.FromArgb(251, 240, 67)
        Panel13.BackColor = Color.FromArgb(5, 149, 255)
        Panel14.BackColor = Color.FromArgb(20, 40, 180)
        Panel15.BackColor = Color.FromArgb(0, 255, 0)

        ' These starting colours match the swatches Panel6 (background), Panel12 (cell) and a
        ' value close to the track swatches. Panels 19, 18 and 17 preview the current picks.
        rot = 60 ' Background
        gruen = 70
        blau = 78
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
        rot3 = 75 ' Track
        gruen3 = 78
        blau3 = 100
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
        rot2 = 251 ' Farbe der Zelle
        gruen2 = 240
        blau2 = 67
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)

        Flag = -1 'Zustand des ersten Buttons
        ' Overrides the field initializers. The seeding, copy and clear loops run up to these
        ' limits, while Play updates only columns 1..448 and rows 1..298.
        Höhe = 299 : Breite = 449   ' Arraygröße   
        maxrnd = 20000
        TextBox1.Text = (TrackBar1.Value) & "  ms"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        For n = 1 To maxrnd
            ' Int(448 * Rnd()) + 1 gives 1..448, the columns that Play updates, and rows likewise
            ' 1..298. Repeated hits set the same cell again, so fewer than maxrnd distinct cells
            ' come alive.
            Wert1 = Int((Breite - 1) * Rnd()) + 1
            Wert2 = Int((Höhe - 1) * Rnd()) + 1
            life(Wert1, Wert2) = 1
        Next
        ' Draws only live cells. Cells already in life from earlier seeding stay set, so seeding
        ' twice adds to the pattern.
        For m = 1 To Höhe
            For n = 1 To Breite
                If life(n, m) = 1 Then
                    col.Color = Color.FromArgb(rot2, gruen2, blau2)
                    rect.FillRectangle(col, 2 * n, 2 * m, 2, 2)
                End If
            Next
        Next
        PictureBox1.Image = bmp
    End Sub
   
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' One Play click runs at most 10000 generations. raus is cleared here, not at the end, so
        ' that a Pause ends a run started by a second Play click and the run beneath it too.
        raus = 0
        For cnt As Integer = 1 To 10000
            Application.DoEvents()
            If raus = 1 Then Exit For
            ' Only rows 1..298 are updated. Rows 0 and 299 are read as neighbours of the edge rows
            ' but never computed, so the grid has no vertical wrap.
            For m = 1 To 298
                If raus = 1 Then Exit For
                For n = 1 To 448
                    state = life(n, m)
                    nb1 = life(n, m - 1)
                    If n > 1 Then nb2 = life(n - 1, m - 1) ' nb:neighbour, E,SE,S,SW,W,NW,N,NE
                    ' Columns wrap: at n = 1 the three west-side neighbours come from column 448.
                    If n = 1 Then nb2 = life(448, m - 1)
                    If n > 1 Then nb3 = life(n - 1, m)
                    If n = 1 Then nb3 = life(448, m)
                    If n > 1 Then nb4 = life(n - 1, m + 1)
                    If n = 1 Then nb4 = life(448, m + 1)
                    nb5 = life(n, m + 1)
                    ' At n = 448 the three east-side neighbours come from column 1, closing the
                    ' horizontal wrap.
                    If n < 448 Then nb6 = life(n + 1, m + 1)
                    If n = 448 Then nb6 = life(1, m + 1)
                    If n < 448 Then nb7 = life(n + 1, m)
                    If n = 448 Then nb7 = life(1, m)
                    If n < 448 Then nb8 = life(n + 1, m - 1)
                    If n = 448 Then nb8 = life(1, m - 1)
                    ' Cells hold 0 or 1 here, so the sum is the count of live neighbours, for
                    ' example three live cells out of eight give 3.
                    summe = nb1 + nb2 + nb3 + nb4 + nb5 + nb6 + nb7 + nb8
                    ' Birth on exactly 3, survival on 2 or 3, death otherwise. A dead cell without
                    ' 3 neighbours leaves life2 untouched, which lets a cell the mouse painted
                    ' into life2 survive the copy.
                    If state = 0 Then If summe = 3 Then life2(n, m) = 1
                    If state = 1 Then If summe < 2 Or summe > 3 Then life2(n, m) = 0
                    If state = 1 Then If summe = 2 Or summe = 3 Then life2(n, m) = 1
                Next
            Next
            ' The track-bar delay falls between computing and drawing, and the form does not
            ' handle input while it sleeps.
            Threading.Thread.Sleep(TrackBar1.Value)
            '''''''''''''''''''  Start Kopie
            For m = 1 To Höhe
                If raus = 1 Then Exit For
                For n = 1 To Breite
                    ' Only cells whose value changes are repainted. A cell that dies is painted in
                    ' the track colour when track is 1, which leaves a visible trail.
                    If life2(n, m) <> life(n, m) Then
                        If life2(n, m) = 1 Then
                            col.Color = Color.FromArgb(rot2, gruen2, blau2)
                            rect.FillRectangle(col, 2 * n, 2 * m, 2, 2)
                        End If
                        If life2(n, m) = 2 Then
                            col.Color = Color.FromArgb(0, 255, 0)
                            rect.FillRectangle(col, 2 * n, 2 * m, 2, 2)
                        End If
                        If life2(n, m) = 0 Then
                            If track = -1 Then
                                col.Color = Color.FromArgb(rot, gruen, blau)
                                rect.FillRectangle(col, 2 * n, 2 * m, 2, 2)
                            End If
                            If track = 1 Then
                                col.Color = Color.FromArgb(rot3, gruen3, blau3)
                                rect.FillRectangle(col, 2 * n, 2 * m, 2, 2)
                            End If
                        End If
                    End If
                Next
            Next
            ' Copies life2 into life over all of 1..449 by 1..299, so both arrays agree before the
            ' next generation reads life.
            For m = 1 To Höhe
                For n = 1 To Breite
                    life(n, m) = life2(n, m)
                Next
            Next
            ' The bitmap is assigned once per generation so the picture box shows the new frame.
            PictureBox1.Image = bmp
        Next
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Play sees the flag at its next check, after the DoEvents call that delivered this click
        ' returns.
        raus = 1
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' MouseMove keeps painting until MouseUp clears this flag.
        merk = 1
        X = (e.X)
        Y = (e.Y)
        col.Color = Color.FromArgb(rot2, gruen2, blau2)
        rect.FillRectangle(col, X, Y, 2, 2)
        ' Pixel to cell by halving and truncating, for example X = 101, Y = 40 gives cell (50,
        ' 20). The dot is drawn at the raw mouse pixel, not snapped to the cell's 2x2 block, and
        ' only life2 is set.
        If Y > 0 And X > 0 And X < 898 And Y < 598 Then life2(Int(X / 2D), Int(Y / 2D)) = 1
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If merk = 1 Then
            X = (e.X)
            Y = (e.Y)
            col.Color = Color.FromArgb(rot2, gruen2, blau2)
            rect.FillRectangle(col, X, Y, 2, 2)
            If Y > 0 And X > 0 And X < 898 And Y < 598 Then life2(Int(X / 2D), Int(Y / 2D)) = 1
            ' Unlike MouseDown, this assigns the bitmap, so the stroke shows while dragging.
            PictureBox1.Image = bmp
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        merk = 0
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Clears indices 0..299 by 0..449 in both arrays, then paints the whole bitmap in the
        ' background colour.
        For m = 0 To Höhe
            For n = 0 To Breite
                life(n, m) = 0
                life2(n, m) = 0
            Next
        Next
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        PictureBox1.Image = bmp
    End Sub

    ''' <summary>
    ''' Ends the whole application at once through the End statement.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        End
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' Shows the delay Play sleeps between generations.
        TextBox1.Text = (TrackBar1.Value) & "  ms"
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Flips track between -1 and 1. Panel16 turns red while trails are on.
        track = -track
        If track = -1 Then Panel16.BackColor = Color.Maroon
        If track = 1 Then Panel16.BackColor = Color.Red
    End Sub

    ''' <summary>
    ''' Panels 11 to 15 pick the cell colour. Cells already drawn keep their old colour until they
    ''' are repainted.
    ''' </summary>
    Private Sub Panel11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel11.Click
        rot2 = 255
        gruen2 = 55
        blau2 = 5
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
    End Sub

    Private Sub Panel12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel12.Click
        rot2 = 251
        gruen2 = 240
        blau2 = 67
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
    End Sub

    Private Sub Panel13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel13.Click
        rot2 = 5
        gruen2 = 149
        blau2 = 255
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
    End Sub

    Private Sub Panel14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel14.Click
        rot2 = 20
        gruen2 = 40
        blau2 = 180
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
    End Sub

    Private Sub Panel15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel15.Click
        rot2 = 0
        gruen2 = 255
        blau2 = 0
        Panel17.BackColor = Color.FromArgb(rot2, gruen2, blau2)
    End Sub

    ''' <summary>
    ''' Panels 1 to 5 pick the trail colour, used for cells that die while track is 1.
    ''' </summary>
    Private Sub Panel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel1.Click
        rot3 = 67
        gruen3 = 78
        blau3 = 84
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
    End Sub

    Private Sub Panel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel2.Click
        rot3 = 129
        gruen3 = 130
        blau3 = 141
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
    End Sub

    Private Sub Panel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel3.Click
        rot3 = 56
        gruen3 = 67
        blau3 = 103
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
    End Sub

    Private Sub Panel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel4.Click
        rot3 = 81
        gruen3 = 96
        blau3 = 149
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
    End Sub

    Private Sub Panel5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel5.Click
        rot3 = 8
        gruen3 = 98
        blau3 = 128
        Panel18.BackColor = Color.FromArgb(rot3, gruen3, blau3)
    End Sub

    ''' <summary>
    ''' Panels 6 to 10 pick the background and paint it over the whole bitmap, hiding drawn cells.
    ''' The arrays keep those cells, but Play repaints a cell only when it changes, so stable cells
    ''' stay hidden until then.
    ''' </summary>
    Private Sub Panel6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel6.Click
        rot = 60
        gruen = 70
        blau = 78
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
    End Sub

    Private Sub Panel7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel7.Click
        rot = 135
        gruen = 138
        blau = 146
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
    End Sub

    Private Sub Panel8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel8.Click
        rot = 59
        gruen = 74
        blau = 109
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
    End Sub

    Private Sub Panel9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel9.Click
        rot = 89
        gruen = 99
        blau = 155
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
    End Sub

    Private Sub Panel10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel10.Click
        rot = 16
        gruen = 106
        blau = 135
        PictureBox1.BackColor = Color.FromArgb(rot, gruen, blau)
        col.Color = Color.FromArgb(rot, gruen, blau)
        rect.FillRectangle(col, 0, 0, 900, 600)
        Panel19.BackColor = Color.FromArgb(rot, gruen, blau)
    End Sub

End Class
End Namespace
