''' <summary>
''' Chooses which values a data-acquisition log records. There is one check box per named bit of the
''' twelve bytes of engineData.dataAcqSaveList. updateValues is called by SetupWindow, and by
''' frmDataAcquisitionSetup after a channel changes. It fills the current channel names into the
''' templates and sets each box from its bit, with setupFlag raised so the shared handler does not
''' write back. Toggling a box sets or clears only its own bit and sends the setup block with
''' WriteSetupBlock.
''' </summary>
Public Class frmDataAcquisitionChannel

    Dim windowNumber As Integer
    ''' <summary>
    ''' Raised for the whole of updateValues, whose Checked assignments would otherwise reach
    ''' channelCheckChanged and send the setup block once per box.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' What each bit of engineData.dataAcqSaveList(0 to 11) records, in the order frmDataAcquisition
    ''' reads a log's columns. An empty entry is a bit with no channel. {A n}, {F n} and {U n} stand
    ''' for the name of analog channel n, frequency channel n and the input of user table n.
    ''' </summary>
    Dim channelNames() As String = { _
        "RPM", "RPM Rate", "Air Temp", "Coolant Temp", "TPS", "TPS Rate", "MAP", "MAP Rate", _
        "Barometer", "Battery Volt", "Lambda Measured", "Lambda Desired", "Lambda Status", "Lambda STF", "Lambda LTF", "", _
        "Fuel Open Time", "Fuel Duty Cycle", "Fuel Angle", "Accel Comp - Fuel", "Starting Comp - Fuel", "Air Temp Comp - Fuel", "Coolant Temp Comp - Fuel", "Barometer Comp - Fuel", _
        "Map Comp - Fuel", "{U0} Comp - Fuel", "{U1} Comp - Fuel", "{U2} Comp - Fuel", "{U3} Comp - Fuel", "{U4} Comp - Fuel", "{U5} Comp - Fuel", "{U6} Comp - Fuel", _
        "{U7} Comp - Fuel", "Ignition Angle", "Air Temp Comp - Ignition", "Coolant Temp Comp - Ignition", "Barometer Comp - Ignition", "Map Comp - Ignition", "{U0} Comp - Ignition", "{U1} Comp - Ignition", _
        "{U2} Comp - Ignition", "{U3} Comp - Ignition", "{U4} Comp - Ignition", "{U5} Comp - Ignition", "{U6} Comp - Ignition", "{U7} Comp - Ignition", "Traction Control Comp - Ignition", "", _
        "Digital Inputs", "{A0}", "{A1}", "{A2}", "{A3}", "{A4}", "{A5}", "{A6}", _
        "{A7}", "{F0}", "{F1}", "{F2}", "{F3}", "", "", "", _
        "Digital Outputs", "Digital Output Current", "IAC Position", "IAC RPM", "System Temperature", "System Error", "System Status", "", _
        "Driven Wheel Speed #1", "Driven Wheel Speed #2", "Avg Driven Wheel Speed", "Non Driven Wheel Speed #1", "Non Driven Wheel Speed #2", "Avg Non Driven Wheel Speed", "Percent Slip", "Driven Wheel Speed Rate", _
        "Traction Control - Ignition Cut", "Traction Control Desired Slip", "Traction Control Desired Rate", "", "", "", "", "", _
        "siExtra[0]", "siExtra[1]", "siExtra[2]", "siExtra[3]", "uiExtra[0]", "uiExtra[1]", "uiExtra[2]", "uiExtra[3]"}
    ''' <summary>
    ''' One slot per bit. Slots whose name is empty stay Nothing, so every loop over them must check
    ''' for Nothing.
    ''' </summary>
    Dim channelCheck(UBound(channelNames)) As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmDataAcquisitionChannelWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        ' Channels fill three columns of 29 rows, skipping the bits that record nothing.
        Dim position As Integer = 0
        For i As Integer = 0 To UBound(channelNames)
            If channelNames(i) <> "" Then
                channelCheck(i) = New CheckBox
                ' The Tag holds the bit index, which the shared handler reads back from the
                ' sender.
                channelCheck(i).Tag = i
                channelCheck(i).AutoSize = True
                ' The 85 named bits take positions 0 to 84. Position 29 starts the second column
                ' at (240, 10), and the third column holds positions 58 to 84.
                channelCheck(i).Location = New Point(10 + (position \ 29) * 230, 10 + (position Mod 29) * 17)
                Me.Controls.Add(channelCheck(i))
                AddHandler channelCheck(i).CheckedChanged, AddressOf channelCheckChanged
                position += 1
            End If
        Next

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState
        updateValues()
    End Sub

    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the current channel names (analog, frequency and user inputs can be renamed or
    ''' reassigned elsewhere) and checks the bits that are set.
    ''' </summary>
    Public Sub updateValues()
        setupFlag = True
        For i As Integer = 0 To UBound(channelNames)
            If channelCheck(i) IsNot Nothing Then
                Dim text As String = channelNames(i)
                ' n runs to 7 for the analog and user placeholders and stops at 3 for the
                ' frequency ones.
                For n As Integer = 0 To 7
                    text = text.Replace("{A" & n & "}", engineData.analogChannelName(n).nameString)
                    ' "{U0} Comp - Fuel" becomes "U1: " plus the input's name plus " Comp - Fuel".
                    ' A channel number beyond userInputChannelArray leaves the name empty.
                    text = text.Replace("{U" & n & "}", "U" & (n + 1) & ": " & If(engineData.user(n).channel <= UBound(userInputChannelArray), userInputChannelArray(engineData.user(n).channel), ""))
                    If n <= 3 Then text = text.Replace("{F" & n & "}", engineData.frequencyChannelName(n).nameString)
                Next
                ' Trim drops the trailing padding of an eight-character name when the placeholder
                ' is the whole text, as in "{A0}".
                channelCheck(i).Text = text.Trim
                ' Bit i is bit i Mod 8 of byte i \ 8. "Lambda STF", index 13, reads byte 1 with
                ' mask 32; "Digital Outputs", index 64, reads bit 0 of byte 8.
                channelCheck(i).Checked = (engineData.dataAcqSaveList(i \ 8) And (1 << (i Mod 8))) <> 0
            End If
        Next
        setupFlag = False
    End Sub

    Private Sub channelCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim i As Integer = CInt(DirectCast(sender, CheckBox).Tag)
        ' The largest mask is 1 << 7 = 128, so CByte cannot overflow.
        Dim mask As Byte = CByte(1 << (i Mod 8))
        If channelCheck(i).Checked Then
            engineData.dataAcqSaveList(i \ 8) = engineData.dataAcqSaveList(i \ 8) Or mask
        Else
            ' Not mask clears only this bit. For index 13, byte 1 is And-ed with 223.
            engineData.dataAcqSaveList(i \ 8) = engineData.dataAcqSaveList(i \ 8) And (Not mask)
        End If
        ' The setup block is sent on every single toggle.
        WriteSetupBlock()
    End Sub

End Class
