' Builds a small settings window where the user picks the Ethernet receive timeout from the
' entries of ethernetTimeOutArray, and writes the choice back to the shared ethernetTimeOutValue.
' SetupWindow restores the saved position and state from frmGlobal.saveWindow and shows the form.
' It then rebuilds the controls through SetupFrame, with setupFlag raised so the combo's change
' handler ignores selections made during the build. When frmGlobal.overrideDisposeFlag is set,
' closing is turned into hiding, so the same instance is reused.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System
Imports System.Runtime.InteropServices
Imports System.Math

Public Class frmEthernetSetup

    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form; the same number 58 is written to
    ''' frmGlobal.windowWithFocus when the form is activated.
    ''' </summary>
    Private windowNumber As Integer

    'Used to control data for this module
    Private setupFlag As Boolean
    Private timeOutCombo As MyComboBox
    Private timeOutLabel As Label
    Private myLabel As Label

    Sub New()
        MyBase.New()
        InitializeComponent()

        windowNumber = 58
        Text = "Ethernet Setup"
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 58
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a close by the user marks the window as not open; other close reasons leave the
            ' saved open flag unchanged.
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If frmGlobal.overrideDisposeFlag Then 'this just keeps the window from being disposed ie closed
            ' Cancelling and hiding keeps the form object alive, so a later SetupWindow call shows
            ' this same instance again.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        'save the window as being open
        frmGlobal.saveWindow(windowNumber).open = True
        'this will size window to the known size for data aquisition
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' Only the position comes from the saved record; the client area is reset to 300 by
            ' 300 each time, and the saved width and height are not applied here.
            ClientSize = New Point(300, 300)
        End If
        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        'without this statement, the window will be recreated everytime it is run
        Me.Visible = True

        ' SetupFrame runs on every SetupWindow call, which is why it disposes the previous
        ' controls first.
        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    Private Sub SetupFrame()

        Dim i, j As Integer

        ' controls from an earlier call are released before new ones are built
        If timeOutCombo IsNot Nothing Then
            RemoveHandler timeOutCombo.SelectedIndexChanged, AddressOf timeOutComboSelectedIndexChanged
            timeOutCombo.Dispose()
            timeOutLabel.Dispose()
            ' The font was created by this form for myLabel, so it is captured before the label is
            ' disposed and then disposed itself.
            Dim oldFont As Font = myLabel.Font
            myLabel.Dispose()
            oldFont.Dispose()
        End If

        ' timeout
        timeOutCombo = New MyComboBox
        Me.Controls.Add(timeOutCombo)
        timeOutCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        timeOutCombo.Items.Clear()
        For i = 0 To UBound(ethernetTimeOutArray)
            timeOutCombo.Items.Add(ethernetTimeOutArray(i))
        Next
        ' Maps the stored milliseconds to a list index in whole seconds, using CInt's
        ' round-half-to-even: 500 gives 0.5, which rounds to 0; 3000 gives 3; 1500 gives 2. An
        ' index past the end of the list falls back to 0.
        j = CInt(ethernetTimeOutValue / 1000)
        If j <= UBound(ethernetTimeOutArray) Then
            timeOutCombo.SelectedIndex = j
        Else
            timeOutCombo.SelectedIndex = 0
        End If
        ' The handler is attached only after the initial selection, so setting SelectedIndex above
        ' does not write back to ethernetTimeOutValue.
        AddHandler timeOutCombo.SelectedIndexChanged, AddressOf timeOutComboSelectedIndexChanged

        ' timeout label
        timeOutLabel = New Label
        Me.Controls.Add(timeOutLabel)
        timeOutLabel.Text = "Receive Timeout"
        timeOutLabel.Location = New Point(20, 20)
        timeOutCombo.Location = New Point(20, 40)

        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Location = New Point(10, 100)
            .Text = "Note:" & vbCrLf & "In order to improve direct connection performance." & vbCrLf & "Please set your PC IP address to 169.254.112.100"
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        End With

    End Sub


    ''' <summary>
    ''' Reverses the mapping in SetupFrame: index 0 stands for 500 ms and any other index k for k
    ''' times 1000 ms, so choosing index 4 stores 4000.
    ''' </summary>
    Private Sub timeOutComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If timeOutCombo.SelectedIndex = 0 Then
                ethernetTimeOutValue = 500
            Else
                ethernetTimeOutValue = 1000 * timeOutCombo.SelectedIndex
            End If
        End If
    End Sub
End Class
