' Sets up, starts and downloads ECU data acquisition from one form: a frame of combo boxes and a
' text box defines the start trigger, and buttons list, download, erase and format the logged
' files. Each control handler copies its value into frmGlobal.engineData and calls
' frmEthernet.WriteSetupBlock, while setupFlag silences the handlers whenever SetupWindow refills
' the controls. GetDirectoryButton must run before GetFileButton, because it fills the page tables
' a download reads. DecodePage splits each downloaded page into records, DecodeFileHeader builds
' the CSV header and column layout from a file's first page, and DecodeData turns each record into
' one CSV row.
Option Explicit On
Option Strict Off
Imports System.IO
''' <summary>
''' The form shares its state with other code through frmGlobal rather than through parameters:
''' saved window geometry sits in frmGlobal.saveWindow, settings in frmGlobal.engineData, and the
''' directory tables, decoded header values and running time in other frmGlobal members.
''' </summary>
Public Class frmDataAcquisition
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form, and the value written to
    ''' frmGlobal.windowWithFocus while the form is active; the constructor sets it to 21, and
    ''' Deactivate writes 0 to mean that no window has focus.
    ''' </summary>
    Private windowNumber As Integer
#Region "form and frame setup and close "
    ''' <summary>
    ''' True only while SetupWindow runs SetupFrame. Every SelectedIndexChanged and LostFocus
    ''' handler tests it first, so loading the controls from stored values does not run the
    ''' store-and-write path of the handlers.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Group box for the start-trigger controls only; the rate combo, status labels, list and
    ''' buttons sit on the form itself, so moving the frame moves only the trigger controls.
    ''' </summary>
    Private frame As MyFrameBox
    Private channelLabel As Label
    ''' <summary>
    ''' Its SelectedIndex is stored unchanged as engineData.dataAcqStartChannel: 0 is None and 1 to
    ''' 7 are Digital Input #1 to #7.
    ''' </summary>
    Private channelCombo As MyComboBox
    ''' <summary>
    ''' Index 0 is Or and 1 is And, stored unchanged as engineData.dataAcqStartAndOr.
    ''' </summary>
    Private andOrCombo As MyComboBox
    Private andOrLabel As New Label        'needed to add: couldn't get rid of warning
    ''' <summary>
    ''' Index 0 is Greater Than and 1 is Less Than, stored unchanged as
    ''' engineData.dataAcqStartGreaterLess.
    ''' </summary>
    Private greaterLessCombo As MyComboBox
    Private greaterLessLabel As Label
    Private conditionLabel As Label
    ''' <summary>
    ''' Its SelectedIndex is the start condition code itself, which the Select Case blocks compare
    ''' with the frmGlobal DATA_ACQ_START_CONDITION constants, so the item order built in
    ''' updateValues has to follow those constants.
    ''' </summary>
    Private conditionCombo As MyComboBox
    Private valueLabel As Label
    ''' <summary>
    ''' Shows the start threshold in display units. The stored engineData.dataAcqStartValue is in
    ''' ECU units; updateDataAcqStartValue converts it for display and valueTextLostFocus converts
    ''' the entry back.
    ''' </summary>
    Private valueText As MyTextBox
    ''' <summary>
    ''' Sample rate; the index goes straight into engineData.dataAcqUpdateCountMax, and item i is
    ''' labelled 100/(i+1) Hz.
    ''' </summary>
    Private updateRateCombo As MyComboBox
    Private updateRateLabel As Label
    ''' <summary>
    ''' Set by MyCancelButton_Click and polled by the page loop in GetFileButton_Click, where
    ''' Application.DoEvents lets the click run. It also carries a dialog cancel through to the
    ''' final message.
    ''' </summary>
    Private cancelFlag As Boolean
    ''' <summary>
    ''' Set the first time updateStartButton sees event 4 (shown as Armed); until then
    ''' StartButton_Click does nothing.
    ''' </summary>
    Private manualStartEnableFlag As Boolean
    ''' <summary>
    ''' True while a run was started from this form's button; only then can the same button stop it,
    ''' and updateStartButton enables the button during event 5 only in that case.
    ''' </summary>
    Private manualStartFlag As Boolean
    ''' <summary>
    ''' True for the first record after a file header, so DecodeData restarts the elapsed time at
    ''' zero there; DecodePage clears it once that first record has been decoded.
    ''' </summary>
    Private initTimeFlag As Boolean

    ''' <summary>
    ''' Creates the dynamic controls and wires their handlers but loads no items, fonts, positions
    ''' or selections; SetupWindow, through SetupFrame, has to run before the controls show
    ''' anything.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Data Acquisition Setup and Control"
        ' Controls added to Frame use frame coordinates; the ones added to Me use form
        ' coordinates, which is why SetupFrame places the two groups with different numbers.
        Frame = New MyFrameBox()
        Me.Controls.Add(Frame)
        Frame.Text = "Start Configuration "

        channelCombo = New MyComboBox()
        Frame.Controls.Add(channelCombo)
        ' Handlers are attached while the combos are still empty; the first selections are made in
        ' SetupFrame with setupFlag set.
        AddHandler ChannelCombo.SelectedIndexChanged, AddressOf channelCombo_SelectedIndexChanged

        channelLabel = New Label()
        Frame.Controls.Add(channelLabel)
        channelLabel.Text = "Switch"
        channelLabel.AutoSize = True

        ' Added to the form, not the frame, so the Location that SetupFrame gives it is in form
        ' coordinates.
        percentFullLabel = New Label()
        Me.Controls.Add(percentFullLabel)
        percentFullLabel.AutoSize = True

        andOrCombo = New MyComboBox()
        Frame.Controls.Add(andOrCombo)
        AddHandler andOrCombo.SelectedIndexChanged, AddressOf AndOrCombo_SelectedIndexChanged

        andOrLabel = New Label()
        Frame.Controls.Add(andOrLabel)
        andOrLabel.Text = "Logical Operator"
        andOrLabel.AutoSize = True

        conditionCombo = New MyComboBox()
        Frame.Controls.Add(conditionCombo)
        AddHandler conditionCombo.SelectedIndexChanged, AddressOf conditionCombo_SelectedIndexChanged

        conditionLabel = New Label()
        Frame.Controls.Add(conditionLabel)
        conditionLabel.Text = "Parameter"
        conditionLabel.AutoSize = True

        greaterLessCombo = New MyComboBox()
        Frame.Controls.Add(greaterLessCombo)
        AddHandler greaterLessCombo.SelectedIndexChanged, AddressOf greaterLessCombo_SelectedIndexChanged

        greaterLessLabel = New Label()
        Frame.Controls.Add(greaterLessLabel)
        greaterLessLabel.Text = "Relationship"
        greaterLessLabel.AutoSize = True

        valueText = New MyTextBox()
        Frame.Controls.Add(valueText)
        ' The value is taken on LostFocus rather than on each keystroke, so a half-typed number is
        ' never converted or written.
        AddHandler valueText.LostFocus, AddressOf valueTextLostFocus

        valueLabel = New Label()
        Frame.Controls.Add(valueLabel)
        valueLabel.Text = "Value"
        valueLabel.AutoSize = True

        ' Belongs to the form, placed at the top left above the button column.
        updateRateCombo = New MyComboBox()
        Me.Controls.Add(updateRateCombo)
        AddHandler updateRateCombo.SelectedIndexChanged, AddressOf updateRateCombo_selectedIndexChanged

        updateRateLabel = New Label()
        Me.Controls.Add(updateRateLabel)
        updateRateLabel.Text = " Sample Rate"
        updateRateLabel.AutoSize = True

        ' Fixed slot in frmGlobal.saveWindow; any other form that used 21 would share saved
        ' position, size and open state with this one.
        Me.windowNumber = 21  'note  no more than 32 windows, 0-31
        manualStartEnableFlag = False
        manualStartFlag = False
        ' UpdateStatus increments before it picks the dots, so the first busy message after
        ' construction shows two dots.
        loopCounter = 0

    End Sub
    ''' <summary>
    ''' Marks this form as the focused one in frmGlobal.windowWithFocus; Deactivate puts 0 back.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = Me.windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0      'no window selected
    End Sub
    ''' <summary>
    ''' Saves the open flag and window state on closing and, when frmGlobal.overrideDisposeFlag is
    ''' set, turns the close into a hide.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag in saveWindow; other close reasons leave it as it
        ' was.
        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(Me.windowNumber).open = False
        End If

        ' The window state is saved on every close, minimised and maximised included, and
        ' SetupWindow applies it again.
        frmGlobal.saveWindow(Me.windowNumber).windowState = Me.WindowState
        ' Cancelling the close and hiding keeps this instance and its fields alive, so the next
        ' SetupWindow reuses it.
        If (frmGlobal.overrideDisposeFlag) Then
            e.Cancel = True
            Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the form and reloads its controls from stored data, taking position and window state
    ''' from frmGlobal.saveWindow and control values from frmGlobal.engineData.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(Me.windowNumber).open = True
        ' Position and client size are set only while the form is Normal, before the saved state
        ' is applied, matching SaveFormPosition, which records bounds only in Normal state.
        If WindowState = FormWindowState.Normal Then
            Top = frmGlobal.saveWindow(windowNumber).top
            Left = frmGlobal.saveWindow(windowNumber).left
            ' The client area is always reset to 390 by 535, the size the fixed layout in
            ' SetupFrame assumes, even though SaveFormPosition also stores width and height.
            ClientSize = New System.Drawing.Point(390, 535)
        End If
        WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Visible = True
        'now we must setup all objects in the window and frame that the user can change  
        setupFlag = True    'this flag is set so combobox does not invoke changes when they are set 
        ' Each SelectedIndex assignment inside SetupFrame raises a handler; with setupFlag True
        ' they return at once, and clearing it afterwards re-enables user edits.
        Call SetupFrame()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Bounds are stored only in Normal state, so minimising or maximising never overwrites the
    ''' last normal position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If
    End Sub
    ''' <summary>
    ''' ResizeEnd also follows a finished drag of the form, so moves are saved as well as resizes.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()       'repaint the form.
    End Sub
#End Region
#Region "Start Combos "
    ''' <summary>
    ''' Loads every control from frmGlobal.engineData and the font sizes in frmGlobal, lays out the
    ''' frame, list, labels and buttons, then calls UpdateStatus. SetupWindow wraps it in setupFlag
    ''' so the handlers ignore the selections made here.
    ''' </summary>
    Private Sub SetupFrame()
        ' Frame sits below the list and status area, at form y 410.
        Frame.Location = New Point(10, 410)
        channelLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        channelCombo.Width = 100
        channelCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        channelCombo.Items.Clear()
        channelCombo.Items.Add("None")
        ' Items 1 to 7 name digital inputs 1 to 7, so the index equals the input number and index
        ' 0 is None.
        For cnt = 1 To 7
            channelCombo.Items.Add("Digital Input #" & cnt)
        Next
        channelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' The stored channel has to fall within the eight items just added.
        channelCombo.SelectedIndex = frmGlobal.engineData.dataAcqStartChannel

        andOrLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        andOrCombo.Width = 100
        andOrCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        andOrCombo.Items.Clear()
        andOrCombo.Items.Add("Or")
        andOrCombo.Items.Add("And")
        andOrCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' Stored value has to be 0 or 1, the two items above.
        andOrCombo.SelectedIndex = frmGlobal.engineData.dataAcqStartAndOr

        conditionLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        conditionCombo.Width = 130
        conditionCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        conditionCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' Fills the condition items and selects engineData.dataAcqStartCondition; this comes
        ' before updateDataAcqStartValue so the text box uses the same condition.
        updateValues()

        greaterLessLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        greaterLessCombo.Width = 100
        greaterLessCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        greaterLessCombo.Items.Clear()
        greaterLessCombo.Items.Add("Greater Than")
        greaterLessCombo.Items.Add("Less Than")
        greaterLessCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' Stored value has to be 0 or 1.
        greaterLessCombo.SelectedIndex = frmGlobal.engineData.dataAcqStartGreaterLess

        valueLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        valueText.Width = 100
        valueText.TextAlign = HorizontalAlignment.Center

        ' Shows the stored threshold in display units for the selected condition and sets the text
        ' box limits.
        Call updateDataAcqStartValue()

        Dim ySpacing As Integer = 35
        Dim xBoxPosition As Integer

        Frame.Size = New Point(370, 120)
        ' Centres a 100-pixel combo in the 370-pixel frame and shifts it 10 right: (370 - 100) / 2
        ' + 10 = 145, so labels sit at 145 - 110 = 35 and the rows at y 20, 55 and 90.
        xBoxPosition = CInt((Frame.Width - channelCombo.Width) / 2)
        xBoxPosition += 10
        channelLabel.Location = New Point(xBoxPosition - 110, 20 + frmGlobal.LabelToTextBoxOffset)
        channelCombo.Location = New Point(xBoxPosition, 20)
        andOrLabel.Location = New Point(xBoxPosition - 110, 20 + ySpacing * 1 + frmGlobal.LabelToTextBoxOffset)
        andOrCombo.Location = New Point(xBoxPosition, 20 + ySpacing * 1)
        ' The third row packs the parameter combo at x 5 to 135, the relationship combo at 145 to
        ' 245 and the value box at 255 to 355, leaving no room for labels, which are hidden below.
        conditionCombo.Location = New Point(xBoxPosition - 140, 20 + ySpacing * 2)
        greaterLessCombo.Location = New Point(xBoxPosition, 20 + ySpacing * 2)
        valueText.Location = New Point(xBoxPosition + 110, 20 + ySpacing * 2)
        valueLabel.Visible = False
        conditionLabel.Visible = False
        greaterLessLabel.Visible = False

        ' Rate label and combo use form coordinates at the top left, above the button column that
        ' starts at y 60.
        updateRateLabel.Location = New Point(20, 10)
        updateRateLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        updateRateCombo.Location = New Point(20, 30)
        updateRateCombo.Width = 100  'make combos the same size.
        updateRateCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        updateRateCombo.Items.Clear()
        ' Only the index is stored, so the order must stay: index i is 100/(i+1) Hz, e.g. index 2
        ' is 100/3, labelled 33 Hz.
        updateRateCombo.Items.Add("100 Hz")
        updateRateCombo.Items.Add("50 Hz")
        updateRateCombo.Items.Add("33 Hz")
        updateRateCombo.Items.Add("25 Hz")
        updateRateCombo.Items.Add("20 Hz")
        ' Stored rate index has to be 0 to 4, the five items above.
        updateRateCombo.SelectedIndex = frmGlobal.engineData.dataAcqUpdateCountMax
        updateRateCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter


        ' Status text written by UpdateStatus, placed under the list.
        Label1.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        Label1.Location = New Point(140, 320)

        Label2.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        Label2.Location = New Point(140, 25)
        ' Column headings line up with the directory rows, which GetDirectoryButton_Click builds
        ' by passing each number to frmGlobal.pad with widths 6, 8 and 8 in this fixed-pitch font.
        Label2.Text = "  File   Start     End" & vbCrLf & "  Number Page      Page"

        ' Courier New keeps the padded number columns aligned.
        List.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        List.Location = New Point(140, 60)    'make sure no reszing errors
        List.Size = New Point(230, 250)

        Label3.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        Label3.Location = New Point(140, 5)
        ' Initial text for the progress label; GetFileButton_Click shows it and replaces the text
        ' with the page being read.
        Label3.Text = "  Reading Page #####"
        Label3.Visible = False

        percentFullLabel.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        percentFullLabel.Location = New Point(140, 360)


        Label4.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Bold)
        ' Placed from percentFullLabel.Bottom, so percentFullLabel must get its font and location
        ' first.
        Label4.Location = New Point(10, percentFullLabel.Bottom + 10)

        ' Buttons stack down the left column every 65 pixels from y 60: directory at 60, file and
        ' cancel at 125, erase at 190, start at 255 and format at 320.
        Dim buttonSpacing As Single = 65
        MyCancelButton.AutoSize = True
        MyCancelButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        MyCancelButton.Text = "Cancel File" & vbCrLf & "Transfer"

        GetDirectoryButton.Location = New Point(20, 60)
        GetDirectoryButton.Size = New Point(100, 40)
        GetDirectoryButton.Height = 40
        GetDirectoryButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        MyCancelButton.Location = New Point(20, 60 + buttonSpacing * 1)
        ' MyCancelButton and GetFileButton share one position; SetupEnable shows the cancel button
        ' only while the file buttons are disabled during a download.
        GetFileButton.Location = New Point(20, 60 + buttonSpacing * 1)
        GetFileButton.Size = New Point(100, 40)
        MyCancelButton.Size = New Point(100, 40)
        GetFileButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        EraseFilesButton.Location = New Point(20, 60 + buttonSpacing * 2)
        EraseFilesButton.Size = New Point(100, 40)
        EraseFilesButton.Text = "Erase"
        EraseFilesButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        StartButton.Location = New Point(20, 60 + buttonSpacing * 3)
        StartButton.Size = New Point(100, 40)
        StartButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        BulkButton.Location = New Point(20, 60 + buttonSpacing * 4)
        BulkButton.Size = New Point(100, 40)
        BulkButton.Text = "Format" & vbCrLf & "(68 seconds)"
        BulkButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        ' Sets the status text and button states from the current event code once layout is done.
        Call UpdateStatus()
    End Sub
#End Region
#Region "Start Frame Control "
    ''' <summary>
    ''' Turns engineData.dataAcqStartValue, held in ECU units, into display text for the current
    ''' condition and sets valueText's myMinValue and myMaxValue for that unit. It only reads
    ''' engineData, so callers must store a new value or condition before calling it.
    ''' </summary>
    Private Sub updateDataAcqStartValue()
        Dim data As Single
        With valueText
            Select Case frmGlobal.engineData.dataAcqStartCondition
                ' No condition: the box is blanked and the limits set by an earlier condition
                ' stay.
                Case frmGlobal.DATA_ACQ_START_CONDITION_NOTHING
                    .Text = ""
                Case frmGlobal.DATA_ACQ_START_CONDITION_RPM
                    ' RPM, like the frequency conditions below, is stored as a plain number and
                    ' shown without conversion.
                    .Text = frmGlobal.engineData.dataAcqStartValue.ToString("F0")
                    .myMaxValue = 30000
                    .myMinValue = 0
                Case frmGlobal.DATA_ACQ_START_CONDITION_TPS
                    ' TPS goes through frmGlobal.EcuUnitsToPercent, shown to one decimal within 0
                    ' to 100.
                    data = frmGlobal.EcuUnitsToPercent(CType(frmGlobal.engineData.dataAcqStartValue, UShort))
                    .Text = data.ToString("F1")
                    .myMaxValue = 100
                    .myMinValue = 0
                Case frmGlobal.DATA_ACQ_START_CONDITION_MAP
                    data = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.dataAcqStartValue)
                    .Text = data.ToString("F1")
                    ' MAP goes through frmGlobal.EcuUnitsToPressure; the 0 to 300 limit applies to
                    ' both pressure units.
                    .myMaxValue = 300         'convert to the dispay set.
                    .myMinValue = 0
                ' Both temperature conditions, air through coolant, share one conversion and the
                ' -40 to 300 limits.
                Case frmGlobal.DATA_ACQ_START_CONDITION_AIR To frmGlobal.DATA_ACQ_START_CONDITION_WATER      'current temp
                    data = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.dataAcqStartValue)
                    .Text = data.ToString("F0")
                    .myMinValue = -40
                    .myMaxValue = 300
                ' Analog inputs 1 to 7 are shown in volts with two decimals, limited to 0 to 5.
                Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_1 To frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_7
                    data = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.dataAcqStartValue)
                    .Text = data.ToString("F2")
                    .myMinValue = 0
                    .myMaxValue = 5
                ' Analog 8 alone has a 0 to 22 range; the same 22 is passed in
                ' defaultDataAcqStartValue and valueTextLostFocus, and the three places have to
                ' agree.
                Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_8
                    data = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.dataAcqStartValue)
                    .Text = data.ToString("F2")
                    .myMinValue = 0
                    .myMaxValue = 22
                Case frmGlobal.DATA_ACQ_START_CONDITION_FREQ_1 To frmGlobal.DATA_ACQ_START_CONDITION_FREQ_4
                    .Text = (frmGlobal.engineData.dataAcqStartValue).ToString("F0")
                    .myMaxValue = 6000
                    .myMinValue = 0
                ' Any condition code outside the known constants shows -99 and leaves the limits
                ' unchanged.
                Case Else
                    .Text = "-99"
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Picks a starting threshold in ECU units after the condition changes, since the old value
    ''' belongs to another condition's units. It writes engineData only;
    ''' conditionCombo_SelectedIndexChanged then calls WriteSetupBlock and updateDataAcqStartValue.
    ''' </summary>
    Private Sub defaultDataAcqStartValue()
        With valueText
            Select Case frmGlobal.engineData.dataAcqStartCondition
                Case frmGlobal.DATA_ACQ_START_CONDITION_NOTHING
                    frmGlobal.engineData.dataAcqStartValue = 0
                Case frmGlobal.DATA_ACQ_START_CONDITION_RPM
                    frmGlobal.engineData.dataAcqStartValue = 1000
                Case frmGlobal.DATA_ACQ_START_CONDITION_TPS
                    ' 100 percent converted by frmGlobal.PercentToEcuUnits and narrowed to Short
                    ' like the other branches.
                    frmGlobal.engineData.dataAcqStartValue = CType(frmGlobal.PercentToEcuUnits(100), Short)
                Case frmGlobal.DATA_ACQ_START_CONDITION_MAP
                    ' The MAP default follows the active unit: 14 when systemPressureType is 0,
                    ' which updateValues labels psi, and 100 otherwise, labelled kPa.
                    If (frmGlobal.engineData.systemPressureType = 0) Then
                        frmGlobal.engineData.dataAcqStartValue = frmGlobal.PressureToEcuUnits(14)
                    Else
                        frmGlobal.engineData.dataAcqStartValue = frmGlobal.PressureToEcuUnits(100)
                    End If
                Case frmGlobal.DATA_ACQ_START_CONDITION_AIR To frmGlobal.DATA_ACQ_START_CONDITION_WATER      'current temp
                    ' Both temperature conditions default to 68 before conversion by
                    ' frmGlobal.TemperatureToEcuUnits.
                    frmGlobal.engineData.dataAcqStartValue = frmGlobal.TemperatureToEcuUnits(68)
                Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_1 To frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_7
                    ' 3 V for analog 1 to 7, with 5 as the second argument, matching the 0 to 5
                    ' limit in updateDataAcqStartValue.
                    frmGlobal.engineData.dataAcqStartValue = CType(frmGlobal.VoltsToEcuUnits(3, 5), Short)
                Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_8
                    ' 8 V with 22 as the second argument, as analog 8 uses in all three methods.
                    frmGlobal.engineData.dataAcqStartValue = CType(frmGlobal.VoltsToEcuUnits(8, 22), Short)
                Case frmGlobal.DATA_ACQ_START_CONDITION_FREQ_1 To frmGlobal.DATA_ACQ_START_CONDITION_FREQ_4
                    frmGlobal.engineData.dataAcqStartValue = 100
                Case Else
                    frmGlobal.engineData.dataAcqStartValue = 0
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Converts the typed value back to ECU units for the current condition and, only when that
    ''' differs from the stored value, stores it, redisplays it and calls WriteSetupBlock. The
    ''' redisplay shows the value after the round trip through ECU units, so the box can show a
    ''' slightly different number than was typed.
    ''' </summary>
    Private Sub valueTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            Dim valueToStore As Short

            With valueText
                Select Case frmGlobal.engineData.dataAcqStartCondition
                    Case frmGlobal.DATA_ACQ_START_CONDITION_NOTHING
                        valueToStore = 0
                    Case frmGlobal.DATA_ACQ_START_CONDITION_RPM
                        valueToStore = CType(.myValue, Short)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_TPS
                        ' Percent and volt conversions are narrowed to Short as in
                        ' defaultDataAcqStartValue, so both paths produce comparable stored
                        ' values.
                        valueToStore = CType(frmGlobal.PercentToEcuUnits(.myValue), Short)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_MAP
                        valueToStore = frmGlobal.PressureToEcuUnits(.myValue)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_AIR To frmGlobal.DATA_ACQ_START_CONDITION_WATER      'current temp
                        valueToStore = frmGlobal.TemperatureToEcuUnits(.myValue)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_1 To frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_7
                        valueToStore = CType(frmGlobal.VoltsToEcuUnits(.myValue, 5), Short)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_ANALOG_8
                        valueToStore = CType(frmGlobal.VoltsToEcuUnits(.myValue, 22), Short)
                    Case frmGlobal.DATA_ACQ_START_CONDITION_FREQ_1 To frmGlobal.DATA_ACQ_START_CONDITION_FREQ_4
                        valueToStore = CType(.myValue, Short)
                    Case Else
                        valueToStore = 0
                End Select
            End With

            ' Leaving the box with no change in ECU units writes nothing, so tabbing through the
            ' form sends no setup block.
            If (valueToStore <> frmGlobal.engineData.dataAcqStartValue) Then
                frmGlobal.engineData.dataAcqStartValue = valueToStore
                ' engineData is updated first because updateDataAcqStartValue reads its value from
                ' there.
                updateDataAcqStartValue()
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the other combo handlers: ignore while setupFlag is set, skip when the index
    ''' equals the stored value, otherwise store the index as a Byte and call WriteSetupBlock.
    ''' </summary>
    Private Sub greaterLessCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If (frmGlobal.engineData.dataAcqStartGreaterLess <> greaterLessCombo.SelectedIndex) Then
                frmGlobal.engineData.dataAcqStartGreaterLess = CType(greaterLessCombo.SelectedIndex, Byte)
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The rate index 0 to 4 is stored as is; the Hz labels are only text.
    ''' </summary>
    Private Sub updateRateCombo_selectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If (frmGlobal.engineData.dataAcqUpdateCountMax <> updateRateCombo.SelectedIndex) Then
                frmGlobal.engineData.dataAcqUpdateCountMax = CType(updateRateCombo.SelectedIndex, Byte)
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A new condition makes the old threshold meaningless, so the order is: store the condition,
    ''' load its default value, write the block carrying both, then refresh the text box and its
    ''' limits for the new unit.
    ''' </summary>
    Private Sub conditionCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If (frmGlobal.engineData.dataAcqStartCondition <> conditionCombo.SelectedIndex) Then
                frmGlobal.engineData.dataAcqStartCondition = CType(conditionCombo.SelectedIndex, Byte)
                Call defaultDataAcqStartValue()
                frmEthernet.WriteSetupBlock()
                Call updateDataAcqStartValue()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the channel index 0 to 7 only when it differs from the stored one.
    ''' </summary>
    Private Sub channelCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If (frmGlobal.engineData.dataAcqStartChannel <> channelCombo.SelectedIndex) Then
                frmGlobal.engineData.dataAcqStartChannel = CType(channelCombo.SelectedIndex, Byte)
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores 0 for Or or 1 for And only when it differs from the stored one.
    ''' </summary>
    Private Sub AndOrCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If (frmGlobal.engineData.dataAcqStartAndOr <> andOrCombo.SelectedIndex) Then
                frmGlobal.engineData.dataAcqStartAndOr = CType(andOrCombo.SelectedIndex, Byte)
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
#End Region
#Region "Data Access - Buttons"
    ''' <summary>
    ''' Reads the file directory and rebuilds List plus the start and end page tables
    ''' GetFileButton_Click uses. Each directory entry is a file's end page; files lie back to back,
    ''' the first starting at page 0 and each later one at the previous end + 1, and 65535 ends the
    ''' list.
    ''' </summary>
    Private Sub GetDirectoryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetDirectoryButton.Click

        Dim filecounter As Integer
        Dim startPage As Integer
        Dim endPage As Integer
        Dim endOfListFlag As Boolean

        If (frmEthernet.ReadDataAcqDirectory() = True) Then  'reads file start and end page into array frmGlobal.dataAcquisitionDirectory
            List.Items.Clear()
            endOfListFlag = False
            filecounter = 0
            startPage = 0
            endPage = 0
            While (endOfListFlag = False)
                ' End marker; when it is the first entry the list shows No Files Found, otherwise
                ' the rows already added stand.
                If (frmGlobal.dataAcquisitionDirectory(filecounter) = 65535) Then
                    endOfListFlag = True
                    If (filecounter = 0) Then
                        List.Items.Add("No Files Found")
                    End If
                Else
                    ' Example: entries 99, 250, 65535 give file 1 as pages 0 to 99 and file 2 as
                    ' pages 100 to 250, then stop.
                    endPage = frmGlobal.dataAcquisitionDirectory(filecounter)
                    List.Items.Add(frmGlobal.pad(Format(filecounter + 1, "0"), 6) & _
                           frmGlobal.pad(Format(startPage, "0"), 8) & _
                           frmGlobal.pad(Format(endPage, "0"), 8))
                    ' List row n and table slot n describe the same file, which
                    ' GetFileButton_Click relies on when it indexes these tables with
                    ' SelectedIndices.
                    frmGlobal.dataAcquisitionFileStart(filecounter) = CType(startPage, UInt16)
                    frmGlobal.dataAcquisitionFileEnd(filecounter) = CType(endPage, UInt16)
                    startPage = endPage + 1
                End If
                filecounter = filecounter + 1
                ' At most 101 entries, indices 0 to 100, are read when no end marker appears.
                If filecounter > 100 Then endOfListFlag = True
            End While
        Else
            ' After a failed read the page tables keep whatever an earlier read left in them.
            List.Items.Clear()
            List.Items.Add("Directory Read Error")
        End If
    End Sub
    ''' <summary>
    ''' Acts only once updateStartButton has seen event 4. In event 4 (Armed) it starts the run and
    ''' notes that this form started it; in event 5 (Running) it stops the run only if this form
    ''' started it.
    ''' </summary>
    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartButton.Click
        If manualStartEnableFlag = True Then
            If (frmGlobal.dataAcquisitionEvent = 4) Then
                manualStartFlag = True
                frmEthernet.DataAcqStartStop()
            End If

            ' This test reads frmGlobal.dataAcquisitionEvent again after any DataAcqStartStop call
            ' above, so it sees whatever value that call left.
            If (frmGlobal.dataAcquisitionEvent = 5) Then
                If (manualStartFlag = True) Then
                    frmEthernet.DataAcqStartStop()
                    manualStartFlag = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets button text and enabled states from frmGlobal.dataAcquisitionEvent; UpdateStatus calls
    ''' it on every refresh. The four file buttons are enabled in every event except 5, 0, 18 and
    ''' 19.
    ''' </summary>
    Public Sub updateStartButton()
        Select Case frmGlobal.dataAcquisitionEvent
            Case 4
                StartButton.Text = "Manual Start"
                StartButton.Enabled = True

                BulkButton.Enabled = True
                EraseFilesButton.Enabled = True
                GetDirectoryButton.Enabled = True
                GetFileButton.Enabled = True
                manualStartEnableFlag = True
            ' During a run the stop button works only when this form started the run; a run
            ' started any other way cannot be stopped here.
            Case 5
                StartButton.Text = "Manual Stop"
                If manualStartFlag = True Then
                    StartButton.Enabled = True
                Else
                    StartButton.Enabled = False
                End If

                BulkButton.Enabled = False
                EraseFilesButton.Enabled = False
                GetDirectoryButton.Enabled = False
                GetFileButton.Enabled = False
            ' 0 and the Wait for Format and Wait for Erase events, 18 and 19, disable every button
            ' while they last.
            Case 0, 18, 19 'in case I forget to add the event.
                BulkButton.Enabled = False
                EraseFilesButton.Enabled = False
                GetDirectoryButton.Enabled = False
                GetFileButton.Enabled = False
                StartButton.Enabled = False
            ' Max Files and Max Pages, 16 and 17, keep the file buttons but disable Start.
            Case 16   'should never enter this.
                BulkButton.Enabled = True
                EraseFilesButton.Enabled = True
                GetDirectoryButton.Enabled = True
                GetFileButton.Enabled = True
                StartButton.Enabled = False
            Case 17   'should never enter this.
                BulkButton.Enabled = True
                EraseFilesButton.Enabled = True
                GetDirectoryButton.Enabled = True
                GetFileButton.Enabled = True
                StartButton.Enabled = False
            ' Any other event, Stop and Off included, enables every button; StartButton keeps the
            ' text the last case set, and its clicks act only in events 4 and 5.
            Case Else
                BulkButton.Enabled = True
                EraseFilesButton.Enabled = True
                GetDirectoryButton.Enabled = True
                GetFileButton.Enabled = True
                StartButton.Enabled = True
        End Select
        ' Always hides the cancel button; a download shows it through SetupEnable(False), and the
        ' next status refresh hides it again.
        MyCancelButton.Visible = False

    End Sub


    ''' <summary>
    ''' After a Yes answer, clears the list, whose rows no longer match the stored files, and calls
    ''' frmEthernet.DataAcqErase; its result lands in gotData and is not used further.
    ''' </summary>
    Private Sub EraseFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EraseFilesButton.Click
        Dim msgBoxAnswer As myMsgBoxAnswer
        Dim gotData As Boolean

        msgBoxAnswer = frmMain.myMsgBox("Are you sure you want to erase all data?", myMsgBoxType.YesNo)
        If (msgBoxAnswer = myMsgBoxAnswer.Yes) Then
            List.Items.Clear()
            gotData = frmEthernet.DataAcqErase()
        End If
    End Sub


    ''' <summary>
    ''' Same sequence as erase but calls frmEthernet.DataAcqBulkErase; UpdateStatus shows Wait for
    ''' Format (event 18) with the red busy warning while the status reports it.
    ''' </summary>
    Private Sub BulkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BulkButton.Click
        Dim msgBoxAnswer As myMsgBoxAnswer
        Dim gotData As Boolean

        msgBoxAnswer = frmMain.myMsgBox("Are you sure you want to format? All data will be erased.", myMsgBoxType.YesNo)
        If (msgBoxAnswer = myMsgBoxAnswer.Yes) Then
            List.Items.Clear()

            gotData = frmEthernet.DataAcqBulkErase()
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the shared condition names so their units follow systemPressureType and
    ''' systemTempType, reloads conditionCombo and selects the stored condition. Being public it can
    ''' be called after a unit change; the handler's equality check keeps re-selecting the stored
    ''' index from writing anything.
    ''' </summary>
    Public Sub updateValues()

        Dim x As Integer

        'synch with control.h
        frmGlobal.dataAcqStartConditionArray(0) = "Nothing"
        frmGlobal.dataAcqStartConditionArray(1) = "RPM"
        frmGlobal.dataAcqStartConditionArray(2) = "TPS (%)"
        ' 0 selects psi, anything else kPa; the same rule picks the MAP default in
        ' defaultDataAcqStartValue.
        If (frmGlobal.engineData.systemPressureType = 0) Then
            frmGlobal.dataAcqStartConditionArray(3) = "MAP (psi)"
        Else
            frmGlobal.dataAcqStartConditionArray(3) = "MAP (kPa)"
        End If
        If (frmGlobal.engineData.systemTempType = 0) Then
            frmGlobal.dataAcqStartConditionArray(4) = "Air Temp (" & frmGlobal.myDegChar & "F)"
            frmGlobal.dataAcqStartConditionArray(5) = "Coolant Temp (" & frmGlobal.myDegChar & "F)"
        Else
            frmGlobal.dataAcqStartConditionArray(4) = "Air Temp (" & frmGlobal.myDegChar & "C)"
            frmGlobal.dataAcqStartConditionArray(5) = "Coolant Temp (" & frmGlobal.myDegChar & "C)"
        End If
        frmGlobal.dataAcqStartConditionArray(6) = "Analog #1 (V)"
        frmGlobal.dataAcqStartConditionArray(7) = "Analog #2 (V)"
        frmGlobal.dataAcqStartConditionArray(8) = "Analog #3 (V)"
        frmGlobal.dataAcqStartConditionArray(9) = "Analog #4 (V)"
        frmGlobal.dataAcqStartConditionArray(10) = "Analog #5 (V)"
        frmGlobal.dataAcqStartConditionArray(11) = "Analog #6 (V)"
        frmGlobal.dataAcqStartConditionArray(12) = "Analog #7 (V)"
        frmGlobal.dataAcqStartConditionArray(13) = "Analog #8 (V)"
        frmGlobal.dataAcqStartConditionArray(14) = "Frequency #1 (Hz)"
        frmGlobal.dataAcqStartConditionArray(15) = "Frequency #2 (Hz)"
        frmGlobal.dataAcqStartConditionArray(16) = "Frequency #3 (Hz)"
        frmGlobal.dataAcqStartConditionArray(17) = "Frequency #4 (Hz)"

        conditionCombo.Items.Clear()
        ' One item per array slot from 0 to its upper bound, so item index equals condition code.
        For x = 0 To UBound(frmGlobal.dataAcqStartConditionArray)
            conditionCombo.Items.Add(frmGlobal.dataAcqStartConditionArray(x))
        Next
        ' The stored condition has to fall within the items just added.
        conditionCombo.SelectedIndex = frmGlobal.engineData.dataAcqStartCondition

    End Sub
    ''' <summary>
    ''' Polls status through frmEthernet.DataAcqStatus, then refreshes the fill percentage, button
    ''' states, status text and busy warning from frmGlobal. Each call also advances the dot
    ''' animation, so repeated calls make the busy dots move.
    ''' </summary>
    Public Sub UpdateStatus()
        Dim adapterError As Boolean
        Dim changingValueFlag As Boolean = False
        Dim percentFlag As Boolean = True
        Dim statusText As String

        ' loopCounter runs 1, 2, 3, 4, 0 and repeats, which selects 2, 3, 4, 5 and 1 dots below.
        loopCounter += CType(1, Byte)
        If (loopCounter = 5S) Then
            loopCounter = 0S
        End If

        ' True takes the empty branch; False only prints a debug message, and everything below is
        ' still drawn from frmGlobal.
        adapterError = frmEthernet.DataAcqStatus()
        ' The current page is scaled against 2^15 - 1 = 32767 pages: page 16384 gives 16384 /
        ' 32767 * 100 = 50.0 percent.
        dataAcqPercentFull = CType((frmGlobal.realTimeData.dataAcqPage / (2 ^ 15 - 1)) * 100, Single)
        percentFullLabel.Text = "Percent Full: " & dataAcqPercentFull.ToString("F1") & " (%)"
        ' Button states come from the same event code, set before the status text.
        updateStartButton()

        If (adapterError = True) Then
        Else
            Debug.Print("sfmStatus Error")
        End If

        statusText = ""
        ' Each code maps to a fixed text; Error, Max Files, Max Pages and the two wait states also
        ' hide the percentage.
        Select Case frmGlobal.dataAcquisitionEvent
            Case 1
                statusText = "Read Directory"
            Case 2
                statusText = "Write Directory"
            Case 3
                statusText = "Find Next File"
            Case 4
                statusText = "Armed"
            Case 5
                ' Running adds the current page number.
                statusText = "Running - Current Page " & CType(frmGlobal.realTimeData.dataAcqPage, UInt32)
            Case 6
                statusText = "Stop"
            Case 7
                statusText = "Error"
                percentFlag = False
            Case 8
                statusText = "Off"
            Case 16
                statusText = "Max Files"
                percentFlag = False
            Case 17
                statusText = "Max Pages"
                percentFlag = False
            Case 18
                statusText = "Wait for Format"
                percentFlag = False
                changingValueFlag = True
            Case 19
                statusText = "Wait for Erase"
                percentFlag = False
                changingValueFlag = True
            Case 20   'Verify next file
                statusText = "Verify Next File"
            Case Else
                ' Unknown codes read as Offline while the ECU is not online, otherwise as Hardware
                ' Error.
                If (Not frmGlobal.ecuOnline) Then
                    statusText = "Offline"
                Else
                    statusText = "Hardware Error"
                End If
        End Select

        Dim periodsText As String
        ' Bit 0 of dataAcquisitionSfmStatus gates the busy warning, which appears in red only
        ' during Wait for Format or Wait for Erase; in every other case Label4 is blank.
        If ((frmGlobal.dataAcquisitionSfmStatus And 1) = 1) Then
            Select Case loopCounter
                Case 0
                    periodsText = "."
                Case 1
                    periodsText = ".."
                Case 2
                    periodsText = "..."
                Case 3
                    periodsText = "...."
                Case 4
                    periodsText = "....."
                Case Else
                    periodsText = ""
            End Select
            If (changingValueFlag) Then
                Label4.Text = "Flash Memory Busy (do NOT power off the ECU)" & periodsText
                Label4.ForeColor = Color.Red
            Else
                Label4.Text = ""
                Label4.ForeColor = Color.Black
            End If
        Else
            Label4.Text = ""
        End If

        Label1.Text = "Data Acquisition Status: " & vbCrLf & statusText
        ' The percentage hides for the states flagged above and shows again for all others.
        percentFullLabel.Visible = percentFlag
    End Sub
    ''' <summary>
    ''' Downloads the files selected in List to CSV. Each file's pages come from the tables
    ''' GetDirectoryButton_Click filled, are read one at a time with up to nine attempts per page,
    ''' and are decoded by DecodePage into one StreamWriter; a final message reports cancel, success
    ''' or possible data loss.
    ''' </summary>
    Private Sub GetFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetFileButton.Click
        Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
        Dim fileString As String = ""
        Dim fileName As String
        Dim existsFlag As Boolean
        Dim cnt As Integer
        Dim ext As String
        Dim period As Integer
        Dim dialogAns As Windows.Forms.DialogResult
        Dim startPage As UInt16
        Dim endPage As UInt16
        Dim multFlag As Boolean
        Dim msgBoxAnswer As myMsgBoxAnswer
        Dim page As UInt16
        Dim continueFlag As Boolean
        Dim newLineText As String = ""
        Dim newFileFlag As Boolean = False
        Dim errorCount As UInt16
        Dim writeFileFlag As Boolean
        Dim errorFlag As Boolean

        ' With nothing selected only a prompt appears; rows exist only after the directory has
        ' been read.
        If (List.SelectedIndices.Count > 0) Then
            SaveFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
            SaveFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
            SaveFileDialog1.DefaultExt = ".csv"
            ' The dialog's own overwrite prompt is off because each output name, numbered ones
            ' included, is checked below with FileExists and asked about separately.
            SaveFileDialog1.OverwritePrompt = False
            SaveFileDialog1.FilterIndex = 1
            dialogAns = SaveFileDialog1.ShowDialog(Me)
            If (dialogAns = Windows.Forms.DialogResult.OK) Then
                If (SaveFileDialog1.FileName <> "") Then
                    cancelFlag = False
                    fileString = SaveFileDialog1.FileName
                    ' The chosen folder becomes frmGlobal.startUpDirectory, so the next dialog
                    ' opens there.
                    frmGlobal.startUpDirectory = Path.GetDirectoryName(fileString)
                    ext = ".csv"
                    ' With several files the chosen name loses its .csv and each file gets _N.csv,
                    ' N being the row number shown: choosing run.csv with rows 1 and 3 selected
                    ' writes run_1.csv and run_3.csv.
                    If (List.SelectedIndices.Count > 1) Then   'append File number
                        period = fileString.IndexOf(".csv")  'find file name
                        If (period >= 0) Then
                            fileString = Mid$(fileString, 1, period)   'strip file name
                        End If
                    End If
                    For cnt = 0 To List.SelectedIndices.Count - 1
                        If List.SelectedIndices.Count = 1 Then
                            fileName = SaveFileDialog1.FileName
                            newLineText = "File saved to: " + vbCrLf + fileName
                        Else
                            fileName = fileString + "_" + CType(List.SelectedIndices.Item(cnt) + 1, String) + ext
                            newLineText = "Files saved to: " + vbCrLf + fileString + "_##" + ext
                        End If
                        ' Kept so DecodeFileHeader can name the file in its error message.
                        fileNameSave = fileName
                        writeFileFlag = True
                        existsFlag = frmGlobal.FileExists(fileName)
                        ' A No answer skips only this file; the other selected files still
                        ' download.
                        If (existsFlag) Then
                            msgBoxAnswer = frmMain.myMsgBox("File " & fileName & " already exists!" & vbCrLf & "Do you want to replace it?", myMsgBoxType.YesNo)
                            If (msgBoxAnswer <> myMsgBoxAnswer.Yes) Then
                                writeFileFlag = False
                            End If
                        End If
                        If (writeFileFlag = True) Then
                            Try
                                ' Using closes the file even when the exception filter below
                                ' catches a write failure.
                                Using sw As New StreamWriter(fileName)
                                    ' SelectedIndices(cnt) indexes the page tables directly
                                    ' because GetDirectoryButton_Click fills List rows and table
                                    ' slots in the same order.
                                    startPage = frmGlobal.dataAcquisitionFileStart(List.SelectedIndices.Item(cnt))
                                    endPage = frmGlobal.dataAcquisitionFileEnd(List.SelectedIndices.Item(cnt))
                                    ' multFlag True marks the first page, which DecodePage treats
                                    ' as the file header only.
                                    multFlag = True
                                    ' frmMain.Timer1 stays off until the last file is done;
                                    ' DoEvents below processes messages, so a running timer would
                                    ' fire between page reads.
                                    frmMain.Timer1.Enabled = False
                                    frmMain.Cursor = Cursors.WaitCursor
                                    page = startPage
                                    ' cancelFlag is cleared per file, so Cancel ends the file in
                                    ' progress.
                                    cancelFlag = False
                                    continueFlag = False
                                    errorCount = 0S

                                    Label3.Visible = True
                                    ' Disables the file buttons and shows MyCancelButton; DoEvents
                                    ' repaints before the first blocking read.
                                    SetupEnable(False)
                                    Application.DoEvents()
                                    While (continueFlag = False) And (cancelFlag = False)
                                        If errorCount > 0 Then
                                            Label3.Text = "  Reading Page " & page.ToString("F0") & " attempt " & CType(errorCount + 1, String)
                                        Else
                                            Label3.Text = "  Reading Page " & page.ToString("F0")
                                        End If

                                        ' The low byte of errorCount goes with each read: 0 on a
                                        ' first attempt, 1 to 8 on retries.
                                        If (frmEthernet.ReadDataAcqPage(page, frmGlobal.LowByteUI(errorCount)) = True) Then   'reads from sdcard to Vadapter
                                            ' DecodePage returns True only when a header page
                                            ' lacks its signature; that ends this file, and
                                            ' DecodeFileHeader has already shown a message.
                                            errorFlag = DecodePage(multFlag, sw)
                                            If errorFlag Then
                                                continueFlag = True
                                            End If
                                            multFlag = False
                                            page += CType(1, UInt16)
                                            errorCount = 0S
                                            ' Pages are inclusive, so the loop ends after endPage:
                                            ' pages 100 to 250 take 151 successful reads.
                                            If (page = endPage + 1) Then
                                                continueFlag = True
                                            End If
                                        Else
                                            Debug.Print("error Count " & errorCount.ToString & " page " & page.ToString())
                                            errorCount += CType(1, UInt16)
                                            ' After nine failed attempts the page is skipped and
                                            ' newFileFlag set, so the final message reports
                                            ' possible data loss instead of success.
                                            If (errorCount > 8) Then
                                                page += CType(1, UInt16)
                                                errorCount = 0
                                                newFileFlag = True
                                            End If
                                        End If
                                        ' Lets the Cancel click and repaints run between pages;
                                        ' without it cancelFlag could not change inside the loop.
                                        Application.DoEvents()
                                    End While
                                    sw.Close()
                                End Using
                            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                                newFileFlag = True
                                frmMain.myMsgBox("File " & fileName & " could not be written!", myMsgBoxType.Critical)
                            End Try
                        End If
                    Next
                    ' Cursor and timer are restored once, after the last selected file.
                    frmMain.Cursor = Cursors.Default
                    frmMain.Timer1.Enabled = True
                Else
                    cancelFlag = False
                End If
            Else
                ' A dialog cancel is reported the same way as a Cancel click.
                cancelFlag = True
            End If
            Label3.Visible = False
            If (cancelFlag = True) Then
                frmMain.myMsgBox("File Transfer Canceled!", myMsgBoxType.Critical)
            Else
                ' A missing header signature was already reported, so no second message appears.
                If Not errorFlag Then
                    ' Success needs the last file's page counter past its end page and no skipped
                    ' page or write failure in any file, since newFileFlag is never cleared during
                    ' the run.
                    If ((page = endPage + 1) And (newFileFlag = False)) Then
                        frmMain.myMsgBox("File Transfer Success! " + vbCrLf + vbCrLf + newLineText + vbCrLf, myMsgBoxType.Ok)
                    Else
                        frmMain.myMsgBox("File Transfer Error!" + vbCrLf + "Possible loss of data", myMsgBoxType.Critical)
                    End If
                End If
            End If
        Else
            frmMain.myMsgBox("Please Select a file!", myMsgBoxType.Ok)
        End If
    End Sub
    ''' <summary>
    ''' Enables or disables the four file buttons together and shows MyCancelButton exactly while
    ''' they are disabled. Start stays off either way; updateStartButton sets it from the event
    ''' code.
    ''' </summary>
    Private Sub SetupEnable(ByVal flag As Boolean)
        BulkButton.Enabled = flag
        EraseFilesButton.Enabled = flag
        GetFileButton.Enabled = flag
        GetDirectoryButton.Enabled = flag
        StartButton.Enabled = False  'needs to be updated elsewhere always off here
        MyCancelButton.Visible = Not flag
    End Sub
    ''' <summary>
    ''' Decodes one page already loaded into frmGlobal.dataAcquisitionPage and writes CSV lines to
    ''' sw. With headerFlag True the page is parsed only as the file header; otherwise it is cut
    ''' into records of dataAcquisitionListCount * 2 bytes, each passed to DecodeData. Returns True
    ''' only when a header page lacks its signature.
    ''' </summary>
    Private Function DecodePage(ByVal headerFlag As Boolean, ByVal sw As StreamWriter) As Boolean
        ' 257-byte work buffer, indices 0 to 256, refilled for the header or for each record.
        Dim x(256) As Byte
        Dim index As Integer
        Dim ptr As Integer
        Dim z As Integer
        Dim writeDataBuffer As String   'string to write to file as row
        Dim extendedHeaderFound As Boolean
        Dim newHeaderFound As Boolean

        newHeaderFound = False
        If (headerFlag = True) Then
            ' The first record after this header restarts the elapsed time.
            initTimeFlag = True
            For cnt = 0 To 255
                x(cnt) = frmGlobal.dataAcquisitionPage(cnt)
            Next
            writeDataBuffer = DecodeFileHeader(x)
            ' An empty header string means the signature check failed; the empty line is still
            ' written before the method returns True.
            If (writeDataBuffer = "") Then
                newHeaderFound = True
            End If
            sw.WriteLine(writeDataBuffer)
            ptr = 0
            ' The header page holds no records, so the record loop is skipped.
            extendedHeaderFound = True
        Else
            extendedHeaderFound = False
            ptr = 0
        End If
        If (newHeaderFound = True) Then
            extendedHeaderFound = True
        End If
        ' Each pass copies one record, fills the rest of the buffer with 255, decodes it and
        ' advances ptr by the record size.
        While (Not extendedHeaderFound)  'not extended header
            index = 0
            For cnt = ptr To ptr + frmGlobal.dataAcquisitionListCount * 2
                x(index) = frmGlobal.dataAcquisitionPage(cnt)
                index += 1
            Next
            ' The 255 filler keeps bytes left from a longer earlier record out of this one.
            For z = index To UBound(x)
                x(z) = 255
            Next
            ptr += frmGlobal.dataAcquisitionListCount * 2
            ' Empty records are dropped: DecodeData returns an empty string when the first eight
            ' buffer bytes are all 255.
            writeDataBuffer = DecodeData(x, initTimeFlag)
            ' Cleared after the first record whatever it held, an empty one included.
            initTimeFlag = False
            If (writeDataBuffer <> "") Then
                sw.WriteLine(writeDataBuffer)
            End If
            ' Stops when no full record is left: with a list count of 5 the record is 10 bytes,
            ' records start at 0, 10, ..., 240, and after the one at 240 ptr is 250, above 256 -
            ' 10 = 246, so 25 records are decoded.
            If (ptr > (256 - frmGlobal.dataAcquisitionListCount * 2)) Then
                extendedHeaderFound = True
            End If
        End While
        ' Ordinary pages always return False here.
        Return newHeaderFound
    End Function
#End Region
#Region "Data Decoding"
    ''' <summary>
    ''' Parses a file's first page: checks the &amp;HAA, &amp;H55 signature, stores save list,
    ''' units, names, calibrations and lambda settings in frmGlobal, and builds the CSV header. It
    ''' also resets and counts dataAcquisitionListCount, which DecodePage uses as the record size;
    ''' DecodeData reads words in the same save list bit order, so both methods must test the bits
    ''' identically and in the same sequence.
    ''' </summary>
    Private Function DecodeFileHeader(ByVal x() As Byte) As String
        Dim myString As String = ""

        ' Count starts at 1 for the time word that begins every record.
        frmGlobal.dataAcquisitionListCount = 1   'always one for time

        If (x(0) = &HAA) And (x(1) = &H55) Then
            myString += "Time (sec),"
            frmGlobal.dataAcquisitionFileNumber = x(2)
            ' The 12 save list bytes come from x(3) to x(14); each set bit later adds one stored
            ' word to every record.
            frmGlobal.dataAcquisitionSaveList(0) = x(3)
            frmGlobal.dataAcquisitionSaveList(1) = x(4)
            frmGlobal.dataAcquisitionSaveList(2) = x(5)
            frmGlobal.dataAcquisitionSaveList(3) = x(6)
            frmGlobal.dataAcquisitionSaveList(4) = x(7)
            frmGlobal.dataAcquisitionSaveList(5) = x(8)
            frmGlobal.dataAcquisitionSaveList(6) = x(9)
            frmGlobal.dataAcquisitionSaveList(7) = x(10)
            frmGlobal.dataAcquisitionSaveList(8) = x(11)
            frmGlobal.dataAcquisitionSaveList(9) = x(12)
            frmGlobal.dataAcquisitionSaveList(10) = x(13)
            frmGlobal.dataAcquisitionSaveList(11) = x(14)

            ' Bytes 15 and 16 give the pressure and temperature units of the logged data, 0 giving
            ' the psi and F column names; bytes 19 and 20 are not read.
            frmGlobal.dataAcquisitionPressureType = x(15)
            frmGlobal.dataAcquisitionTemperatureType = x(16)
            frmGlobal.dataAcquisitionAnalogEnable = x(17)
            frmGlobal.dataAcquisitionFrequencyEnable = x(18)

            Dim index As Integer
            ' Per-channel blocks start at byte 21. Analog channels take 16 bytes each, 8 name
            ' bytes then scale and offset bytes alternating, so eight channels end at 21 + 128 =
            ' 149.
            index = 21
            For cnt2 = 0 To 7
                For cnt = 0 To 7 'analog 1-8 names
                    frmGlobal.dataAcquisitionAnalogName(cnt2).nameArray(cnt) = x(index)
                    index += 1
                Next
                frmGlobal.dataAcquisitionAnalogName(cnt2).nameString = frmGlobal.ByteArrayToString(frmGlobal.dataAcquisitionAnalogName(cnt2).nameArray)
                ' Scale and offset bytes are interleaved: scale byte 0, offset byte 0, scale byte
                ' 1 and so on, each set of four becoming a Single through
                ' frmGlobal.ByteArrayToSingle.
                For cnt = 0 To 3  'analog offset/scale
                    frmGlobal.dataAcquisitionAnalogScale(cnt2).calArray(cnt) = x(index)
                    frmGlobal.dataAcquisitionAnalogOffset(cnt2).calArray(cnt) = x(index + 1)
                    index += 2
                Next
                frmGlobal.dataAcquisitionAnalogScale(cnt2).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataAcquisitionAnalogScale(cnt2).calArray)
                frmGlobal.dataAcquisitionAnalogOffset(cnt2).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataAcquisitionAnalogOffset(cnt2).calArray)
            Next

            ' Frequency channels take 12 bytes each, 8 name bytes then 4 scale bytes, so four of
            ' them end at 149 + 48 = 197.
            For cnt2 = 0 To 3
                For cnt = 0 To 7 'frequency 1-4 names
                    frmGlobal.dataAcquisitionFrequencyName(cnt2).nameArray(cnt) = x(index)
                    index += 1
                Next
                frmGlobal.dataAcquisitionFrequencyName(cnt2).nameString = frmGlobal.ByteArrayToString(frmGlobal.dataAcquisitionFrequencyName(cnt2).nameArray)
                For cnt = 0 To 3  'frequency scale
                    frmGlobal.dataAcquisitionFrequencyScale(cnt2).calArray(cnt) = x(index)
                    index += 1
                Next
                frmGlobal.dataAcquisitionFrequencyScale(cnt2).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataAcquisitionFrequencyScale(cnt2).calArray)
            Next
            ' One byte is skipped, so the eight user type and channel pairs fill bytes 198 to 213.
            index += 1

            For cnt = 0 To 7
                frmGlobal.dataAcquisitionUserType(cnt) = x(index)
                frmGlobal.dataAcquisitionUserChannel(cnt) = x(index + 1)
                index += 2
            Next
            ' Byte 214 is skipped; the lambda display type is byte 215, the primary ratio 216 and
            ' 217, the secondary ratio 218 and 219, and the table choice 220.
            frmGlobal.dataAcquisitionLambdaDisplayType = x(index + 1)
            ' Ratios are big-endian hundredths: bytes 5 and 190 give (5 * 256 + 190) / 100 =
            ' 14.70.
            frmGlobal.dataAcquisitionLambdaPrimaryStochRatio = CType(((x(index + 2) * 256) + x(index + 3)) / 100, Single)
            frmGlobal.dataAcquisitionLambdaSecondaryStochRatio = CType(((x(index + 4) * 256) + x(index + 5)) / 100, Single)
            frmGlobal.dataAcquisitionUseSecondaryTables = x(index + 6)
            Debug.Print("lambda " & frmGlobal.dataAcquisitionLambdaDisplayType & " " & frmGlobal.dataAcquisitionLambdaPrimaryStochRatio.ToString("F2") & " " & frmGlobal.dataAcquisitionLambdaSecondaryStochRatio.ToString("F2") & " " & frmGlobal.dataAcquisitionUseSecondaryTables)

            ''header data setup by saveList in events ****************************************************************
            If ((frmGlobal.dataAcquisitionSaveList(0) And 1) <> 0) Then
                ' From here each set save list bit appends its column name with a trailing comma
                ' and adds one to the list count, in the same bit order DecodeData reads the
                ' record words.
                myString += "RPM,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 2) <> 0) Then
                myString += "RPM Rate (RPM/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 4) <> 0) Then
                myString += "Air Temp "
                If (frmGlobal.dataAcquisitionTemperatureType = 0) Then
                    myString += "(F),"
                Else
                    myString += "(C),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 8) <> 0) Then
                myString += "Coolant Temp "
                If (frmGlobal.dataAcquisitionTemperatureType = 0) Then
                    myString += "(F),"
                Else
                    myString += "(C),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 16) <> 0) Then
                myString += "TPS (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 32) <> 0) Then
                myString += "TPS Rate (%/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 64) <> 0) Then
                myString += "MAP "
                If (frmGlobal.dataAcquisitionPressureType = 0) Then
                    myString += "(psi),"
                Else
                    myString += "(kpa),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 128) <> 0) Then
                myString += "MAP Rate "
                If (frmGlobal.dataAcquisitionPressureType = 0) Then
                    myString += "(psi/sec),"
                Else
                    myString += "(kpa/sec),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 1) <> 0) Then
                myString += "Barometer "
                If (frmGlobal.dataAcquisitionPressureType = 0) Then
                    myString += "(psi),"
                Else
                    myString += "(kpa),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 2) <> 0) Then
                myString += "Battery Volt (V),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 4) <> 0) Then
                myString += "Lambda Measured,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 8) <> 0) Then
                myString += "Lambda Desired,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H10I) <> 0) Then
                myString += "Lambda Status,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H20) <> 0) Then
                myString += "Lambda STF (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H40S) <> 0) Then
                myString += "Lambda LTF (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H80S) <> 0) Then
                ' Bits without a real column still get a numbered name and still count, because
                ' DecodeData still steps over their word; for several of them it writes -99.0.
                myString += "1 (80),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 1) <> 0) Then
                myString += "Fuel Open Time (ms),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 2) <> 0) Then
                myString += "Fuel Duty Cycle (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 4) <> 0) Then
                myString += "Fuel Angle (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 8) <> 0) Then
                myString += "Accel Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H10I) <> 0) Then
                myString += "Starting Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H20) <> 0) Then
                myString += "Air Temp Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H40S) <> 0) Then
                myString += "Coolant Temp Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H80S) <> 0) Then
                myString += "Barometer Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 1) <> 0) Then
                myString += "Map Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 2) <> 0) Then
                ' The U1 to U8 names index frmGlobal.userInputChannelArray with the user channel
                ' bytes read from this header.
                myString += "U1: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(0), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 4) <> 0) Then
                myString += "U2: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(1), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 8) <> 0) Then
                myString += "U3: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(2), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H10I) <> 0) Then
                myString += "U4: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(3), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H20) <> 0) Then
                myString += "U5: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(4), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H40S) <> 0) Then
                myString += "U6: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(5), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H80S) <> 0) Then
                myString += "U7: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(6), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 1) <> 0) Then
                myString += "U8: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(7), Integer)) & " Compensation - Fuel (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 2) <> 0) Then
                myString += "Ignition Angle (DBTDC),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 4) <> 0) Then
                myString += "Air Temp Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 8) <> 0) Then
                myString += "Coolant Temp Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H10I) <> 0) Then
                myString += "Barometer Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H20) <> 0) Then
                myString += "Map Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H40S) <> 0) Then
                myString += "U1: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(0), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H80S) <> 0) Then
                myString += "U2: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(1), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 1) <> 0) Then
                myString += "U3: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(2), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 2) <> 0) Then
                myString += "U4: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(3), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 4) <> 0) Then
                myString += "U5: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(4), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 8) <> 0) Then
                myString += "U6: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(5), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H10I) <> 0) Then
                myString += "U7: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(6), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H20) <> 0) Then
                myString += "U8: " & frmGlobal.userInputChannelArray(CType(frmGlobal.dataAcquisitionUserChannel(7), Integer)) & " Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H40S) <> 0) Then
                myString += "Traction Control Compensation - Ignition (deg),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H80S) <> 0) Then
                myString += "5 (80),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            ' One stored word and one count, but eight columns, Digital Input #1 to #8, matching
            ' the eight bits DecodeData writes.
            If ((frmGlobal.dataAcquisitionSaveList(6) And 1) <> 0) Then
                For cnt = 0 To 7
                    myString += "Digital Input #" & cnt + 1 & ","
                Next
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 2) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(0).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 4) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(1).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 8) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(2).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H10I) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(3).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H20) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(4).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H40S) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(5).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H80S) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(6).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 1) <> 0) Then
                myString += frmGlobal.dataAcquisitionAnalogName(7).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 2) <> 0) Then
                myString += frmGlobal.dataAcquisitionFrequencyName(0).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 4) <> 0) Then
                myString += frmGlobal.dataAcquisitionFrequencyName(1).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 8) <> 0) Then
                myString += frmGlobal.dataAcquisitionFrequencyName(2).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H10I) <> 0) Then
                myString += frmGlobal.dataAcquisitionFrequencyName(3).nameString + ","
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H20) <> 0) Then
                myString += "7 (20),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H40S) <> 0) Then
                myString += "7 (40),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H80S) <> 0) Then
                myString += "7 (80),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            ' One word and one count but ten columns, matching the eight bits of the first byte
            ' and two of the second in DecodeData.
            If ((frmGlobal.dataAcquisitionSaveList(8) And 1) <> 0) Then
                For cnt = 0 To 9
                    myString += "Digital Output #" & cnt + 1 & ","
                Next
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 2) <> 0) Then
                myString += "Digital Output Current (A),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 4) <> 0) Then
                myString += "IAC Position,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 8) <> 0) Then
                myString += "IAC RPM,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H10I) <> 0) Then
                myString += "System Temperature "
                If (frmGlobal.dataAcquisitionTemperatureType = 0) Then
                    myString += "(F),"
                Else
                    myString += "(C),"
                End If
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H20) <> 0) Then
                myString += "System Error,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            ' One word and one count but four columns: the status byte plus three flags from the
            ' second byte.
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H40S) <> 0) Then
                myString += "System Status,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
                myString += "Charge Time Clip,"
                myString += "Open Time Clip,"
                myString += "Coil OverCurrent,"
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H80S) <> 0) Then
                myString += "8 (80),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 1) <> 0) Then
                myString += "Driven Wheel Speed #1 (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 2) <> 0) Then
                myString += "Driven Wheel Speed #2 (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 4) <> 0) Then
                myString += "Avg Driven Wheel Speed (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 8) <> 0) Then
                myString += "Non Driven Wheel Speed #1 (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H10I) <> 0) Then
                myString += "Non Driven Wheel Speed #2 (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H20) <> 0) Then
                myString += "Avg Non Driven Wheel Speed (ft/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H40S) <> 0) Then
                myString += "Percent Slip,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H80S) <> 0) Then
                myString += "Driven Wheel Speed Rate of Change (ft/sec/sec),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 1) <> 0) Then
                myString += "Traction Control Compenstation - Ignition Cut (%),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 2) <> 0) Then
                myString += "Traction Control Desired Percent Slip,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 4) <> 0) Then
                myString += "Traction Control Desired Wheel Speed Rate of Change,"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 8) <> 0) Then
                myString += "10 (08),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H10I) <> 0) Then
                myString += "10 (10),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H20) <> 0) Then
                myString += "10 (20),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H40S) <> 0) Then
                myString += "10 (40),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H80S) <> 0) Then
                myString += "10 (80),"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 1) <> 0) Then
                myString += "siExtra[0],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 2) <> 0) Then
                myString += "siExtra[1],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 4) <> 0) Then
                myString += "siExtra[2],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 8) <> 0) Then
                myString += "siExtra[3],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H10I) <> 0) Then
                myString += "uiExtra[0],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H20) <> 0) Then
                myString += "uiExtra[1],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H40S) <> 0) Then
                myString += "uiExtra[2],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H80S) <> 0) Then
                myString += "uiExtra[3],"
                frmGlobal.dataAcquisitionListCount += CType(1, Byte)
            End If
        Else
            ' Without the signature a message names fileNameSave, and the empty result makes
            ' DecodePage end this file.
            frmMain.myMsgBox("File Error! " + fileNameSave, myMsgBoxType.Critical)
            myString = ""
        End If
        Return myString
    End Function
    ''' <summary>
    ''' In display type 1, multiplies a decoded lambda by the ratio read from the file header, the
    ''' secondary one when dataAcquisitionUseSecondaryTables is 1 and the primary one otherwise; any
    ''' other display type returns the value unchanged. Example: 1.000 with a primary ratio of 14.70
    ''' gives 14.70.
    ''' </summary>
    Public Function fixLambda(ByVal data As Single) As Single
        If frmGlobal.dataAcquisitionLambdaDisplayType = 1 Then   'lambda
            If frmGlobal.dataAcquisitionUseSecondaryTables = 1 Then
                fixLambda = data * frmGlobal.dataAcquisitionLambdaSecondaryStochRatio
            Else
                fixLambda = data * frmGlobal.dataAcquisitionLambdaPrimaryStochRatio
            End If
        Else
            fixLambda = data
        End If
    End Function
    ''' <summary>
    ''' Converts one record into a CSV row. Unsigned words are read big-endian as x(ptr) * 256 +
    ''' x(ptr + 1), the others through frmEthernet.SignedIntConversion, then scaled per column. ptr
    ''' starts after the 2-byte time and moves 2 for every set save list bit, so the list from
    ''' DecodeFileHeader fixes where each value lies.
    ''' </summary>
    Public Function DecodeData(ByVal x() As Byte, ByVal initTimeFlag As Boolean) As String
        Dim word As Single
        Dim byteByByte As Single
        Dim rtnString As String
        Dim ptr As Integer
        Dim tempByte As Byte
        Dim emptyPageFlag As Boolean

        emptyPageFlag = False
        ' Any of the first eight bytes differing from 255 sets the flag and lets the record be
        ' decoded; all 255 yields an empty string.
        For cnt = 0 To 7
            If x(cnt) <> 255 Then  'differentiate between uninitialized and zero.
                emptyPageFlag = True
            End If
        Next
        If (emptyPageFlag = True) Then
            'time always on
            word = x(0) * 256 + x(1)
            ' First record after a header: time restarts at 0 and this counter becomes the
            ' reference for the next difference.
            If initTimeFlag Then
                frmGlobal.dataAcquisitionTime = 0
                frmGlobal.dataAcquisitionTcnt = word
                frmGlobal.dataAcquisitionTcntOld = frmGlobal.dataAcquisitionTcnt
            Else
                frmGlobal.dataAcquisitionTcnt = word
                ' Counts since the previous record, wrapped at 16 bits: old 65000 and new 500 give
                ' 500 - 65000 = -64500, plus 65536 = 1036 counts, adding 1036 / 375000 = 0.00276
                ' seconds.
                byteByByte = frmGlobal.dataAcquisitionTcnt - frmGlobal.dataAcquisitionTcntOld
                frmGlobal.dataAcquisitionTcntOld = frmGlobal.dataAcquisitionTcnt
                If (byteByByte < 0) Then
                    byteByByte = 65536.0! + byteByByte
                End If
                frmGlobal.dataAcquisitionTime = frmGlobal.dataAcquisitionTime + (byteByByte / 375000)
            End If
            ' Time accumulates in frmGlobal.dataAcquisitionTime across the records and pages of
            ' one file and is written to three decimals.
            rtnString = Format$(frmGlobal.dataAcquisitionTime, "0.000") & ","
            ptr = 2
            ' Unsigned RPM: bytes 11 and 184 give 11 * 256 + 184 = 3000.
            If ((frmGlobal.dataAcquisitionSaveList(0) And 1) <> 0) Then ''confirm with dataAcquisitionInitializeList
                word = x(ptr) * 256 + x(ptr + 1)
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 16) <> 0) Then
                ' TPS in tenths: bytes 3 and 232 give 1000 / 10 = 100.0.
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 32) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 64) <> 0) Then
                ' MAP in hundredths: bytes 5 and 220 give 1500 / 100 = 15.00; barometer and
                ' battery below use the same scale.
                word = (x(ptr) * 256 + x(ptr + 1)) / 100
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(0) And 128) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 1) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 100
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 2) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 100
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            ' Lambda in thousandths, then fixLambda: bytes 3 and 232 give 1.000, printed as 1.00
            ' or, in display type 1, times the header ratio.
            If ((frmGlobal.dataAcquisitionSaveList(1) And 4) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 1000
                word = fixLambda(word)
                rtnString += Format$(word, "F2") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And 8) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 1000
                word = fixLambda(word)
                rtnString += Format$(word, "F2") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H10I) <> 0) Then
                ' Only the high byte holds the status; the low byte is stepped over with the word.
                word = x(ptr)
                rtnString += Format$(word, "F0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H20S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "F1") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "F1") & ","
                ptr += 2
            End If
            ' Prints -99.0 but still steps over its word so the later columns stay aligned.
            If ((frmGlobal.dataAcquisitionSaveList(1) And &H80S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 1) <> 0) Then 'fuel pulse width
                ' Fuel open time in signed hundredths; duty cycle below uses the same scale
                ' printed to one decimal.
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 100
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 100
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            ' Fuel compensations are tenths printed as whole numbers; the ignition values from
            ' save list 4 bit 2 onward keep one decimal.
            If ((frmGlobal.dataAcquisitionSaveList(2) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H10I) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H20S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(2) And &H80S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 1) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H10I) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H20) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(3) And &H80S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 1) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H10I) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H20) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(4) And &H80S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 1) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H10I) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H20) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(5) And &H80S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            ' Digital inputs are the eight bits of the high byte, lowest first: 5 gives
            ' 1,0,1,0,0,0,0,0.
            If ((frmGlobal.dataAcquisitionSaveList(6) And 1) <> 0) Then
                word = x(ptr)
                For cnt = 0 To 7
                    ' tempByte is 2 to the power cnt, 1 through 128.
                    tempByte = CType(System.Math.Pow(2, CDbl(cnt)), Byte)
                    If (CType(word, Integer) And tempByte) <> 0 Then
                        rtnString += "1,"
                    Else
                        rtnString += "0,"
                    End If
                Next
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 2) <> 0) Then
                ' Analog: raw thousandths as volts, minus the header offset, times the header
                ' scale: raw 2500 with offset 0.5 and scale 2 gives (2.5 - 0.5) * 2 = 4.00.
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(0).calValue) * frmGlobal.dataAcquisitionAnalogScale(0).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 4) <> 0) Then
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(1).calValue) * frmGlobal.dataAcquisitionAnalogScale(1).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And 8) <> 0) Then
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(2).calValue) * frmGlobal.dataAcquisitionAnalogScale(2).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H10I) <> 0) Then
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(3).calValue) * frmGlobal.dataAcquisitionAnalogScale(3).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H20) <> 0) Then
                ' Analog 5 and 7 switch on engineData.userTempEnable, the current setting rather
                ' than a value from the file header. When it is set, the word is read as tenths
                ' and, with temperature type 1, converted as (t - 32.2) * 5 / 9, so 77.0 gives
                ' 24.89.
                If frmGlobal.engineData.userTempEnable > 0 Then
                    word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                    If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                        word = CType((word - 32.2) * 5 / 9, Single)
                    End If
                Else
                    word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(4).calValue) * frmGlobal.dataAcquisitionAnalogScale(4).calValue, Single)  ''analog input 0-5V with offset and Calibration
                End If
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H40S) <> 0) Then
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(5).calValue) * frmGlobal.dataAcquisitionAnalogScale(5).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(6) And &H80S) <> 0) Then
                If frmGlobal.engineData.userTempEnable > 0 Then
                    word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                    If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                        word = CType((word - 32.2) * 5 / 9, Single)
                    End If
                Else
                    word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(6).calValue) * frmGlobal.dataAcquisitionAnalogScale(6).calValue, Single)  ''analog input 0-5V with offset and Calibration
                End If
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 1) <> 0) Then
                word = CType(((x(ptr) * 256 + x(ptr + 1)) / 1000 - frmGlobal.dataAcquisitionAnalogOffset(7).calValue) * frmGlobal.dataAcquisitionAnalogScale(7).calValue, Single)  ''analog input 0-5V with offset and Calibration
                rtnString += Format$(word, "0.00") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 2) <> 0) Then
                ' Frequency: converted word divided by 5 times the header scale: 500 with scale 1
                ' gives 100.0.
                word = CType(frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 5 * frmGlobal.dataAcquisitionFrequencyScale(0).calValue, Single)
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 4) <> 0) Then
                word = CType(frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 5 * frmGlobal.dataAcquisitionFrequencyScale(1).calValue, Single)
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And 8) <> 0) Then
                word = CType(frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 5 * frmGlobal.dataAcquisitionFrequencyScale(2).calValue, Single)
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H10I) <> 0) Then
                word = CType(frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 5 * frmGlobal.dataAcquisitionFrequencyScale(3).calValue, Single)
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            ' These two bits have placeholder names in the header but are still decoded, as
            ' unsigned tenths.
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H20) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H40S) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(7) And &H80S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 1) <> 0) Then
                ' Digital outputs: all eight bits of the first byte, then bits 0 and 1 of the
                ' second, ten columns from one word.
                word = x(ptr)  ''two sets of values in digOut, read together.
                For cnt = 0 To 7
                    tempByte = CType(System.Math.Pow(2, CDbl(cnt)), Byte)
                    If (CType(word, Integer) And tempByte) <> 0 Then
                        rtnString += "1,"
                    Else
                        rtnString += "0,"
                    End If
                Next
                word = x(ptr + 1)
                For cnt = 0 To 1
                    tempByte = CType(System.Math.Pow(2, CDbl(cnt)), Byte)
                    If (CType(word, Integer) And tempByte) <> 0 Then
                        rtnString += "1,"
                    Else
                        rtnString += "0,"
                    End If
                Next
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 2) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 4) <> 0) Then
                ' 301 gives 150.5.
                word = (x(ptr) * 256 + x(ptr + 1)) / 2     'iac divided by 2.
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And 8) <> 0) Then
                word = x(ptr) * 256 + x(ptr + 1)
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H10I) <> 0) Then
                ' System temperature: raw * 0.002349 - 50.09, then, with temperature type 0, * 9 /
                ' 5 + 32.2; raw 32000 gives 75.168 - 50.09 = 25.078, then 77.34, printed as 77.
                word = (x(ptr) * 256 + x(ptr + 1)) * 0.002349 - 50.09 'from format.h
                If frmGlobal.dataAcquisitionTemperatureType = 0 Then
                    word = word * 9 / 5 + 32.2
                End If
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H20) <> 0) Then
                word = x(ptr)
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            ' High byte printed as a number, then bits &H20, &H40 and &H80 of the low byte as
            ' three 0 or 1 columns, matching the four names in the header.
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H40S) <> 0) Then
                word = x(ptr)
                rtnString += Format$(word, "0") & ","
                tempByte = x(ptr + 1)
                If (CType(tempByte, Integer) And &H20) <> 0 Then  'explode status byte
                    rtnString += "1,"
                Else
                    rtnString += "0,"
                End If
                If (CType(tempByte, Integer) And &H40) <> 0 Then
                    rtnString += "1,"
                Else
                    rtnString += "0,"
                End If
                If (CType(tempByte, Integer) And &H80) <> 0 Then
                    rtnString += "1,"
                Else
                    rtnString += "0,"
                End If
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(8) And &H80S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 1) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 2) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 4) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And 8) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H10I) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H20) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H40S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(9) And &H80S) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 1) <> 0) Then
                ' Unscaled, yet printed with one decimal, so it ends in .0.
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 2) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 4) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1)) / 10
                rtnString += Format$(word, "0.0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And 8) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H10I) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H20) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H40S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(10) And &H80S) <> 0) Then
                rtnString += "-99.0,"
                ptr += 2
            End If
            ' siExtra words go through SignedIntConversion, uiExtra words below are read unsigned;
            ' all are printed raw.
            If ((frmGlobal.dataAcquisitionSaveList(11) And 1) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 2) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 4) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And 8) <> 0) Then
                word = frmEthernet.SignedIntConversion(x(ptr), x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H10I) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H20) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H40S) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
            If ((frmGlobal.dataAcquisitionSaveList(11) And &H80S) <> 0) Then
                word = (x(ptr) * 256 + x(ptr + 1))
                rtnString += Format$(word, "0") & ","
                ptr += 2
            End If
        Else
            ' Empty record: the empty string makes DecodePage write nothing.
            rtnString = ""
        End If
        Return rtnString
    End Function
#End Region
    ''' <summary>
    ''' Only raises the flag; the page loop in GetFileButton_Click tests it after the current page
    ''' and its DoEvents.
    ''' </summary>
    Private Sub MyCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyCancelButton.Click
        cancelFlag = True
    End Sub
    ''' <summary>
    ''' Created in the constructor and added to the form; UpdateStatus writes the percentage into it
    ''' and hides it in some states.
    ''' </summary>
    Private percentFullLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Last fill percentage, from frmGlobal.realTimeData.dataAcqPage over 32767.
    ''' </summary>
    Private dataAcqPercentFull As Single
    ''' <summary>
    ''' Path of the file being written, kept only for DecodeFileHeader's error message.
    ''' </summary>
    Private fileNameSave As String
    ''' <summary>
    ''' Dot animation counter, cycling 0 to 4 in UpdateStatus.
    ''' </summary>
    Private loopCounter As Byte
End Class
