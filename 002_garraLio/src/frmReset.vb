' Provides an ECU diagnostics window with three actions: erasing the EEPROM, resetting the digital
' and analog inputs and outputs, and writing a data acquisition dump to a text file. Loading the
' form closes frmMain's other windows, and disposing it calls frmMain.SetupAllWindows to bring
' them back. The dump runs as a loop on the UI thread and calls Application.DoEvents between page
' reads, so the Cancel button can set cancelFlag, which the loop tests before each read. The
' reset-I/O and dump actions are enabled only when passwordValidFlag is set.
#Region " Imports "

Imports System.IO
Imports System.Math

#End Region

Public Class frmReset

    ''' <summary>
    ''' Cleared at the start of each dump and set only by Button4_Click; the page loop stops at its
    ''' next test once it is True.
    ''' </summary>
    Private cancelFlag As Boolean

    ''' <summary>
    ''' Undoes the CloseAllWindows call made when the form loaded.
    ''' </summary>
    Private Sub frmReset_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        '------------------------------------------------------------------------------------------------------------
        ' This Sub sets the window visibility and checked flags when the form disposes
        '------------------------------------------------------------------------------------------------------------
        ' Records changes:
        ' 07.11.2010 Created
        '------------------------------------------------------------------------------------------------------------
        frmMain.SetupAllWindows()
    End Sub

    Private Sub frmReset_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------------------------------------------------------
        ' This Sub initializes the form for intial display
        '------------------------------------------------------------------------------------------------------------
        ' Records changes:
        ' 10.09.2010 Created
        '------------------------------------------------------------------------------------------------------------
        Dim X As Integer, Y As Integer

        Me.ClientSize = New System.Drawing.Point(700, 320) ' Size the form
        Me.Text = "ECU Diagnostics/Reset" ' Change the text of the application window
        ' Centres the form over frmMain; for example, with frmMain at Left 100 and Width 900 and
        ' this form 700 wide, X = 100 + 100 = 200.
        X = frmMain.Left + (frmMain.Width - Me.Width) / 2 ' Calculate the left edge of the window
        ' Height minus ClientRectangle.Height is frmMain's title bar and border height, so the
        ' form opens 50 pixels below the top of frmMain's client area.
        Y = frmMain.Top + (frmMain.Height - frmMain.ClientRectangle.Height) + 50
        Me.Left = X
        Me.Top = Y

        frmMain.CloseAllWindows()
        Button1.Text = "Reset EEprom:"
        Button2.Text = "Reset Inputs/Outputs:"
        Button3.Text = "Dump Data Acquisition:"
        Button1.AutoSize = True
        Button2.AutoSize = True
        Button3.AutoSize = True
        Button4.AutoSize = True
        Button1.TextAlign = ContentAlignment.MiddleCenter
        Button2.TextAlign = ContentAlignment.MiddleCenter
        Button3.TextAlign = ContentAlignment.MiddleCenter
        Button4.TextAlign = ContentAlignment.MiddleCenter
        ' Buttons 1 and 3 take Button2's width so the three action buttons form one column and the
        ' labels placed from Button3.Right line up beside them.
        Button1.Width = Button2.Width
        Button3.Width = Button2.Width
        WarningLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize10), FontStyle.Bold)
        WarningLabel.Text = "Warning:" & vbCrLf & "  Only use this a directed by Northwind Controls Inc." & vbCrLf & _
            "  or one of their representatives!"
        WarningLabel.Location = New Point(10, 10)
        WarningLabel.AutoSize = True

        Label1.Text = "This will erase all configuration data and reset the ECU to a factory state"
        Label3.Text = "This will create a Data Acquisition Dump Flle. It takes about 5 min."
        Label2.Text = "This will reset all the Digital Inputs, Digital Outputs and Analog Inputs"


        Button1.Location = New Point(10, 100)
        Button2.Location = New Point(10, 150)
        Button3.Location = New Point(10, 200)
        X = Button3.Right
        Label1.Location = New Point(X + 10, 100 + LabelToTextBoxOffset)
        Label2.Location = New Point(X + 10, 150 + LabelToTextBoxOffset)
        Label3.Location = New Point(X + 10, 200 + LabelToTextBoxOffset)
        dumpLabel.Location = New Point(10, 250)
        dumpLabel.Text = ""

        Button4.Location = New Point(10, 275)
        Button4.Visible = False
        Button4.Text = "Cancel"
        ' Only the EEPROM reset stays enabled without a valid password.
        Button2.Enabled = passwordValidFlag
        Button3.Enabled = passwordValidFlag
        Label2.Enabled = passwordValidFlag
        Label3.Enabled = passwordValidFlag
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        dumpLabel.Text = ""
        dataAcquisitionDump()
    End Sub

    ''' <summary>
    ''' Writes the directory, 16 values per line, and then pages 0 through maxDataAcqPage into
    ''' dataAcqDump.txt in iniDirectory, replacing any earlier file. Each page gets a header line
    ''' followed by 16 lines of 16 hex bytes. A page that fails to read is retried, and the retry
    ''' count is passed to ReadDataAcqPage. After too many failures on one page the whole dump stops
    ''' with errorFlag set.
    ''' </summary>
    Public Sub dataAcquisitionDump()
        '------------------------------------------------------------------------------------------------------------
        ' This Sub dumps the ECU data acquisition directory and pages to a file for diagnostics
        ' Writes the entire dump to a text file.
        '------------------------------------------------------------------------------------------------------------
        ' Records changes:
        ' 07.11.2010 Created
        '------------------------------------------------------------------------------------------------------------
        Dim fileName As String ' Dump file name
        Dim idx As Integer
        Dim k As Integer
        Dim j As Integer
        Dim tempStr As String
        Dim temp As UShort
        Dim maxDataAcqPage As UShort
        Dim pageRead As UShort
        Dim flag As Boolean
        Dim readCount As Boolean
        Dim errorCount As UShort
        Dim errorFlag As Boolean

        cancelFlag = False
        Button3.Enabled = False
        Button4.Visible = True
        fileName = iniDirectory & "dataAcqDump.txt"
        ' Create or Overwrite the file. 
        frmMain.Cursor = Cursors.WaitCursor
        Using sw1 As StreamWriter = New StreamWriter(fileName)
            readCount = ReadDataAcqDirectory()
            ' The loop writes groups of 16 entries; for example, UBound 255 gives k = 0, 16, ...
            ' 240, which is 16 lines covering all 256 entries.
            For k = 0 To UBound(dataAcquisitionDirectory) - 15 Step 16
                tempStr = ""
                For j = k To k + 15
                    tempStr = tempStr & pad(dataAcquisitionDirectory(j).ToString("F0"), 6)
                Next
                sw1.WriteLine(tempStr)
            Next
            temp = 0
            ' &H7FFF is 32767, so the loop expects pages 0 through 32767, 32768 pages in all.
            maxDataAcqPage = &H7FFF
            ' Turns off frmMain's timer so its Tick handler cannot run during the DoEvents calls
            ' in the loop; it is turned back on at the end whatever the outcome.
            frmMain.Timer1.Enabled = False
            tempStr = ""
            sw1.WriteLine(tempStr)
            pageRead = 0
            flag = False
            errorCount = 0
            ' Lets the form repaint and show dumpLabel before the first read.
            Application.DoEvents()
            dumpLabel.Visible = True
            Do Until flag Or errorFlag Or cancelFlag
                '-------------------------------------------------------------------------------------
                dumpLabel.Text = " Page " & pageRead.ToString("F0") & " of " & maxDataAcqPage.ToString("F0")
                ' errorCount is the number of failed attempts so far on this page, so the first
                ' try passes 0.
                readCount = ReadDataAcqPage(pageRead, LowByteUI(errorCount))
                '-------------------------------------------------------------------------------------
                If readCount Then
                    ' The header records how many retries a page needed before it was read.
                    If errorCount > 0 Then
                        tempStr = pad(pageRead.ToString("F0"), 6) & "ErrorCount " & pad(errorCount.ToString("F0"), 6)
                    Else
                        tempStr = pad(pageRead.ToString("F0"), 6)
                    End If
                    sw1.WriteLine(tempStr)
                    For idx = 0 To 255 Step 16
                        tempStr = ""
                        For j = idx To idx + 15
                            ' Hex writes no leading zero, so a byte of 10 appears as A and 255 as
                            ' FF.
                            tempStr = tempStr & pad(Hex(dataAcquisitionPage(j)), 3)
                        Next
                        sw1.WriteLine(tempStr)
                    Next
                    tempStr = ""
                    sw1.WriteLine(tempStr)
                    pageRead = pageRead + 1
                    ' The retry count starts over for each page.
                    errorCount = 0
                    If pageRead = maxDataAcqPage + 1 Then
                        flag = True
                    End If
                Else
                    Debug.Print("error Count " & errorCount & " page " & pageRead)
                    errorCount = errorCount + 1
                    ' errorCount starts at 0, so the ninth failed read on the same page makes it
                    ' 9, which ends the dump instead of moving on to the next page.
                    If errorCount > 8 Then
                        pageRead = pageRead + 1
                        errorCount = 0
                        errorFlag = True
                    End If
                End If
                ' Processes pending clicks, including Cancel, and repaints the page counter
                ' between reads.
                Application.DoEvents()
            Loop
            sw1.Close()
        End Using
        frmMain.Cursor = Cursors.Default
        Button4.Visible = False
        Button3.Enabled = passwordValidFlag
        ' If a read error and a cancel both happen, the error message is shown.
        If errorFlag Then
            tempStr = "Data Acquisition Dump - Error!" & vbCrLf & "File: " & fileName
            dumpLabel.Text = tempStr
            System.Media.SystemSounds.Asterisk.Play()
        Else
            If cancelFlag Then
                tempStr = "Data Acquisition Dump - Cancled!" & vbCrLf & "File: " & fileName
                dumpLabel.Text = tempStr
                System.Media.SystemSounds.Asterisk.Play()
            Else
                tempStr = "Data Acquisition Dump - Done!" & vbCrLf & "File: " & fileName
                dumpLabel.Text = tempStr
                System.Media.SystemSounds.Asterisk.Play()
            End If
        End If
        frmMain.Timer1.Enabled = True
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim flagE As Boolean

        dumpLabel.Text = "Resetting eeprom - Please Wait"
        ' sendResetEeprom returns True on success, and that result chooses the message below.
        flagE = sendResetEeprom()

        '-------------------------------------------------------------------------------------------------------------
        ' when eeprom is reset we have to get a new data file form the PC.
        '-------------------------------------------------------------------------------------------------------------
        ecuOnline = False
        ' Refreshes the status bar after ecuOnline is cleared, which happens whether or not the
        ' reset succeeded.
        frmMain.UpdateStatusBar()

        If flagE Then
            dumpLabel.Text = "Reset eeprom done!"
        Else
            dumpLabel.Text = "Reset eeprom error!"
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        resetInsAndOuts()
        dumpLabel.Text = "Digital Inputs, Digital Outputs and Analog Inputs Reset!"
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Only sets the flag; the dump loop notices it after the page read in progress finishes.
        cancelFlag = True
    End Sub
End Class
