''' <summary>
''' Reads a log written the way garraLio's data acquisition writes it, and plots it with each
''' plot type through frmGlobal and frmPlot. Needs a display (Xvfb) for the plot windows.
''' </summary>
Public Class DataLogTests

    ''' <summary>
    ''' Path of the generated log, rewritten by every test instance's constructor so that each test
    ''' reads the same 200 samples.
    ''' </summary>
    Private ReadOnly logFile As String

    Public Sub New()
        InitData()
        logFile = Path.Combine(Path.GetTempPath(), "calsaVexTest.csv")
        Using w As New StreamWriter(logFile)
            w.WriteLine("Time (sec),RPM,TPS (%),")
            For i = 0 To 199
                ' Row i holds time i*0.01 s, RPM 1000+20*i and TPS as a sine around 50 with one
                ' decimal, so i=20 gives 0.200, 1400 and i=199 gives 1.990, 4980, and the trailing
                ' comma matches the header's.
                w.WriteLine(Format(i * 0.01, "0.000") & "," & (1000 + i * 20) & "," & Format(50 + 40 * Math.Sin(i / 15), "0.0") & ",")
            Next
            w.WriteLine("")
        End Using
    End Sub

    ' Paints the plot as its window would be painted.
    Private Sub Draw(ByVal plot As frmPlot)
        ' DrawToBitmap renders the form into a bitmap of its own size, so the plot's painting code
        ' runs without a visible window.
        Using bmp As New Bitmap(plot.Width, plot.Height)
            plot.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        End Using
    End Sub

    <Fact>
    Public Sub ReadingALogGivesNamesPointsMinAndMax()
        Assert.True(ReadDataFile(logFile))
        ' ReadDataFile appends to rawData, so the newest log sits at currentFileIndex - 1.
        Dim log = rawData(currentFileIndex - 1)
        Assert.Equal({"Time (sec)", "RPM", "TPS (%)"}, log.name)
        Assert.Equal(200L, log.points)
        ' RPM is lowest at i=0 (1000) and highest at i=199 (1000+199*20=4980), and time ends at
        ' 1.99.
        Assert.Equal(1000.0F, log.min(1))
        Assert.Equal(4980.0F, log.max(1))
        Assert.Equal(1.99F, log.max(0))
        ' The TPS format is taken from how its values were written, with one decimal.
        Assert.Equal("0.0", log.format(2))
    End Sub

    <Fact>
    Public Sub AFileThatIsNotALogIsRefused()
        Dim other = Path.Combine(Path.GetTempPath(), "calsaVexNotALog.txt")
        File.WriteAllText(other, "Name,Value" & vbCrLf & "a,b" & vbCrLf)
        Dim before = currentFileIndex
        Assert.False(ReadDataFile(other))
        ' A refused file must not add an entry to rawData.
        Assert.Equal(before, currentFileIndex)
    End Sub

    <Fact>
    Public Sub EachPlotTypeBuildsAFigureThatFrmPlotDraws()
        Assert.True(ReadDataFile(logFile))
        Dim f = currentFileIndex - 1
        ' Every plot type between these two constants gets a figure of channels 1 and 2 from the
        ' same log.
        For plotType = PLOT_TYPE_SINGLE To PLOT_TYPE_OVERLAY
            Dim n = ShowFigure(MakeFigure(plotType, {f, f}, {1, 2}))
            Draw(myPlot(n))
            Dim fig = myPlot(n).figure
            If plotType = PLOT_TYPE_CROSS Then
                ' the first channel is x for the other one
                Assert.Single(fig.Axis(0).lines)
                Assert.Equal(rawData(f).data(1, 50), fig.Axis(0).lines(0).xData(50))
                Assert.Equal(rawData(f).data(2, 50), fig.Axis(0).lines(0).yData(50))
            Else
                Assert.Equal(If(plotType = PLOT_TYPE_MULTI, 2, 1), fig.Axis.Length)
                For Each ax In fig.Axis
                    ' cursor A starts at 10 percent of 0 to 1.99 s, the sample at 0.20 s
                    For j = 0 To UBound(ax.lines)
                        Assert.Equal(20L, ax.cursor(0).index(j))
                        Assert.Equal(ax.lines(j).yData(20), ax.cursor(0).yData(j))
                        ' Cursor B lands at 90 percent of 1.99 s, 1.791 s, the sample at index
                        ' 179.
                        Assert.Equal(179L, ax.cursor(1).index(j))
                    Next
                Next
                ' The first line of the first axis is RPM, and at index 20 it is 1000+20*20=1400.
                Assert.Equal(1400.0F, fig.Axis(0).cursor(0).yData(0))
            End If
            myPlot(n).Close()
        Next
    End Sub

    <Fact>
    Public Sub ZoomPreviousGoesBackToTheZoomBeforeTheLastOne()
        Assert.True(ReadDataFile(logFile))
        Dim n = ShowFigure(MakeFigure(PLOT_TYPE_SINGLE, {currentFileIndex - 1}, {1}))
        Dim plot = myPlot(n)
        Draw(plot)
        plot.menuZoomIn.PerformClick()
        Draw(plot)
        Dim zoomed = {plot.figure.Axis(0).lines(0).xStartIndex, plot.figure.Axis(0).lines(0).xEndIndex}
        Assert.NotEqual({0L, 199L}, zoomed)
        plot.menuZoomIn.PerformClick()
        Draw(plot)
        ' After two zoom-ins, going back must restore the first zoom's index range, not the full 0
        ' to 199.
        plot.menuZoomOutPrevious.PerformClick()
        Assert.Equal(zoomed, {plot.figure.Axis(0).lines(0).xStartIndex, plot.figure.Axis(0).lines(0).xEndIndex})
        plot.Close()
    End Sub

    <Fact>
    Public Sub ALevelLineBelowZeroGetsAnAxisThatRunsUpward()
        Dim level = Path.Combine(Path.GetTempPath(), "calsaVexLevel.csv")
        ' Three samples all at -5, so the line has no spread of its own.
        File.WriteAllText(level, "Time (sec),Trim (%)," & vbCrLf & "0.000,-5.0," & vbCrLf & "0.010,-5.0," & vbCrLf & "0.020,-5.0," & vbCrLf & vbCrLf)
        Assert.True(ReadDataFile(level))
        Dim n = ShowFigure(MakeFigure(PLOT_TYPE_SINGLE, {currentFileIndex - 1}, {1}))
        Dim plot = myPlot(n)
        ' The axis range must still enclose -5, with room below and above it.
        Assert.True(plot.figure.Axis(0).yMin < -5.0F And plot.figure.Axis(0).yMax > -5.0F)
        plot.Close()
    End Sub

End Class
