#Region "Option And Import Statements"

Option Explicit On
Imports System.Globalization

#End Region
''' <summary>
''' This class extends the basic textbox and provides automatic bound enforcement
''' for the value entered by the user.
''' </summary>
''' <remarks></remarks>
Public Class MyTextBox
    Inherits TextBox

#Region "Local Variables"
    ''' <summary>
    ''' With these defaults, accepted values lie between 0 and 100 and are shown with no decimals
    ''' ("F0").
    ''' </summary>
    Dim _myMaxValue As Single = 100
    Dim _myMinValue As Single = 0
    Dim _myValue As Single = 0
    Dim _myFormat As String = "F0"
    Dim SpaceOK As Boolean = False
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the max value allowed in the textbox.
    ''' If a value larger than this is entered, then it will be reset to this value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property myMaxValue() As Single
        Get
            Return _myMaxValue
        End Get
        Set(ByVal Value As Single)
            ' This only stores the limit. The current value is not clamped again until UpdateValue
            ' runs on lost focus.
            _myMaxValue = Value
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the min value allowed in the textbox.
    ''' If a value smaller is enterd, then the textbox will be reset to this value
    ''' when it loses focus.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property myMinValue() As Single
        Get
            Return _myMinValue
        End Get
        Set(ByVal Value As Single)
            _myMinValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the numeric value inside the textbox.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property myValue() As Single
        Get
            Return _myValue
        End Get
        Set(ByVal Value As Single)
            ' Setting the value does not change Text. Text is only rewritten by UpdateValue or the
            ' Escape key.
            _myValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the format to be used for the custom textbox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property myFormat() As String
        Get
            Return _myFormat
        End Get
        Set(ByVal Value As String)
            _myFormat = Value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles pressing the up and down arrow keys on the textbox
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Up and Down are turned into Tab and Shift+Tab, so they move focus to the next or
        ' previous control instead of moving the caret.
        If (e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up) Then
            e.Handled = True
            If (e.KeyValue = Keys.Down) Then
                SendKeys.Send("{TAB}")
            Else
                SendKeys.Send("+{TAB}")
            End If

        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub

    ''' <summary>
    ''' Handles pressing of a key, letting only numeric input through and
    ''' handling the escape and enter keys.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim d_key As String
        Dim d_sep As String
        Dim d_negSign As String
        Dim d_thousands As String
        ' Separators and the sign come from the current culture, so in a culture like de-DE the
        ' decimal key is "," and the group key is ".".
        Dim numberFormat As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
        Dim number_handled As Boolean

        d_sep = numberFormat.NumberDecimalSeparator
        d_thousands = numberFormat.NumberGroupSeparator
        d_negSign = numberFormat.NegativeSign
        d_key = e.KeyChar.ToString


        ' This is never cleared, so the base method always runs. Whether a character is inserted
        ' is decided only by e.Handled.
        number_handled = True
        ' The empty branches pass the character through unchanged. Filtering is per key, so text
        ' like "1-2" or "1.2.3" can still be typed and is only caught by the parse in UpdateValue.
        If Char.IsDigit(e.KeyChar) Then

        ElseIf d_key.Equals(d_sep) Or d_key.Equals(d_thousands) Then

        ElseIf d_key.Equals(d_negSign) Then

        ElseIf e.KeyChar = Chr(Keys.Back) Then

        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            ' Escape throws away what was typed and shows the last committed value again.
            Me.Text = Format(myValue, myFormat)

        ElseIf (e.KeyChar = Chr(Keys.Enter)) Then
            ' Enter is swallowed, which also avoids the beep, and moves focus on. Leaving the box
            ' then commits the value through OnLostFocus.
            e.Handled = True
            SendKeys.Send("{TAB}")

            'handles preventing Windows' error beep
        Else
            e.Handled = True

        End If

        If number_handled Then
            MyBase.OnKeyPress(e)
        End If

    End Sub

    ''' <summary>
    ''' Resets the value back to the largest allowable value if the value entered is too large.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        ' The value is clamped and reformatted before the base method raises LostFocus, so
        ' handlers see the final text.
        UpdateValue()
        MyBase.OnLostFocus(e)
    End Sub
#End Region

#Region "Methods excluding event handlers"
    Private Sub UpdateValue()
        Dim testValue As Single

        'Intermediate variable to hold the text box contents
        Try
            ' Parsing uses the current culture. Empty or unparsable text becomes 0 and is then
            ' clamped, so with a minimum of 5 an empty box shows 5.
            testValue = Single.Parse(Me.Text)
        Catch
            testValue = 0
        End Try


        'Make sure that the text box never displays an invalid value
        If (testValue > _myMaxValue) Then
            ' For example, with limits 0 to 100, typing 250 gives 100 and typing -3 gives 0.
            Me.myValue = _myMaxValue

        ElseIf (testValue < _myMinValue) Then

            Me.myValue = _myMinValue
        Else
            Me.myValue = testValue
        End If

        ' With format "F0", a value of 12.6 is shown as "13", while myValue keeps 12.6.
        Me.Text = Format(_myValue, _myFormat)

    End Sub
#End Region

#Region "Read only properties"

    ''' <summary>
    ''' Convenience property that returns the value inside the textbox as an
    ''' integer value.  For some reason, VB.NET does not provide a read-only
    ''' way to get to an integer field without bypassing properties and accessing
    ''' the field directly.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IntValue() As Integer
        Get
            ' This parses Text, not myValue, so Text must hold a whole number (as with format
            ' "F0"). Text such as "12.5" makes Integer.Parse throw.
            Return Integer.Parse(Me.Text)
        End Get
    End Property


    ''' <summary>
    ''' Convenience property that returns the value inside the textbox as a
    ''' decimal value.  For some reason, VB.NET does not provide a read-only
    ''' way to get to a decimal field without bypassing properties and accessing
    ''' the field directly.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SingleValue() As Decimal
        Get
            ' This reads Text directly, so uncommitted typing is included. Text that does not
            ' parse makes it throw.
            Return CDec(Single.Parse(Me.Text))
        End Get
    End Property

#End Region

End Class
