Imports System.Drawing
Imports System.Reflection
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Xunit

' Drives "Life 1" through its own form: the designer's controls, found by name, and the handlers
' they are wired to. The picture is read back from PictureBox1's bitmap, a cell (n, m) at (2n, 2m).
Public Class Form1Tests
    ''' <summary>
    ''' Colours are kept as packed ARGB integers so they compare directly with
    ''' GetPixel(...).ToArgb(); Color.FromArgb with three arguments sets alpha to 255, matching
    ''' opaque bitmap pixels.
    ''' </summary>
    Private Shared ReadOnly CellColour As Integer = Argb(251, 240, 67)
    Private Shared ReadOnly Background As Integer = Argb(60, 70, 78)
    Private Shared ReadOnly TrackColour As Integer = Argb(75, 78, 100)
    ''' <summary>
    ''' Written to TrackBar1 before every Play; the timing assertion accepts from one to ten times
    ''' this value.
    ''' </summary>
    Private Const Delay As Integer = 600

    Private Shared Function Argb(r As Integer, g As Integer, b As Integer) As Integer
        Return Color.FromArgb(r, g, b).ToArgb()
    End Function

    ' Opens the form as the program does; showing it runs Form1_Load.
    Private Shared Function Open() As Form
        Dim f As New Life.Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Calls a protected On... method through reflection so the event fires as if the user had
    ''' acted; a name that is not found leaves GetMethod returning Nothing and the call fails.
    ''' </summary>
    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        c.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ''' <summary>
    ''' Buttons go through PerformClick, which runs their Click handlers synchronously; panels have
    ''' no PerformClick, so their OnClick is raised directly. The lookup is by key in the form's own
    ''' Controls collection.
    ''' </summary>
    Private Shared Sub Click(f As Form, name As String)
        Dim c = f.Controls(name)
        If TypeOf c Is Button Then DirectCast(c, Button).PerformClick() Else Raise(c, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Cell (n, m) is pixel (2n, 2m); cell (200, 100), for example, is pixel (400, 200) of the
    ''' picture box's current Image.
    ''' </summary>
    Private Shared Function Cell(f As Form, n As Integer, m As Integer) As Integer
        Return DirectCast(DirectCast(f.Controls("PictureBox1"), PictureBox).Image, Bitmap).GetPixel(2 * n, 2 * m).ToArgb()
    End Function

    ''' <summary>
    ''' The coordinates are pixels in the picture box, and the left button is always reported as
    ''' held.
    ''' </summary>
    Private Shared Sub Mouse(f As Form, method As String, x As Integer, y As Integer)
        Raise(f.Controls("PictureBox1"), method, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' Presses the mouse on the picture, drags it over the given cells (n, m pairs) and lets go.
    Private Shared Sub Draw(f As Form, ParamArray nm() As Integer)
        ' Down and up both land on the first cell, and each pair, the first included, gets its own
        ' move. Draw(f, 100, 50, 101, 50) sends down (200, 100), moves (200, 100) and (202, 100),
        ' then up (200, 100). An odd count of values overruns nm.
        Mouse(f, "OnMouseDown", 2 * nm(0), 2 * nm(1))
        For i = 0 To nm.Length - 1 Step 2
            Mouse(f, "OnMouseMove", 2 * nm(i), 2 * nm(i + 1))
        Next
        Mouse(f, "OnMouseUp", 2 * nm(0), 2 * nm(1))
    End Sub

    ' Clicks Play with the trackbar at Delay ms. From inside the first generation a Pause click is
    ' posted half a delay later, so Play returns after exactly one generation. Gives the time taken.
    Private Shared Function OneGeneration(f As Form) As Long
        DirectCast(f.Controls("TrackBar1"), TrackBar).Value = Delay
        ' The outer BeginInvoke only runs once the UI thread pumps messages inside Play. The
        ' Task.Delay continuation runs on a pool thread, so the click is marshalled back with a
        ' second BeginInvoke.
        f.BeginInvoke(New MethodInvoker(
            Sub() Task.Delay(Delay \ 2).ContinueWith(
                Sub(t) f.BeginInvoke(New MethodInvoker(Sub() Click(f, "Button3"))))))
        ' PerformClick returns only when Play's handler returns, so the stopwatch covers the whole
        ' generation.
        Dim watch = Diagnostics.Stopwatch.StartNew()
        Click(f, "Button2")
        Return watch.ElapsedMilliseconds
    End Function

    <Fact>
    Public Sub FillRandomPaintsCellsInTheCellColour()
        Using f = Open()
            Click(f, "Button1")
            Dim alive = 0
            For m = 1 To 299
                For n = 1 To 449
                    If Cell(f, n, m) = CellColour Then alive += 1
                Next
            Next
            ' Counts 449 × 299 = 134,251 cells, so the range is roughly 11 to 15 per cent alive.
            Assert.InRange(alive, 15000, 20000)
        End Using
    End Sub

    ' Row 0 and column 0 are outside the grid that Play updates: no hidden cell there may touch row 1.
    <Fact>
    Public Sub FillRandomSeedsOnlyTheGridThatPlayUpdates()
        Using f = Open()
            Click(f, "Button4")
            Click(f, "Button1")
            ' Indexed (m, n) with m 1–2 and n 1–448; index 0 stays unused.
            Dim before(2, 448) As Integer
            For m = 1 To 2
                For n = 1 To 448
                    If Cell(f, n, m) = CellColour Then before(m, n) = 1
                Next
            Next
            OneGeneration(f)
            For n = 1 To 448
                ' Columns wrap: for n = 1, west is 448 and east is 2.
                Dim west = If(n = 1, 448, n - 1), east = If(n = 448, 1, n + 1)
                ' Row 1's northern neighbours in row 0 are left out, so the expected value only
                ' holds when nothing alive lies there.
                Dim sum = before(1, west) + before(1, east) + before(2, west) + before(2, n) + before(2, east)
                ' The first = assigns and the rest compare: birth on three neighbours, survival on
                ' two.
                Dim alive = sum = 3 Or (sum = 2 And before(1, n) = 1)
                Assert.Equal(If(alive, CellColour, Background), Cell(f, n, 1))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PlayRunsConwayGenerationsUntilPauseAndAgain()
        Using f = Open()
            Click(f, "Button4")
            ' A horizontal blinker at columns 100–102 of row 50, with a lone cell at (200, 100)
            ' drawn last.
            Draw(f, 100, 50, 101, 50, 102, 50, 200, 100)
            Assert.InRange(OneGeneration(f), Delay, Delay * 10)
            ' The first generation only takes drawn cells into the grid, so the lone cell is still
            ' painted; it dies one generation later.
            Assert.Equal(CellColour, Cell(f, 200, 100))
            OneGeneration(f)
            ' The blinker has period two: this is its vertical phase in column 101, rows 49–51.
            Assert.Equal({Background, CellColour, Background}, {Cell(f, 100, 50), Cell(f, 101, 50), Cell(f, 102, 50)})
            Assert.Equal({CellColour, CellColour}, {Cell(f, 101, 49), Cell(f, 101, 51)})
            Assert.Equal(Background, Cell(f, 200, 100))
            OneGeneration(f)
            Assert.Equal({CellColour, CellColour, CellColour}, {Cell(f, 100, 50), Cell(f, 101, 50), Cell(f, 102, 50)})
            Assert.Equal({Background, Background}, {Cell(f, 101, 49), Cell(f, 101, 51)})
        End Using
    End Sub

    <Fact>
    Public Sub ColumnsWrapBetween448And1()
        Using f = Open()
            Click(f, "Button4")
            ' The blinker straddles the column wrap, with its centre at column 1.
            Draw(f, 448, 50, 1, 50, 2, 50)
            OneGeneration(f)
            OneGeneration(f)
            Assert.Equal({Background, CellColour, Background}, {Cell(f, 448, 50), Cell(f, 1, 50), Cell(f, 2, 50)})
            Assert.Equal({CellColour, CellColour}, {Cell(f, 1, 49), Cell(f, 1, 51)})
            ' Column 449 must stay background, since the wrap goes from 448 straight to 1.
            Assert.Equal({Background, Background}, {Cell(f, 448, 49), Cell(f, 449, 50)})
            OneGeneration(f)
            Assert.Equal({CellColour, CellColour, CellColour}, {Cell(f, 448, 50), Cell(f, 1, 50), Cell(f, 2, 50)})
            Assert.Equal(Background, Cell(f, 449, 50))
        End Using
    End Sub

    <Fact>
    Public Sub ResetClearsBothGridsAndPaintsTheBackground()
        Using f = Open()
            Click(f, "Button1")
            Draw(f, 10, 10)
            Click(f, "Button4")
            ' A generation after Reset proves neither grid still holds the random or drawn cells.
            OneGeneration(f)
            For m = 1 To 299
                For n = 1 To 449
                    If Cell(f, n, m) <> Background Then Assert.Fail($"cell {n},{m} is not background")
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DelayTrackbarShowsMilliseconds()
        Using f = Open()
            Assert.Equal("50  ms", f.Controls("TextBox1").Text)
            Dim bar = DirectCast(f.Controls("TrackBar1"), TrackBar)
            bar.Value = 250
            ' Setting Value alone does not raise Scroll, so the handler that rewrites TextBox1 is
            ' triggered here.
            Raise(bar, "OnScroll", EventArgs.Empty)
            Assert.Equal("250  ms", f.Controls("TextBox1").Text)
        End Using
    End Sub

    <Fact>
    Public Sub LeaveTracksPaintsDyingCellsInTheTrackColour()
        Using f = Open()
            Click(f, "Button4")
            Click(f, "Button6")
            ' Panel16 shows whether tracks are on: Red after the first Button6 click, Maroon after
            ' the second.
            Assert.Equal(Color.Red, f.Controls("Panel16").BackColor)
            Draw(f, 200, 100)
            OneGeneration(f)
            OneGeneration(f)
            ' The lone cell dies in the second generation and, with tracks on, is painted in the
            ' track colour rather than the background.
            Assert.Equal(TrackColour, Cell(f, 200, 100))
            Click(f, "Button6")
            Assert.Equal(Color.Maroon, f.Controls("Panel16").BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub CellPanelSetsTheColourOfNewCells()
        Using f = Open()
            Click(f, "Panel13")
            Assert.Equal(Argb(5, 149, 255), f.Controls("Panel17").BackColor.ToArgb())
            Click(f, "Button1")
            ' After the fill, row 100 must hold cells in the chosen colour and none in the default
            ' one.
            Assert.Contains(Enumerable.Range(1, 449).Select(Function(n) Cell(f, n, 100)), Function(c) c = Argb(5, 149, 255))
            Assert.DoesNotContain(Enumerable.Range(1, 449).Select(Function(n) Cell(f, n, 100)), Function(c) c = CellColour)
        End Using
    End Sub

    <Fact>
    Public Sub TrackPanelSetsTheTrailColour()
        Using f = Open()
            Click(f, "Button4")
            Click(f, "Panel3")
            Assert.Equal(Argb(56, 67, 103), f.Controls("Panel18").BackColor.ToArgb())
            Click(f, "Button6")
            Draw(f, 200, 100)
            OneGeneration(f)
            OneGeneration(f)
            ' The dead cell takes the trail colour picked from Panel3.
            Assert.Equal(Argb(56, 67, 103), Cell(f, 200, 100))
        End Using
    End Sub

    <Fact>
    Public Sub BackgroundPanelRepaintsThePicture()
        Using f = Open()
            Click(f, "Button1")
            Click(f, "Panel9")
            Dim blue = Argb(89, 99, 155)
            Assert.Equal(blue, f.Controls("PictureBox1").BackColor.ToArgb())
            Assert.Equal(blue, f.Controls("Panel19").BackColor.ToArgb())
            ' Every cell of row 100, including those the fill made alive, is repainted in the new
            ' background.
            Assert.All(Enumerable.Range(1, 449).Select(Function(n) Cell(f, n, 100)), Sub(c) Assert.Equal(blue, c))
        End Using
    End Sub

    <Fact>
    Public Sub DrawnCellsAreAliveAfterTheNextGeneration()
        Using f = Open()
            Click(f, "Button4")
            Draw(f, 150, 60, 151, 60, 150, 61)
            ' This move comes after mouse-up and must paint nothing.
            Mouse(f, "OnMouseMove", 2 * 300, 2 * 200)
            Assert.Equal(Background, Cell(f, 300, 200))
            OneGeneration(f)
            OneGeneration(f)
            ' The fourth corner is born only if the three drawn cells were alive.
            Assert.Equal(CellColour, Cell(f, 151, 61))
            Assert.Equal(Background, Cell(f, 300, 200))
        End Using
    End Sub
End Class
