' Shows four groups of extra engine values. Two groups are editable columns of eight static
' entries, signed and unsigned, taken from engineData. The other two are read-only columns of
' eight dynamic entries, signed and unsigned, taken from realTimeData. SetupWindow restores the
' saved placement, builds the controls once through setupFrame, and then copies engineData into
' the text boxes through loadData. updateData calls frmEthernet.ReadExtraData and fills the value
' labels, and leaving an edited static box stores the value in engineData and calls
' frmEthernet.WriteExtra only when the value changed.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System
Imports System.Math

Public Class frmExtra

    Private windowNumber As Integer

    'Used to control data for this module
    Private myFrame(3) As MyFrameBox

    ''' <summary>
    ''' Eight editable boxes per static group; element i is tied to engineData.SIextraS(i) or
    ''' UIextraS(i).
    ''' </summary>
    Private myTextS_si(7) As MyTextBox
    Private myTextS_ui(7) As MyTextBox
    Private myLabelS_si(7) As Label
    Private myLabelS_ui(7) As Label
    ''' <summary>
    ''' Sixteen labels per dynamic group: 0 to 7 are the name labels in the left column, and 8 to 15
    ''' hold the values of entries 0 to 7 in the same rows.
    ''' </summary>
    Private myLabelD_si(15) As Label
    Private myLabelD_ui(15) As Label

    ''' <summary>
    ''' Stays True until the first setupFrame has finished; while it is set, updateData returns at
    ''' once and the lost-focus handlers write nothing.
    ''' </summary>
    Private setupFlag As Boolean = True

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 55

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Text = "Extra"
    End Sub

    Public Sub SetupWindow()
        'save the window as being open
        frmGlobal.saveWindow(windowNumber).open = True
        'this will size window to the known size for data aquisition
        If WindowState = FormWindowState.Normal Then
            Top = frmGlobal.saveWindow(windowNumber).top
            Left = frmGlobal.saveWindow(windowNumber).left
            ClientSize = New Point(850, 350)
        End If
        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        'without this statement, the window will be recreated everytime it is run
        'so only do the setup the controls once
        Visible = True

        ' The controls are built only once for the life of the form; later calls just show it and
        ' reload the static values.
        If setupFlag Then
            setupFrame()
            setupFlag = False
        End If
        loadData()
    End Sub

    Public Sub setupFrame()
        Dim i As Integer

        myFrame(0) = New MyFrameBox
        myFrame(0).Text = "Extra Static Signed "
        Me.Controls.Add(myFrame(0))
        myFrame(1) = New MyFrameBox
        myFrame(1).Text = "Extra Static unSigned "
        Me.Controls.Add(myFrame(1))
        myFrame(2) = New MyFrameBox
        myFrame(2).Text = "Extra Dynamic Signed "
        Me.Controls.Add(myFrame(2))
        myFrame(3) = New MyFrameBox
        myFrame(3).Text = "Extra Dynamic unSigned "
        Me.Controls.Add(myFrame(3))

        ' Frames are 200 wide with 10-pixel gaps, so their left edges fall at 10, 220, 430 and
        ' 640, and the last one ends at 840, inside the 850-wide client area.
        ClientSize = New Point(850, 350)
        myFrame(0).Location = New Point(10, 10)
        myFrame(0).Size = New Point(200, 330)
        myFrame(1).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(1).Size = New Point(200, 330)
        myFrame(2).Location = New Point(myFrame(1).Right + 10, myFrame(0).Top)
        myFrame(2).Size = New Point(200, 330)
        myFrame(3).Location = New Point(myFrame(2).Right + 10, myFrame(0).Top)
        myFrame(3).Size = New Point(200, 330)

        For i = 0 To UBound(myLabelS_si)
            myLabelS_si(i) = New Label
            myLabelS_si(i).Text = "siExtraS[" & CStr(i) & "]"
            myFrame(0).Controls.Add(myLabelS_si(i))
            myLabelS_si(i).AutoSize = True
            ' Rows are 30 pixels apart starting at y 20, so the eighth row (i = 7) sits at y 230,
            ' within the 330-high frame.
            myLabelS_si(i).Location = New Point(10, 20 + 30 * i)
            myTextS_si(i) = New MyTextBox
            myFrame(0).Controls.Add(myTextS_si(i))
            myTextS_si(i).Location = New Point(100, 20 + 30 * i)
            myTextS_si(i).myMaxValue = Short.MaxValue
            ' Limits of -32767 to 32767 are given to the box; the lower bound is the negation of
            ' Short.MaxValue, which is one above Short.MinValue.
            myTextS_si(i).myMinValue = -Short.MaxValue
            myTextS_si(i).myFormat = "F0"
            myTextS_si(i).Text = engineData.SIextraS(i)
            myTextS_si(i).TextAlign = HorizontalAlignment.Center
            myTextS_si(i).Width = 90
            ' The Tag holds the array index, so the one shared LostFocus handler knows which
            ' engineData element the box edits.
            myTextS_si(i).Tag = i
            AddHandler myTextS_si(i).LostFocus, AddressOf myTextS_si_lostFocus
        Next

        For i = 0 To UBound(myLabelS_ui)
            myLabelS_ui(i) = New Label
            myLabelS_ui(i).Text = "uiExtraS[" & CStr(i) & "]"
            myFrame(1).Controls.Add(myLabelS_ui(i))
            myLabelS_ui(i).AutoSize = True
            myLabelS_ui(i).Location = New Point(10, 20 + 30 * i)
            myTextS_ui(i) = New MyTextBox
            myFrame(1).Controls.Add(myTextS_ui(i))
            myTextS_ui(i).Location = New Point(100, 20 + 30 * i)
            myTextS_ui(i).myMaxValue = UInt16.MaxValue
            myTextS_ui(i).myMinValue = 0
            myTextS_ui(i).myFormat = "F0"
            myTextS_ui(i).Text = engineData.UIextraS(i)
            myTextS_ui(i).TextAlign = HorizontalAlignment.Center
            myTextS_ui(i).Width = 90
            myTextS_ui(i).Tag = i
            AddHandler myTextS_ui(i).LostFocus, AddressOf myTextS_ui_lostFocus
        Next

        'make my labels
        For i = 0 To UBound(myLabelD_si)
            myLabelD_si(i) = New Label
            myFrame(2).Controls.Add(myLabelD_si(i))
            myLabelD_si(i).AutoSize = True
            If i < 8 Then
                myLabelD_si(i).Location = New Point(10, 20 + 30 * i)
                myLabelD_si(i).Text = "siExtraD[" & CStr(i) & "]"
            Else
                ' Value labels get no text here; updateData fills them, and until then they stay
                ' empty.
                myLabelD_si(i).Location = New Point(100, 20 + 30 * (i - 8))
            End If
        Next

        For i = 0 To UBound(myLabelD_ui)
            myLabelD_ui(i) = New Label
            myFrame(3).Controls.Add(myLabelD_ui(i))
            myLabelD_ui(i).AutoSize = True
            If i < 8 Then
                myLabelD_ui(i).Location = New Point(10, 20 + 30 * i)
                myLabelD_ui(i).Text = "uiExtraD[" & CStr(i) & "]"
            Else
                myLabelD_ui(i).Location = New Point(100, 20 + 30 * (i - 8))
            End If
        Next

    End Sub

    Public Sub loadData()
        Dim i As Integer

        ' Both static arrays have the same bounds, so one loop over myTextS_ui also covers
        ' myTextS_si.
        For i = 0 To UBound(myTextS_ui)
            myTextS_ui(i).Text = engineData.UIextraS(i)
            myTextS_si(i).Text = engineData.SIextraS(i)
        Next
    End Sub

    Public Sub updateData()

        If setupFlag Then Exit Sub
        ' ReadExtraData is called before the labels are filled, so each call shows what
        ' realTimeData holds after that read.
        frmEthernet.ReadExtraData()
        Dim i As Integer
        For i = 8 To 15
            ' Label i shows entry i - 8; for example, label 12 shows UIextraD(4), beside the name
            ' label for index 4.
            myLabelD_ui(i).Text = realTimeData.UIextraD(i - 8).ToString("F0")
            myLabelD_si(i).Text = realTimeData.SIextraD(i - 8).ToString("F0")
        Next
    End Sub

    Private Sub myTextS_si_lostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim i As Integer
            Dim j As Short
            i = CInt(CType(sender, MyTextBox).Tag)
            ' CShort rounds to the nearest whole number with halves going to the even value, so
            ' 2.5 becomes 2 and 3.5 becomes 4.
            j = CShort(Convert.ToSingle(myTextS_si(i).SingleValue))
            ' Comparing first means that leaving a box without changing it does not call
            ' WriteExtra.
            If j <> engineData.SIextraS(i) Then
                engineData.SIextraS(i) = j
                frmEthernet.WriteExtra()
            End If
        End If
    End Sub

    Private Sub myTextS_ui_lostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim i As Integer
            Dim j As UShort
            i = CInt(CType(sender, MyTextBox).Tag)
            ' Same flow as the signed handler, but converted with CUShort to the unsigned 16-bit
            ' range of 0 to 65535.
            j = CUShort(Convert.ToSingle(myTextS_ui(i).SingleValue))
            If j <> engineData.UIextraS(i) Then
                engineData.UIextraS(i) = j
                frmEthernet.WriteExtra()
            End If
        End If
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 55
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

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
End Class
