''' <summary>
''' Non-editable, owner-drawn combo box that ignores the mouse wheel while the list is closed and
''' turns arrow keys into a Tab. The wheel override saves the current index and sets a flag, and the
''' selection-change override then puts that index back. The DropDown and DropDownClosed handlers
''' keep the open/closed flag that both overrides check.
''' </summary>
Public Class MyComboBox
    Inherits ComboBox
    Dim _myFormatFlag As TextFormatFlags

    Dim _selectedIndex As Integer = 0
    Dim _onMouseWheel As Boolean = False
    Dim _dropDownFlag As Boolean = False

    Private Sub MyComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown
        _dropDownFlag = True
    End Sub
    Private Sub MyComboBox_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDownClosed
        _dropDownFlag = False
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If (_dropDownFlag = False) Then
            ' The flag is set only when the wheel would really move the selection, so it is not
            ' left set at a list end: at index 0, a wheel-up (Delta > 0) leaves it False.
            _onMouseWheel = (e.Delta > 0 AndAlso SelectedIndex > 0) OrElse (e.Delta < 0 AndAlso SelectedIndex < Items.Count - 1)
            _selectedIndex = SelectedIndex
        Else
            _onMouseWheel = False
        End If

        MyBase.OnMouseWheel(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        If (_onMouseWheel) Then
            If (Not (SelectedIndex = _selectedIndex)) Then
                ' Assigning SelectedIndex re-enters this method. The nested call finds the index
                ' already restored, clears the flag and raises the event, and then this call
                ' raises it again, so listeners get two events at the unchanged index.
                SelectedIndex = _selectedIndex
            End If
            _onMouseWheel = False
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If (_dropDownFlag = False) Then
            ' These are the Down, Up, Left and Right arrow keys; while the list is closed they
            ' move focus to the next control instead of changing the selection.
            If (e.KeyValue = 40) Or (e.KeyValue = 38) Or (e.KeyValue = 37) Or (e.KeyValue = 39) Then
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                MyBase.OnKeyDown(e)
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Public Sub New()
        _selectedIndex = 0
        _onMouseWheel = False
        _dropDownFlag = False
        MyBase.DrawMode = DrawMode.OwnerDrawFixed

        _myFormatFlag = TextFormatFlags.Default
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        MyBase.Items.Clear()
    End Sub

    Private Sub MyDrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        Dim value As String
        e.DrawBackground()
        value = ""
        ' Index is -1 when there is no item to draw, and then an empty string is drawn.
        If (e.Index >= 0) Then
            value = MyBase.Items(e.Index).ToString
        End If

        TextRenderer.DrawText(e.Graphics, value, e.Font, e.Bounds, e.ForeColor, _myFormatFlag)
        e.DrawFocusRectangle()
    End Sub

    Public Property MyFormatFlag() As TextFormatFlags
        Get
            Return _myFormatFlag
        End Get
        Set(ByVal value As TextFormatFlags)
            _myFormatFlag = value
        End Set
    End Property


End Class
