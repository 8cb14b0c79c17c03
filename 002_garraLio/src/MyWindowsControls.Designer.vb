Public Class MyDataGridView
    Inherits DataGridView

    Public Sub New()

        MyBase.Visible = False
        MyBase.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        MyBase.ShowEditingIcon = False
        MyBase.ShowRowErrors = False
        MyBase.ShowCellToolTips = False
        MyBase.ShowCellErrors = False
        MyBase.AllowUserToAddRows = False
        MyBase.AllowUserToDeleteRows = False
        MyBase.AllowUserToResizeColumns = False
        MyBase.AllowUserToResizeRows = False
        MyBase.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        MyBase.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        MyBase.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        MyBase.EnableHeadersVisualStyles = False
        MyBase.AutoSize = False
        MyBase.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        MyBase.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        MyBase.MultiSelect = True
        DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        MyBase.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)


    End Sub

    Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        MyBase.OnColumnHeaderMouseClick(e)

    End Sub

    Protected Overrides Sub OnRowHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        MyBase.OnRowHeaderMouseClick(e)

    End Sub

    Protected Overrides Sub OnCellMouseDown(ByVal e As DataGridViewCellMouseEventArgs)

        If ModifierKeys & System.Windows.Forms.Keys.Control = 131072 Then
            MyBase.OnCellMouseDown(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Mono begins the edit of a clicked current cell before it selects it, so a plain click
        ' selects the cell first.
        Dim hit As HitTestInfo = HitTest(e.X, e.Y)
        If ModifierKeys = Keys.None And hit.Type = DataGridViewHitTestType.Cell Then
            ClearSelection()
            Rows(hit.RowIndex).Cells(hit.ColumnIndex).Selected = True
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Enter ends the edit and keeps the current cell.
        If keyData = Keys.Enter Then
            Return EndEdit()
        End If
        ' Mono's Escape cancels the edit without CellEndEdit and leaves the focus on the hidden editing box.
        If keyData = Keys.Escape And IsCurrentCellInEditMode Then
            CancelEdit()
            OnCellEndEdit(New DataGridViewCellEventArgs(CurrentCell.ColumnIndex, CurrentCell.RowIndex))
            Focus()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
        Dim myStr As String
        'if cell is in the row header
        If (e.ColumnIndex = -1 And e.RowIndex >= 0) Then
            Dim backGroundBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim gridBrush As SolidBrush = New SolidBrush(MyBase.GridColor)
            Dim gridLinePen As Pen = New Pen(gridBrush)
            Dim gridLinePen4 As Pen = New Pen(gridBrush, 4)
            Dim rowStringFormat As StringFormat = New StringFormat
            Dim foreBrush As SolidBrush = New SolidBrush(MyBase.RowHeadersDefaultCellStyle.ForeColor)

            Try

                'paints the background 
                e.Graphics.FillRectangle(backGroundBrush, e.CellBounds)

                'paints the right and bottom borders
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                'draws the string for the row header
                rowStringFormat.Alignment = StringAlignment.Center
                rowStringFormat.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(frmGlobal.arrayData.loadLabels(e.RowIndex), e.CellStyle.Font, foreBrush, e.CellBounds, rowStringFormat)


            Finally

                gridLinePen.Dispose()
                gridBrush.Dispose()
                backGroundBrush.Dispose()
                foreBrush.Dispose()
                rowStringFormat.Dispose()
                e.Handled = True

            End Try

        End If

        'If cell is in the column header
        If (e.RowIndex = -1 And e.ColumnIndex >= 0) Then
            Dim backGroundBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim gridBrush As SolidBrush = New SolidBrush(MyBase.GridColor)
            Dim gridLinePen As Pen = New Pen(gridBrush)
            Dim colStringFormat As StringFormat = New StringFormat
            Dim foreBrush As SolidBrush = New SolidBrush(MyBase.RowHeadersDefaultCellStyle.ForeColor)


            Try
                'paints the background
                e.Graphics.FillRectangle(backGroundBrush, e.CellBounds)

                'paints the right and bottom borders
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                'draws the strings for column header
                colStringFormat.Alignment = StringAlignment.Center
                colStringFormat.LineAlignment = StringAlignment.Center
                myStr = frmGlobal.arrayData.rpmArray(e.ColumnIndex).ToString(frmGlobal.arrayData.rpmFormat)
                e.Graphics.DrawString(myStr, e.CellStyle.Font, foreBrush, e.CellBounds, colStringFormat)

            Finally

                gridLinePen.Dispose()
                gridBrush.Dispose()
                backGroundBrush.Dispose()
                foreBrush.Dispose()
                colStringFormat.Dispose()

                e.Handled = True
            End Try

        End If

        If e.Handled = False Then MyBase.OnCellPainting(e)

    End Sub
    Private Sub MyDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing

        Dim tb As TextBox = DirectCast(e.Control, TextBox)

        AddHandler tb.KeyPress, AddressOf TextBox_KeyPress

    End Sub

    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-" Then
            Exit Sub
        ElseIf e.KeyChar = vbBack Then
            Exit Sub
        Else
            e.Handled = True
        End If


    End Sub

End Class

Public Class MyOtherDataGridView
    Inherits DataGridView

    Private _myTypeFlag As Byte
    Private _myUnitFlag As Byte

    Property MyTypeFlag() As Byte
        Get
            Return _myTypeFlag
        End Get
        Set(ByVal value As Byte)
            _myTypeFlag = value
        End Set
    End Property

    Property MyUnitFlag() As Byte
        Get
            Return _myUnitFlag
        End Get
        Set(ByVal value As Byte)
            _myUnitFlag = value
        End Set
    End Property


    Public Sub New()


        MyBase.Visible = False
        MyBase.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        MyBase.ShowEditingIcon = False
        MyBase.ShowRowErrors = False
        MyBase.ShowCellToolTips = False
        MyBase.ShowCellErrors = False
        MyBase.AllowUserToAddRows = False
        MyBase.AllowUserToDeleteRows = False
        MyBase.AllowUserToResizeColumns = False
        MyBase.AllowUserToResizeRows = False
        MyBase.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        MyBase.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        MyBase.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        MyBase.EnableHeadersVisualStyles = False
        MyBase.AutoSize = False
        MyBase.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        MyBase.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        MyBase.MultiSelect = True
        DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        MyBase.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

    End Sub


    Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        MyBase.OnColumnHeaderMouseClick(e)

    End Sub

    Protected Overrides Sub OnRowHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        MyBase.OnRowHeaderMouseClick(e)

    End Sub

    Protected Overrides Sub OnCellMouseDown(ByVal e As DataGridViewCellMouseEventArgs)

        If ModifierKeys & System.Windows.Forms.Keys.Control = 131072 Then
            MyBase.OnCellMouseDown(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Mono begins the edit of a clicked current cell before it selects it, so a plain click
        ' selects the cell first.
        Dim hit As HitTestInfo = HitTest(e.X, e.Y)
        If ModifierKeys = Keys.None And hit.Type = DataGridViewHitTestType.Cell Then
            ClearSelection()
            Rows(hit.RowIndex).Cells(hit.ColumnIndex).Selected = True
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Enter ends the edit and keeps the current cell.
        If keyData = Keys.Enter Then
            Return EndEdit()
        End If
        ' Mono's Escape cancels the edit without CellEndEdit and leaves the focus on the hidden editing box.
        If keyData = Keys.Escape And IsCurrentCellInEditMode Then
            CancelEdit()
            OnCellEndEdit(New DataGridViewCellEventArgs(CurrentCell.ColumnIndex, CurrentCell.RowIndex))
            Focus()
            Return True
        End If

        If keyData = Keys.Tab Or keyData = (Keys.Tab Or Keys.Shift) Then
            Exit Function
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

    Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)

        Dim myStr As String
        Dim myFloat As Single

        'if cell is in the row header
        If (e.ColumnIndex = -1 And e.RowIndex >= 0) Then
            Dim backGroundBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim gridBrush As SolidBrush = New SolidBrush(MyBase.GridColor)
            Dim gridLinePen As Pen = New Pen(gridBrush)
            Dim rowStringFormat As StringFormat = New StringFormat
            Dim foreBrush As SolidBrush = New SolidBrush(MyBase.RowHeadersDefaultCellStyle.ForeColor)

            Try

                'paints the background
                e.Graphics.FillRectangle(backGroundBrush, e.CellBounds)

                'paints the right and bottom borders
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                'draws the strings for the row header
                rowStringFormat.Alignment = StringAlignment.Center
                rowStringFormat.LineAlignment = StringAlignment.Center
                Select Case _myTypeFlag
                    Case 0 : myStr = "%"
                    Case 1 : myStr = "deg"
                    Case 2 : myStr = "ms"
                    Case 3 : myStr = "RPM"
                    Case 4 : myStr = "psi"
                    Case 5 : myStr = "kPa"
                    Case 6 : myStr = "Lambda"
                    Case Else : myStr = " "
                End Select
                e.Graphics.DrawString(myStr, e.CellStyle.Font, foreBrush, e.CellBounds, rowStringFormat)

            Finally
                gridLinePen.Dispose()
                gridBrush.Dispose()
                backGroundBrush.Dispose()
                foreBrush.Dispose()
                rowStringFormat.Dispose()
                e.Handled = True

            End Try

        End If

        'If cell is in the column header
        If (e.RowIndex = -1 And e.ColumnIndex >= -1) Then
            Dim backGroundBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim gridBrush As SolidBrush = New SolidBrush(MyBase.GridColor)
            Dim gridLinePen As Pen = New Pen(gridBrush)
            Dim colStringFormat As StringFormat = New StringFormat
            Dim foreBrush As SolidBrush = New SolidBrush(MyBase.RowHeadersDefaultCellStyle.ForeColor)
            Try
                'Paints the background
                e.Graphics.FillRectangle(backGroundBrush, e.CellBounds)

                'paints the right and buttom borders
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)


                'draws the strings for the column header
                colStringFormat.Alignment = StringAlignment.Center
                colStringFormat.LineAlignment = StringAlignment.Center

                If e.ColumnIndex = -1 Then
                    Select Case _myUnitFlag
                        Case 0 : myStr = frmGlobal.myDegChar & "F"
                        Case 1 : myStr = frmGlobal.myDegChar & "C"
                        Case 2 : myStr = "Volts"
                        Case 3 : myStr = "Volts"
                        Case 4 : myStr = "Index"
                        Case 5 : myStr = "psi"
                        Case 6 : myStr = "kPa"
                        Case 7 : myStr = "RPM"
                        Case Else : myStr = ""
                    End Select

                    e.Graphics.DrawString(myStr, e.CellStyle.Font, foreBrush, e.CellBounds, colStringFormat)
                Else
                    Select Case _myUnitFlag
                        Case 0 : myFloat = -40 + (20 * e.ColumnIndex) : myStr = myFloat.ToString("F0")
                        Case 1 : myFloat = -40 + (10 * e.ColumnIndex) : myStr = myFloat.ToString("F0")
                        Case 2 : myFloat = 8 + (0.5 * e.ColumnIndex) : myStr = myFloat.ToString("F1")
                        Case 3 : myFloat = 0.3125 * e.ColumnIndex : myStr = myFloat.ToString("F2")
                        Case 5 : myFloat = e.ColumnIndex : myStr = myFloat.ToString("F1")
                        Case 6 : myFloat = 6.5 * e.ColumnIndex : myStr = myFloat.ToString("F1")
                        Case 7 : myStr = frmGlobal.arrayData.rpmLabels(e.ColumnIndex)
                        Case Else : myStr = CStr(e.ColumnIndex + 1)

                    End Select

                    e.Graphics.DrawString(myStr, e.CellStyle.Font, foreBrush, e.CellBounds, colStringFormat)

                End If

            Finally
                gridLinePen.Dispose()
                gridBrush.Dispose()
                backGroundBrush.Dispose()
                foreBrush.Dispose()
                colStringFormat.Dispose()
                e.Handled = True
            End Try

        End If

        If e.Handled = False Then MyBase.OnCellPainting(e)

    End Sub

    Private Sub MyOtherDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing
        Dim tb As TextBox = DirectCast(e.Control, TextBox)
        AddHandler tb.KeyPress, AddressOf TextBox_KeyPress
    End Sub

    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-" Then
            Exit Sub
        ElseIf e.KeyChar = vbBack Then
            Exit Sub
        Else
            e.Handled = True
        End If
    End Sub

End Class

Public Class MyFrameBox
    Inherits GroupBox

    Private _borderColor As Color

    Sub New()
        _borderColor = Color.Black
    End Sub

    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim tSize As Size = TextRenderer.MeasureText(Me.Text, Me.Font)
        Dim borderRect As Rectangle = Me.ClientRectangle
        Dim borderPen As Pen = New Pen(_borderColor)

        'set borderrectangle
        borderPen.Alignment = Drawing2D.PenAlignment.Inset
        borderPen.LineJoin = Drawing2D.LineJoin.Round
        borderRect.Y = borderRect.Y + (tSize.Height / 2)
        borderRect.Height = borderRect.Height - (tSize.Height / 2) - 1
        borderRect.Width = borderRect.Width - 1    'added to prevent border from being drawn outside of plot area

        'draw the border
        e.Graphics.DrawRectangle(borderPen, borderRect)

        'declare originRectangle and widen the x point
        Dim originRect As Rectangle = Me.ClientRectangle
        originRect.X = originRect.X + 6

        'set width and height of the originRectangle based on text
        originRect.Width = tSize.Width
        originRect.Height = tSize.Height

        'draw the text
        e.Graphics.FillRectangle(New SolidBrush(Me.BackColor), originRect)
        e.Graphics.DrawString(Me.Text, Me.Font, New SolidBrush(Me.ForeColor), originRect)

    End Sub


End Class

Public Class MyToolStripTextBox
    Inherits ToolStripTextBox

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyIsValidFlag As Boolean
        Dim mySeparator, myGroupSeparator, myNegative, keyInput As String
        Dim myNumberFormatInfo As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        'Get set up
        mySeparator = myNumberFormatInfo.NumberDecimalSeparator
        myGroupSeparator = myNumberFormatInfo.NumberGroupSeparator
        myNegative = myNumberFormatInfo.NegativeSign
        keyInput = e.KeyChar.ToString()
        keyIsValidFlag = True

        'is key valid?
        If Char.IsDigit(e.KeyChar) Then
            'Digits are OK
        ElseIf keyInput.Equals(mySeparator) OrElse keyInput.Equals(myGroupSeparator) _
            OrElse keyInput.Equals(myNegative) Then
            ' Decimal separator is OK
        ElseIf e.KeyChar = vbBack Then
            ' Backspace key is OK
        Else
            ' Set keyInputHandeled to true to ignore the key input.
            If e.KeyChar = ControlChars.Cr Then
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                e.Handled = True
            End If
        End If

        'call the base procedure
        If keyIsValidFlag Then MyBase.OnKeyPress(e)

    End Sub

    Public Sub New()
        Me.TextBoxTextAlign = HorizontalAlignment.Center
    End Sub

    ' The box keeps the size it is given: Mono lays a hosted text box out at its text's width,
    ' which is none while the box is empty, and the box then stays one pixel wide.
    Public Overrides Function GetPreferredSize(ByVal constrainingSize As Size) As Size
        Return Size
    End Function

End Class

Public Class MyTextBox
    Inherits TextBox

    Private SpaceOK As Boolean = False

    Private _myMaxValue As Single = 100

    Public Property myMaxValue() As Single
        Get
            Return _myMaxValue
        End Get
        Set(ByVal value As Single)
            _myMaxValue = value
        End Set
    End Property

    Private _myMinValue As Single = 0

    Public Property myMinValue() As Single
        Get
            Return _myMinValue
        End Get
        Set(ByVal value As Single)
            _myMinValue = value
        End Set
    End Property

    Private _myValue As Single = 0

    Public Property myValue() As Single
        Get
            Return _myValue
        End Get
        Set(ByVal value As Single)
            _myValue = value
        End Set
    End Property

    Private _myFormat As String = "F1"

    Public Property myFormat() As String
        Get
            Return _myFormat
        End Get
        Set(ByVal value As String)
            _myFormat = value
        End Set
    End Property

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)


        If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Then
            e.Handled = True
            If e.KeyValue = Keys.Down Then
                SendKeys.Send("{TAB}")
            Else
                SendKeys.Send("+{TAB}")
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyIsValidFlag As Boolean
        Dim mySeparator, myGroupSeparator, myNegative, keyInput As String
        Dim myNumberFormatInfo As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        'Get set up
        mySeparator = myNumberFormatInfo.NumberDecimalSeparator
        myGroupSeparator = myNumberFormatInfo.NumberGroupSeparator
        myNegative = myNumberFormatInfo.NegativeSign
        keyInput = e.KeyChar.ToString()
        keyIsValidFlag = True

        'is key valid?
        If Char.IsDigit(e.KeyChar) Then
            'Digits are OK
        ElseIf keyInput.Equals(mySeparator) OrElse keyInput.Equals(myGroupSeparator) _
            OrElse keyInput.Equals(myNegative) Then
            ' Decimal separator is OK
        ElseIf e.KeyChar = vbBack Then
            ' Backspace key is OK
        ElseIf e.KeyChar = Chr(27) Then  'escape key is ok
            Me.Text = Format(myValue, myFormat)
        Else
            ' Set keyInputHandeled to true to ignore the key input.
            If e.KeyChar = ControlChars.Cr Then
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                e.Handled = True
            End If
        End If

        'call the base procedure
        If keyIsValidFlag Then MyBase.OnKeyPress(e)

    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)

        Call UpdateValue()
        MyBase.OnLostFocus(e)

    End Sub

    Private Sub UpdateValue()
        Dim myValue As Single
        Try
            myValue = Single.Parse(Me.Text)
        Catch
            myValue = 0
        End Try

        If myValue > _myMaxValue Then
            Me.myValue = _myMaxValue
        ElseIf myValue < _myMinValue Then
            Me.myValue = _myMinValue
        Else
            Me.myValue = myValue
        End If

        Me.Text = Format(_myValue, _myFormat)

    End Sub

    Public ReadOnly Property IntValue() As Integer
        Get
            Return Integer.Parse(Me.Text)
        End Get
    End Property

    Public ReadOnly Property SingleValue() As Decimal
        Get
            Return CDec(Single.Parse(Me.Text))
        End Get
    End Property

End Class

Public Class MyStringBox
    Inherits TextBox

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyInput As String
        Dim keyIsValidFlag As Boolean

        'Get set up
        keyInput = e.KeyChar.ToString()
        keyIsValidFlag = True

        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyChar = "," Then
            e.Handled = True
        Else

        End If

        'call the base procedure if it is OK
        If keyIsValidFlag Then MyBase.OnKeyPress(e)


    End Sub


End Class
