''' <summary>
''' Secondary Tables (window 54). The unit holds two sets of fuel, ignition and desired-lambda
''' tables; the set in use is read into the table windows and the other one into the swapped
''' arrays (ReadSwappedArrays). usingSecondaryTablesFlag (real-time status bit 3) tells which set
''' is in use. WriteSwappedArrayAction asks the unit to change sets; WritePrimarySecondaryArrays
''' writes the swapped arrays back into the other set.
''' </summary>
Public Class frmSecondaryTables

    Private windowNumber As Integer = frmSecondaryTablesWindowNumber

    ' Actions sent with WriteSwappedArrayAction.
    Private Const SWAP_ACTION_PRIMARY As Byte = 0
    Private Const SWAP_ACTION_SECONDARY As Byte = 1

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; the state is saved for every close.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        setupEnables()
    End Sub

    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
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
    ''' Called from the main timer: shows the set in use and offers the other one.
    ''' </summary>
    Public Sub setupEnables()
        If usingSecondaryTablesFlag Then
            StatusLabel.Text = "Tables in use: Secondary"
        Else
            StatusLabel.Text = "Tables in use: Primary"
        End If
        PrimaryButton.Enabled = usingSecondaryTablesFlag
        SecondaryButton.Enabled = Not usingSecondaryTablesFlag
    End Sub

    Private Sub PrimaryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrimaryButton.Click
        frmEthernet.WriteSwappedArrayAction(SWAP_ACTION_PRIMARY)
    End Sub

    Private Sub SecondaryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondaryButton.Click
        frmEthernet.WriteSwappedArrayAction(SWAP_ACTION_SECONDARY)
    End Sub

    ''' <summary>
    ''' Copies the tables in use into the swapped arrays and writes them into the other set: the
    ''' primary set when the secondary one is in use, the secondary set otherwise.
    ''' </summary>
    Private Sub CopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyButton.Click
        Dim result As Boolean = True
        For column As Integer = 0 To arrayData.loadPoints
            For row As Integer = 0 To arrayData.rpmPoints
                arrayData.fuelSwapped(row, column) = arrayData.fuel.raw(row, column)
                arrayData.ignitionSwapped(row, column) = arrayData.ignition.raw(row, column)
                arrayData.desiredLambdaSwapped(row, column) = arrayData.desiredLambda.raw(row, column)
            Next
        Next
        For index As Integer = 0 To 2
            If result Then result = frmEthernet.WritePrimarySecondaryArrays(usingSecondaryTablesFlag, index)
        Next
        If Not result Then frmMain.myMsgBox("Write Fail!", myMsgBoxType.Critical)
    End Sub

End Class
