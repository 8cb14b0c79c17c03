' Lets the user edit the names of 7 digital inputs and 10 digital outputs, each held to 8
' characters. SetupWindow restores the form's placement from its saveWindow entry, builds the
' framed label and text box pairs on the first call only, and then fills the boxes from
' engineData. When a box loses focus, its text is trimmed, fitted to 8 characters and compared
' with the stored name. Only a changed name updates engineData's string and byte array, calls
' frmEthernet.WriteUserData and refreshes the menu names. Closing records the open flag and window
' state, and may hide the form instead of disposing it.
Option Explicit On
Option Strict On
Option Infer Off

Public Class frmDigitalNames
   ''' <summary>
   ''' Index of this form's entry in the shared saveWindow array. It is set to 69 in the
   ''' constructor, the same value frmActivated writes to windowWithFocus.
   ''' </summary>
   Private windowNumber As Integer
   ''*********************************************************************************************
   ''
   ''	Description		: Form's constructor.
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

      Me.Text = "Setup Digital Input/Output Names (8 character max)"

      windowNumber = 69
      ' While this is True, SetupWindow will build the controls, and both lost-focus handlers
      ' ignore events.
      setupFlag = True

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: Things to do when form activated
   ''
   ''	Parameters		: 
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

      ' windowWithFocus is shared state that holds 69 while this form is active and is reset to 0
      ' by frmDeactivate.
      windowWithFocus = 69

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: Things to do when form is de-activated
   ''
   ''	Parameters		: 
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

      windowWithFocus = 0

   End Sub


   ''*********************************************************************************************
   ''
   ''	Description		: Host is asking the form to close
   ''
   ''	Parameters		: 
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

      ' Only a close by the user clears the open flag. Any other close reason leaves it as it was.
      If e.CloseReason = CloseReason.UserClosing Then

         saveWindow(windowNumber).open = False

      End If

      ' The window state is recorded for every close reason, so the next SetupWindow can restore
      ' it.
      saveWindow(windowNumber).windowState = CInt(Me.WindowState)

      ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. The
      ' instance and its built controls survive, so a later SetupWindow skips SetupFrame and just
      ' reloads the data.
      If overrideDisposeFlag = True Then

         e.Cancel = True
         Me.Visible = False

      End If

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: Setup the window for displaying
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Public Sub SetupWindow()

      saveWindow(windowNumber).open = True

      ' The saved position is applied only in Normal state. The saved window state is then applied
      ' unconditionally on the next line.
      If Me.WindowState = FormWindowState.Normal Then

         Me.Top = saveWindow(windowNumber).top
         Me.Left = saveWindow(windowNumber).left

      End If
      Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

      ' The client area is forced to 650x350 on every call, so the saved width and height are not
      ' used here. The Point is converted to a Size.
      Me.ClientSize = CType(New Point(650, 350), Size)

      ' On the first call the controls are built inside SuspendLayout and ResumeLayout. setupFlag
      ' is cleared so that later calls only reload data and the focus handlers begin saving edits.
      If setupFlag = True Then

         Me.SuspendLayout()

         Call SetupFrame()

         setupFlag = False

         Call loadData()

         Me.ResumeLayout()

      Else

         Call loadData()

      End If

      Me.Visible = True

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: save the form's position
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Public Sub SaveFormPosition()

      ' Bounds are captured only in Normal state, so minimized or maximized geometry never
      ' overwrites the saved position.
      If Me.WindowState = FormWindowState.Normal Then

         saveWindow(windowNumber).top = Me.Top
         saveWindow(windowNumber).left = Me.Left
         saveWindow(windowNumber).width = Me.Width
         saveWindow(windowNumber).height = Me.Height

      End If

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: MDI Child - User finished resizing
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

      Call SaveFormPosition()

      Me.Refresh()

   End Sub

   ''*********************************************************************************************
   ''
   ''	Description		: Setup the frame on the window
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private setupFlag As Boolean

   ''' <summary>
   ''' A VB upper bound of 6 gives 7 input slots (0 to 6). The output arrays below have 10 (0 to 9).
   ''' </summary>
   Private inFrame(6) As MyFrameBox
   Private inLabel(6) As Label
   Private inText(6) As MyStringBox

   Private outFrame(9) As MyFrameBox
   Private outLabel(9) As Label
   Private outText(9) As MyStringBox

   Private Sub SetupFrame()

      Dim i As Integer

      ' Each input gets its own frame containing a "Name" label and a text box. The box's Tag
      ' holds the slot index, which inTextLostFocus reads back.
      For i = 0 To UBound(inFrame)

         inFrame(i) = New MyFrameBox()
         Me.Controls.Add(inFrame(i))
         inFrame(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
         inFrame(i).Text = "Digital Input #" & CStr(i + 1) & " "

         inLabel(i) = New Label()
         inFrame(i).Controls.Add(inLabel(i))
         With inLabel(i)
            .Text = "Name"
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Location = New Point(10, 25)
         End With

         inText(i) = New MyStringBox
         inFrame(i).Controls.Add(inText(i))
         With inText(i)
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            ' The label is AutoSize, so its Right edge follows its text width, and the box starts
            ' 10 pixels past it.
            .Location = New Point(inLabel(i).Right + 10, inLabel(i).Top)
            .Width = 80
            .Tag = i
            .TextAlign = HorizontalAlignment.Center
         End With
         AddHandler inText(i).LostFocus, AddressOf inTextLostFocus

      Next i

      With inFrame(0)
         .Location = New Point(10, 10)
         .Size = CType(New Point(150, 55), Size)
      End With

      ' Inputs 0 to 3 form the first row, each one placed 10 pixels right of the previous. Frames
      ' are 150 wide, so the step is 160 and frame 3 starts at x=490.
      For i = 1 To UBound(inFrame)

         inFrame(i).Size = inFrame(0).Size

         If i < 4 Then

            With inFrame(i)
               .Location = New Point(inFrame(i - 1).Right + 10, inFrame(i - 1).Top)
            End With
         Else
            With inFrame(i)
               ' Inputs 4 to 6 sit one row lower, shifted left by half a frame width. For i=4:
               ' inFrame(0).Right 160 + 10 - 75 = 95, and y = 65 + 10 = 75. This centres the row
               ' under the gaps of the first row.
               .Location = New Point(CInt(inFrame(i - 4).Right + 10 - inFrame(0).Width / 2#), inFrame(i - 4).Bottom + 10)
            End With
         End If
      Next i

      For i = 0 To UBound(outFrame)

         outFrame(i) = New MyFrameBox()
         Me.Controls.Add(outFrame(i))
         outFrame(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
         outFrame(i).Text = "Digital Output #" & CStr(i + 1) & " "

         outLabel(i) = New Label()
         outFrame(i).Controls.Add(outLabel(i))
         With outLabel(i)
            .Text = "Name"
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Location = New Point(10, 25)
         End With

         outText(i) = New MyStringBox
         outFrame(i).Controls.Add(outText(i))
         With outText(i)
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Location = New Point(outLabel(i).Right + 10, outLabel(i).Top)
            .Width = 80
            .Tag = i
            .TextAlign = HorizontalAlignment.Center
         End With
         AddHandler outText(i).LostFocus, AddressOf outTextLostFocus


      Next i

      With outFrame(0)
         ' Outputs start 20 pixels below the last input frame. inFrame(6).Bottom is 75 + 55 = 130,
         ' so outFrame(0) sits at y=150.
         .Location = New Point(10, inFrame(UBound(inFrame)).Bottom + 20)
      End With
      outFrame(0).Size = inFrame(0).Size

      For i = 1 To UBound(outFrame)

         outFrame(i).Size = outFrame(0).Size

         If i < 4 Then

            With outFrame(i)
               .Location = New Point(outFrame(i - 1).Right + 10, outFrame(i - 1).Top)
            End With
         ElseIf i < 8 Then
            With outFrame(i)
               ' Outputs 4 to 7 line up under outputs 0 to 3. Their y is outFrame(3).Bottom + 10 =
               ' 205 + 10 = 215.
               .Location = New Point(outFrame(i - 4).Left, outFrame(3).Bottom + 10)
            End With
         Else
            With outFrame(i)
               ' Outputs 8 and 9 use columns i-7 (frames 1 and 2) in a third row at
               ' outFrame(4).Bottom + 10 = 280. Their bottom at 335 stays inside the 350 client
               ' height.
               .Location = New Point(outFrame(i - 7).Left, outFrame(4).Bottom + 10)
            End With
         End If
      Next i

   End Sub
   ''*********************************************************************************************
   ''
   ''	Description		: Load the data into the digital input and output Text Boxes
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub loadData()

      Dim i As Integer

      ' The loop bounds come from the control arrays, so engineData must hold at least 10 output
      ' and 7 input names. Stored names are trimmed for display.
      For i = 0 To UBound(outFrame)
         outText(i).Text = Trim(engineData.digitalOutputName(i).nameString)
      Next

      For i = 0 To UBound(inFrame)
         inText(i).Text = Trim(engineData.digitalInputName(i).nameString)
      Next

   End Sub
   ''*********************************************************************************************
   ''
   ''	Description		: Update the digital input nameString from the array
   ''
   ''	Parameters		: None
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub UpdateAnalog()
      ' Rebuilds each input name string from its byte array and shows it. The loop runs to
      ' engineData's upper bound, so inText must have at least that many boxes.
      Dim i As Integer

      For i = 0 To UBound(engineData.digitalInputName)
         engineData.digitalInputName(i).nameString = ByteArrayToString(engineData.digitalInputName(i).nameArray)
         inText(i).Text = Trim(engineData.digitalInputName(i).nameString)
      Next

   End Sub
   ''*********************************************************************************************
   ''
   ''	Description		: Digital input Text Box lost its focus
   ''
   ''	Parameters		: sender - Which text box sending the message
   ''							: e - arguments passed in with the message
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub inTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim which As Integer
      Dim myText As String
      Dim myTextBox As MyStringBox

      ' Skipped while setupFlag is True, before the controls have been built and filled.
      If setupFlag = False Then

         myTextBox = CType(sender, MyStringBox)
         which = CInt(myTextBox.Tag)
         myText = myTextBox.Text
         myText = Trim(myText)

         ' Entries are fitted to 8 characters. For example, "Pump" (length 4) goes through pad
         ' with a target of 8, and "Compressor1" is cut to "Compress".
         If Len(myText) < 8 Then

            myText = pad(myText, 8)

         Else
            myText = Microsoft.VisualBasic.Left(myText, 8)
         End If

         ' The fitted text is compared with the stored name, so leaving a box unchanged triggers
         ' no write and no menu refresh.
         If Not engineData.digitalInputName(which).nameString = myText Then

            engineData.digitalInputName(which).nameString = myText
            ' The string and its byte array are kept in step, since UpdateAnalog rebuilds the
            ' string from the array.
            engineData.digitalInputName(which).nameArray = StringToByteArray(myText)
            ' Reloading every box shows the stored value trimmed, replacing whatever the user
            ' typed.
            Call loadData()

            ' The user data is sent only after engineData holds the new name.
            frmEthernet.WriteUserData()

            Call updateDigitalInputNames() 'Update Menu items

         End If

      End If

   End Sub
   ''*********************************************************************************************
   ''
   ''	Description		: Digital output Text Box lost its focus
   ''
   ''	Parameters		: sender - Which text box sending the message
   ''							: e - arguments passed in with the message
   ''
   ''	Returns			: None
   ''
   ''*********************************************************************************************
   Private Sub outTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim which As Integer
      Dim myText As String
      Dim myTextBox As MyStringBox

      ' The output handler follows the same rules as inTextLostFocus: it is ignored during setup,
      ' the text is fitted to 8 characters, and it acts only on a real change.
      If setupFlag = False Then

         myTextBox = CType(sender, MyStringBox)
         which = CInt(myTextBox.Tag)
         myText = myTextBox.Text
         myText = Trim(myText)

         If Len(myText) < 8 Then

            myText = pad(myText, 8)

         Else
            myText = Microsoft.VisualBasic.Left(myText, 8)
         End If

         If Not engineData.digitalOutputName(which).nameString = myText Then

            engineData.digitalOutputName(which).nameString = myText
            engineData.digitalOutputName(which).nameArray = StringToByteArray(myText)
            Call loadData()

            ' The write happens after engineData is updated and before the output menu names are
            ' refreshed.
            frmEthernet.WriteUserData()
            Call updateDigitalOutputNames() 'Update Menu items
         End If

      End If

   End Sub
End Class
