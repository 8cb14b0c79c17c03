''' <summary>
''' Settings window whose six check boxes each mirror one bit of engineData.yfzConfig, and which
''' keeps its size, position and state in saveWindow slot 24. SetupWindow restores the stored
''' geometry, then fills the boxes through SetupFrame while setupFlag stops CheckedChanged from
''' writing back. A later user change rebuilds the whole byte and, if it differs, sends it with
''' frmEthernet.WriteSetupBlock. When overrideDisposeFlag is set, closing only hides the form so it
''' can be shown again.
''' </summary>
Public Class frmYfz


    ''' <summary>
    ''' Slot in saveWindow for this form; it is also the value put in windowWithFocus while the form
    ''' is active.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while SetupFrame sets Checked values, so those changes are not treated as user
    ''' edits.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim myCheckbox(5) As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = 24

        Dim i As Integer
        For i = 0 To UBound(myCheckbox)
            myCheckbox(i) = New CheckBox
            ' Rows are 20 pixels apart: box 0 is at y 15 and box 5 at y 115.
            myCheckbox(i).Location = New Point(30, 15 + i * 20)
            myCheckbox(i).Tag = i
            myCheckbox(i).AutoSize = True
            myCheckbox(i).Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)
            Me.Controls.Add(myCheckbox(i))
            AddHandler myCheckbox(i).CheckedChanged, AddressOf myCheckBox_CheckedChanged
        Next i

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 24
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            ' Only a close by the user clears the open flag; a close for any other reason leaves
            ' it set.
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        ' Cancelling and hiding keeps this instance alive for the next SetupWindow call.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Stored bounds are applied only in Normal state, before the saved WindowState is set.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState
        ' Blocks CheckedChanged writes while the boxes are loaded from yfzConfig.
        setupFlag = True
        SetupFrame()
        setupFlag = False


        Select Case engineData.modelType
            Case 1
                Me.Text = "YFZ450 Setup"
            Case 2
                Me.Text = "KXF450R Setup"
            Case 3
                Me.Text = "LTR450 Setup"
            Case Else
                Me.Text = "Setup"
        End Select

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

    Private Sub SetupFrame()

        myCheckbox(0).Text = "Enable Coolant Light"
        myCheckbox(1).Text = "Enable Fuel Light"
        myCheckbox(2).Text = "Enable Engine Light"
        myCheckbox(3).Text = "Enable clutch/neutral to start"
        myCheckbox(4).Text = "Enable rollover shutoff"
        myCheckbox(5).Text = "Start Fuel Pump with Starter Button"

        Dim mask As Byte
        Dim i As Integer
        For i = 0 To UBound(myCheckbox)
            ' Bit i controls box i: with yfzConfig = 10 (binary 1010), boxes 1 and 3 are checked.
            mask = 2 ^ i
            If (mask And engineData.yfzConfig) = mask Then
                myCheckbox(i).Checked = True
            Else
                myCheckbox(i).Checked = False
            End If
        Next i

        'Disable yfz specific functions not needed by other products
        Select Case engineData.modelType
            Case 1
                myCheckbox(0).Enabled = True
                myCheckbox(1).Enabled = True
                myCheckbox(2).Enabled = True
                myCheckbox(3).Enabled = True
                myCheckbox(4).Enabled = True
                myCheckbox(5).Enabled = True

            ' Model 2 greys out boxes 0, 1 and 3, but they keep their loaded Checked state, so
            ' their bits are still sent back on later writes.
            Case 2
                myCheckbox(0).Enabled = False
                myCheckbox(1).Enabled = False
                myCheckbox(2).Enabled = True
                myCheckbox(3).Enabled = False
                myCheckbox(4).Enabled = True
                myCheckbox(5).Enabled = True

            Case Else
                myCheckbox(0).Enabled = True
                myCheckbox(1).Enabled = True
                myCheckbox(2).Enabled = True
                myCheckbox(3).Enabled = True
                myCheckbox(4).Enabled = True
                myCheckbox(5).Enabled = True

        End Select


    End Sub

    Private Sub myCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            Dim mask As Byte = 0
            Dim i As Integer
            ' The full byte is rebuilt from all six boxes; for example, boxes 0 and 2 checked
            ' gives 1 + 4 = 5, and the largest value, 63, fits in a Byte.
            For i = 0 To UBound(myCheckbox)
                If (myCheckbox(i).Checked) Then
                    mask = mask + 2 ^ i
                End If
            Next i
            Debug.Print("myCheckBox " & Hex(mask))
            ' The setup block is sent only when the byte differs from the stored config.
            If (mask <> engineData.yfzConfig) Then
                engineData.yfzConfig = mask
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub

End Class
