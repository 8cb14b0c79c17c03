Public Class frmLight

    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    ''' <summary>
    ''' One box per info light position (INFO_LIGHT_ constants, 0 to 8). Boxes 0 to 7 are the bits of
    ''' engineData.infoLightEnable1 and box 8 is bit 0 of infoLightEnable2.
    ''' </summary>
    Dim myCheckbox(INFO_LIGHT_DATA_ACQ_RUNNING) As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmLightWindowNumber

        Dim i As Integer
        For i = 0 To UBound(myCheckbox)
            myCheckbox(i) = New CheckBox
            myCheckbox(i).Location = New Point(30, 15 + i * 22)
            myCheckbox(i).Tag = i
            myCheckbox(i).AutoSize = True
            myCheckbox(i).Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)
            Me.Controls.Add(myCheckbox(i))
            AddHandler myCheckbox(i).CheckedChanged, AddressOf myCheckBox_CheckedChanged
        Next i

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    ''' <summary>
    ''' Cancelling the close and hiding keeps this instance alive for SetupWindow to show again.
    ''' </summary>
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
        ' Loading the boxes fires their handlers; setupFlag keeps that from writing to the ECU.
        setupFlag = True
        Dim i As Integer
        For i = 0 To UBound(myCheckbox)
            myCheckbox(i).Text = infoLightArray(i)
            myCheckbox(i).Checked = ((lightBits() And (2 ^ i)) <> 0)
        Next i
        setupFlag = False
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
    ''' The two enable bytes as one number: infoLightEnable2 bit 0 is light 8.
    ''' </summary>
    Private Function lightBits() As Integer
        Return engineData.infoLightEnable1 + 256 * (engineData.infoLightEnable2 And 1)
    End Function

    ''' <summary>
    ''' Rebuilds both bytes from all boxes and sends the digital arrays, which carry them, only if
    ''' either byte changed. Bits 1 to 7 of infoLightEnable2 are kept as they were.
    ''' </summary>
    Private Sub myCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            Dim mask As Integer = 0
            Dim i As Integer
            For i = 0 To UBound(myCheckbox)
                If (myCheckbox(i).Checked) Then
                    mask = mask + 2 ^ i
                End If
            Next i
            If (mask <> lightBits()) Then
                engineData.infoLightEnable1 = CByte(mask And &HFF)
                engineData.infoLightEnable2 = CByte((engineData.infoLightEnable2 And &HFE) Or (mask \ 256))
                frmEthernet.WriteDigitalArrays()
            End If
        End If
    End Sub

End Class
