' A page setup form that builds all its controls in code and seeds them from the shared myPrinter
' settings: orientation radio buttons, four margin boxes, an aspect-ratio check box and an OK
' button. Each control's handler writes its change straight back into myPrinter, so OK only logs
' the values and closes. setupFlag stays True through construction, so handlers fired while
' controls are seeded do nothing. The closing, activation and position routines record this form's
' state in the shared saveWindow entry, and SetupWindow restores it when the form is shown.
Option Explicit On

Public Class frmPageSetup
    ''' <summary>
    ''' Index of this form's entry in saveWindow, set to 3 in New.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while New runs, so the event handlers and Resize ignore events raised during
    ''' construction.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim myFrame() As GroupBox
    Dim myRadioButton() As RadioButton
    Dim myButton As Button
    Dim marginLabel() As Label
    Dim marginTextBox() As MyTextBox
    Dim aspectCheckBox As CheckBox

    ''' <summary>
    ''' Relies on New having already sized the control arrays; each loop takes its bounds from
    ''' UBound.
    ''' </summary>
    Private Sub SetupFrame()
        Dim labelX As Integer = 15          'location of first text label
        Dim textBoxX As Integer = 25        'location of first text box
        Dim labelY0 As Integer = 25         'location of first row label
        Dim labelYskip As Integer = 30      'skip between rows of labels
        Dim i As Integer
        For i = 0 To UBound(myFrame)
            myFrame(i) = New GroupBox
            myFrame(i).Font = New Font("Arial", fontSize8)
            Controls.Add(myFrame(i))
        Next i
        'Set up the GroupBox with the main controls
        myFrame(0).Text = "Orientation"
        myFrame(0).Location = New Point(10, 10)
        myFrame(0).Size = New Point(100, 100)
        'Set up the radio buttons
        For i = 0 To 1
            myRadioButton(i) = New RadioButton
            myRadioButton(i).Tag = i
            ' Rows step by labelYskip, so Portrait sits at y = 25 and Landscape at y = 55.
            myRadioButton(i).Location = New Point(labelX, labelY0 + labelYskip * i)
            myRadioButton(i).AutoSize = True
            myFrame(0).Controls.Add(myRadioButton(i))
            AddHandler myRadioButton(i).CheckedChanged, AddressOf myRadioButtonCheckedChanged
        Next i
        myRadioButton(0).Text = "Portrait"
        myRadioButton(1).Text = "Landscape"
        ' Setting Checked raises CheckedChanged, but setupFlag is still True, so myPrinter is not
        ' rewritten here.
        If myPrinter.landscapeFlag Then
            myRadioButton(1).Checked = True
        Else
            myRadioButton(0).Checked = True
        End If
        'Set up the panel for the margins
        myFrame(1).Text = "Margins (inches)"
        ' Placed 10 px right of the orientation frame: 10 + 100 + 10 = 120.
        myFrame(1).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(1).Size = New Point(220, 100)
        'Set up the position window
        myFrame(2).Text = "Position"
        myFrame(2).Location = New Point(myFrame(0).Left, myFrame(0).Bottom + 10)
        myFrame(2).Size = New Point(320, 100)
        'Add a "Exit" button to the main form
        myButton = New Button
        myButton.Text = "OK"
        Controls.Add(myButton)
        AddHandler myButton.Click, AddressOf myButtonClick
        'Set up the labels and text boxes
        For i = 0 To UBound(marginLabel)
            marginLabel(i) = New Label
            marginLabel(i).AutoSize = True
            myFrame(1).Controls.Add(marginLabel(i))
            marginLabel(i).Anchor = AnchorStyles.Top
            marginTextBox(i) = New MyTextBox
            myFrame(1).Controls.Add(marginTextBox(i))
            marginTextBox(i).myMinValue = 0
            marginTextBox(i).myMaxValue = 3!
            marginTextBox(i).myFormat = "F2"
            marginTextBox(i).Width = 40
            marginTextBox(i).Anchor = AnchorStyles.Top
            marginTextBox(i).Tag = i
            AddHandler marginTextBox(i).LostFocus, AddressOf marginTextBoxLostFocus
        Next i
        'Text labels
        marginLabel(0).Text = "Left:"
        marginLabel(1).Text = "Top:"
        marginLabel(2).Text = "Right:"
        marginLabel(3).Text = "Bottom:"
        'Text label locations
        marginLabel(0).Location = New Point(labelX, labelY0)
        marginLabel(1).Location = New Point(labelX, labelY0 + labelYskip)
        marginLabel(2).Location = New Point(labelX + textBoxX * 4, labelY0)
        marginLabel(3).Location = New Point(labelX + textBoxX * 4, labelY0 + labelYskip)
        'Text box values
        marginTextBox(0).Text = myPrinter.marginLeft.ToString("F2")
        marginTextBox(1).Text = myPrinter.marginTop.ToString("F2")
        marginTextBox(2).Text = myPrinter.marginRight.ToString("F2")
        marginTextBox(3).Text = myPrinter.marginBottom.ToString("F2")
        marginTextBox(0).Location = New Point(labelX + 2 * textBoxX, labelY0)
        marginTextBox(1).Location = New Point(labelX + 2 * textBoxX, labelY0 + labelYskip)
        marginTextBox(2).Location = New Point(labelX + 6 * textBoxX, labelY0)
        marginTextBox(3).Location = New Point(labelX + 6 * textBoxX, labelY0 + labelYskip)
        'The check box for resizing text for screen to printer
        aspectCheckBox = New CheckBox
        aspectCheckBox.Text = "Maintain Aspect Ratio (screen to printer)"
        myFrame(2).Controls.Add(aspectCheckBox)
        aspectCheckBox.Location = New Point(labelX, labelY0)
        aspectCheckBox.AutoSize = True
        AddHandler aspectCheckBox.CheckedChanged, AddressOf aspectCheckBoxCheckChanged
        'Check box value
        If myPrinter.aspectFlag Then
            aspectCheckBox.Checked = True
        Else
            aspectCheckBox.Checked = False
        End If
    End Sub
    'Handle the exit button
    Public Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Debug.Print("Landscape " & myPrinter.landscapeFlag)
        Debug.Print("Aspect    " & myPrinter.aspectFlag)
        Debug.Print("Left      " & myPrinter.marginLeft)
        Debug.Print("Right     " & myPrinter.marginRight)
        Debug.Print("Top       " & myPrinter.marginTop)
        Debug.Print("Bottom    " & myPrinter.marginBottom)
        Me.Close()
    End Sub
    'Set the printer margins
    Public Sub marginTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        ' Tags 0 to 3 follow the label order Left, Top, Right, Bottom, so the index selects the
        ' matching myPrinter margin.
        Dim index As Integer = CInt(DirectCast(sender, MyTextBox).Tag)
        Debug.Print("Index " & index & " " & marginTextBox(index).myValue)
        Select Case index
            Case 0
                myPrinter.marginLeft = marginTextBox(0).myValue
            Case 1
                myPrinter.marginTop = marginTextBox(1).myValue
            Case 2
                myPrinter.marginRight = marginTextBox(2).myValue
            Case 3
                myPrinter.marginBottom = marginTextBox(3).myValue
        End Select
    End Sub
    'Set the aspect ratio flag
    Public Sub aspectCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        If aspectCheckBox.Checked Then
            myPrinter.aspectFlag = True
        Else
            myPrinter.aspectFlag = False
        End If
    End Sub
    'Set the orientation when the radio buttons are changed
    Public Sub myRadioButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Switching orientation raises CheckedChanged on both buttons. Reading both states gives
        ' the same result whichever event arrives.
        If setupFlag Then Exit Sub
        If myRadioButton(0).Checked Then myPrinter.landscapeFlag = False
        If myRadioButton(1).Checked Then myPrinter.landscapeFlag = True
    End Sub
    ''' <summary>
    ''' The arrays must be sized before SetupFrame, and setupFlag is set before InitializeComponent
    ''' so a Resize raised then exits before touching the still-missing button.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ReDim myFrame(0 To 2)
        ReDim myRadioButton(0 To 1)
        ReDim marginLabel(0 To 3)
        ReDim marginTextBox(0 To 3)
        setupFlag = True
        InitializeComponent()
        windowNumber = 3
        SetupFrame()
        setupFlag = False
        Me.Text = "Printer Page Setup"
    End Sub
#Region "Standard window processing and public subroutines"
    Private Sub frmGrid_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Uses the same value 3 as windowNumber.
        windowWithFocus = 3
    End Sub
    Private Sub frmGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The open flag is cleared only when the user closes the form; other close reasons leave
        ' it as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False        'form close is temporary
        End If
        saveWindow(windowNumber).windowState = CInt(WindowState)
        ' Cancelling the close and hiding the form keeps this instance and its controls alive, so
        ' SetupWindow can show it again.
        If overrideDisposeFlag Then
            e.Cancel = True      'no disposing
            Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved position only in Normal state. It always uses a 350 by 300 client size
    ''' rather than the saved width and height, then applies the saved window state.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(350, 300)
        End If
        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are saved only in Normal state, so a minimized or maximized form does not
        ' overwrite the last normal position.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
#End Region

    Private Sub frmPageSetup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag Then Exit Sub
        ' Centres the button 10 px above the bottom edge. With a 350 by 300 client area and a
        ' default 75 by 23 button, x = CInt(137.5) = 138 and y = 267.
        myButton.Location = New Point(CInt((Me.ClientSize.Width - myButton.Width) / 2), _
                                   Me.ClientSize.Height - myButton.Height - 10)
    End Sub

End Class
