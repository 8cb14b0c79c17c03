''' <summary>
''' Window 18: the status bits of the last real-time packet and the event counters, as text.
''' </summary>
Public Class frmStatus

    ''' <summary>
    ''' Index of this window in saveWindow, set to 18 in New.
    ''' </summary>
    Private windowNumber As Integer

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 18

        Text = "System Status"
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If
        ' Position and size are applied only while the window is normal, then the saved state.
        ' UpdateValues fills the text at once when the window is shown.
        WindowState = saveWindow(windowNumber).windowState
        Visible = True
        UpdateValues()
    End Sub

    ' setText when the bits of mask are set in value.
    Private Function bitText(ByVal value As Byte, ByVal mask As Byte, ByVal setText As String, ByVal clearText As String) As String
        ' All bits of mask must be set; with the single-bit masks used here, that means one bit.
        ' Example: status 0x0A with mask 0x08 gives setText.
        Return IIf((value And mask) = mask, setText, clearText)
    End Function

    ' The channel numbers (bit 0 is channel first) whose bit is set, or "None".
    Private Function channelList(ByVal value As Byte, Optional ByVal first As Integer = 1) As String
        Dim list As String = ""
        For bit As Integer = 0 To 7
            ' Example: 0x05 gives "1 3"; with first set to 9, the same value gives "9 11".
            If (value And (1 << bit)) <> 0 Then list &= " " & CStr(bit + first)
        Next
        Return IIf(list = "", "None", list.Trim)
    End Function

    ' One line of counters: the current count and the total of channels first to last.
    Private Function counterLine(ByVal name As String, ByVal counts() As Byte, ByVal totals() As UInt16, ByVal first As Integer, ByVal last As Integer) As String
        ' Names are padded to 24 and each now/total pair is right-aligned in 8, so the columns
        ' line up: a count of 3 and a total of 120 give "   3/120".
        Dim line As String = name.PadRight(24)
        For i As Integer = first To last
            line &= (counts(i).ToString & "/" & totals(i).ToString).PadLeft(8)
        Next
        Return line
    End Function

    ''' <summary>
    ''' Called by the main timer: rewrites the text from realTimeData and the event counters that
    ''' ReadEventCounters filled into engineData. The text is replaced only when it changed, so the
    ''' scroll position holds.
    ''' </summary>
    Public Sub UpdateValues()
        Dim sb As New System.Text.StringBuilder
        ' engineData is a structure (setField boxes it), so this copy fixes its plain fields for
        ' the whole text. Its arrays are still the shared objects.
        Dim ed As engineDataType = engineData
        Dim rt As RealTimeDataType = realTimeData

        ' X2 shows the whole byte as two hex digits before its decoded bits.
        sb.AppendLine("System Status 1      0x" & rt.systemStatus1.ToString("X2"))
        sb.AppendLine("  Hardware           " & bitText(rt.systemStatus1, &H2, "OK", "Failure"))
        sb.AppendLine("  Tables in use      " & bitText(rt.systemStatus1, &H8, "Secondary", "Primary"))
        sb.AppendLine("  Fuel clipped       " & bitText(rt.systemStatus1, &H10, "Yes", "No"))
        sb.AppendLine("  Charge time clip   " & bitText(rt.systemStatus1, &H20, "Yes", "No"))
        sb.AppendLine("  Over current       " & bitText(rt.systemStatus1, &H80, "Yes", "No"))
        sb.AppendLine("System Status 2      0x" & rt.systemStatus2.ToString("X2"))
        sb.AppendLine("Processor 2 Status   0x" & rt.p2SystemStatus.ToString("X2") & "  " & bitText(rt.p2SystemStatus, &H1, "OK", "Check"))
        sb.AppendLine("Crank Status         0x" & rt.p2CrankStatus.ToString("X2") & "  errors " & rt.crankErrorCount & ", total " & rt.totalCrankErrors)
        sb.AppendLine("Injector Faults      " & channelList(rt.p2InjectorStatus))
        sb.AppendLine("Coil Faults          " & channelList(rt.p2CoilStatus))
        ' Not flips the enable bits, so a cleared bit is listed as disabled: 0xFD gives "2". The
        ' second byte is numbered from 9.
        sb.AppendLine("Outputs Disabled     " & channelList(Not rt.digitalOutputEnable1) & " / " & channelList(Not rt.digitalOutputEnable2, 9))
        sb.AppendLine("Sensor High          " & channelList(rt.sensorHighStatus) & "  latched " & channelList(rt.sensorHighStatusLatched))
        sb.AppendLine("Sensor Low           " & channelList(rt.sensorLowStatus) & "  latched " & channelList(rt.sensorLowStatusLatched))
        sb.AppendLine("Other Status         0x" & rt.otherStatus.ToString("X2"))
        sb.AppendLine("Config Status        0x" & rt.p2ConfigStatus1.ToString("X2") & " 0x" & rt.p2ConfigStatus2.ToString("X2") & " 0x" & rt.p2ConfigStatus3.ToString("X2"))
        sb.AppendLine()
        sb.AppendLine("Event Counters (now/total)")
        sb.AppendLine(counterLine("Output Over Current", ed.digitalOutputOverCurrentCounter, ed.digitalOutputOverCurrentCounterTotal, 0, 9))
        sb.AppendLine(counterLine("Injector Over Current", ed.injectorOverCurrentCounter, ed.injectorOverCurrentCounterTotal, 0, 7))
        sb.AppendLine(counterLine("Coil Over Current", ed.coilOverCurrentCounter, ed.coilOverCurrentCounterTotal, 0, 7))
        sb.AppendLine(counterLine("Sensor Out Of Range", ed.sensorOutOfRangeCounters, ed.sensorOutOfRangeCountersTotal, 0, 7))
        ' The blank name keeps the second eight sensor counters (indices 8 to 15) aligned under
        ' the first eight.
        sb.AppendLine(counterLine("", ed.sensorOutOfRangeCounters, ed.sensorOutOfRangeCountersTotal, 8, 15))
        sb.AppendLine(counterLine("Coil/Injector Clipped", ed.coilInjectorClippedCounter, ed.coilInjectorClippedCounterTotal, 0, 1))
        sb.AppendLine("Power On Count          " & ed.powerOnCounter)
        ' String.Join puts every running counter on one line, separated by spaces.
        sb.AppendLine("Running Count           " & String.Join(" ", ed.runningCounter))
        sb.AppendLine("Stuck Injector Count    " & ed.stuckInjectorCounter)

        If TextBox1.Text <> sb.ToString Then TextBox1.Text = sb.ToString
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close, whether or not the user closed it.
        saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so a maximised or minimised size is never
        ' kept.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
End Class
