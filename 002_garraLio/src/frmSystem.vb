' Shows a dialog listing operating-system, screen, locale, network and display-DPI facts in a
' two-column ListView, and lets the user export them to a text file. The Load handler sizes the
' form, fills the list once through info, which builds every row with addItem, and then lays out
' the controls. moveForm runs again on every resize, so the list fills the client area above a
' centred button. The button handler writes the column headers and each row to a chosen file.
Imports System
Imports System.Drawing
Imports System.IO
Partial Public Class frmSystem
    Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmSystem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ClientSize = New Point(538, 400)
        Me.Text = "System Information"
        Me.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        info()
        moveForm()

    End Sub

    Private Sub frmSystem_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Private Sub moveForm()
        ListView1.Location = New Point(10, 10)
        ' The list keeps a 10-pixel margin on each side and leaves room below for the button and
        ' its 10-pixel gap, so at the 538x400 load size it is 518 wide.
        ListView1.Size = New Point(Me.ClientSize.Width - 20, Me.ClientSize.Height - Button1.Height - 20)
        Dim x, y As Integer
        ' CInt rounds the half-pixel case to even; a 75-wide button at width 538 gives (538-75)/2
        ' = 231.5, placed at x = 232.
        x = CInt((Me.ClientSize.Width - Button1.Width) / 2)
        y = Me.ClientSize.Height - Button1.Height - 10
        Button1.Location = New Point(x, y)
    End Sub

    Private Sub info()
        Dim my_Graphics As Graphics = Me.CreateGraphics()
        ListView1.View = View.Details
        ' The header and item labels are padded with spaces to one width because the export joins
        ' cells with no separator, so only the padding keeps the text file's value column aligned.
        ListView1.Columns.Add("Item              ", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Value", 300, HorizontalAlignment.Left)
        addItem("OS Name           ", My.Computer.Info.OSFullName.ToString)
        addItem("Version           ", My.Computer.Info.OSVersion.ToString)
        addItem("Primary Screen    ", Screen.PrimaryScreen.Bounds.Size.ToString)
        addItem("Locale            ", System.Globalization.CultureInfo.CurrentCulture.EnglishName.ToString)
        addItem("                  ", " ")
        addItem("ECU Mac Address   ", myMacAddress)
        addItem("ECU IP Address    ", myIpAddress)
        Dim i As Integer
        ' One row is added per address the host name resolves to, so a machine with several
        ' adapters or IPv6 addresses gets several Local IP Address rows.
        myIPHost = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
        For i = 0 To myIPHost.AddressList.Length - 1
            addItem("Local IP Address  ", myIPHost.AddressList(i).ToString)
        Next
        addItem("                  ", " ")
        addItem("dpiX              ", my_Graphics.DpiX)
        addItem("dpiY              ", my_Graphics.DpiY)
        my_Graphics.Dispose()
    End Sub

    Private Sub addItem(ByVal str1 As String, ByVal str2 As String)
        Dim lvt(1) As String
        lvt(0) = str1
        lvt(1) = str2
        Dim lvi As New ListViewItem(lvt)
        ListView1.Items.Add(lvi)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim SaveFileDialog1 As New SaveFileDialog
        Dim theFileName As String
        Dim sw As StreamWriter
        SaveFileDialog1.InitialDirectory = startUpDirectory
        SaveFileDialog1.Filter = "txt Files (*.txt)|*.txt|All Files (*.*)|*.*"
        SaveFileDialog1.AddExtension = True
        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim listLine As String
            theFileName = SaveFileDialog1.FileName
            sw = New StreamWriter(theFileName, False)
            listLine = ""
            Dim i, j As Integer
            For j = 0 To ListView1.Columns.Count - 1
                listLine = listLine & ListView1.Columns(j).Text
            Next
            sw.WriteLine(listLine)
            For i = 0 To ListView1.Items.Count - 1
                listLine = ""
                For j = 0 To ListView1.Columns.Count - 1
                    listLine = listLine & ListView1.Items(i).SubItems(j).Text
                Next
                sw.WriteLine(listLine)
            Next
            sw.Close()
        End If
        frmMain.myMsgBox("Done", myMsgBoxType.Ok)
    End Sub
    Private Sub frmSystem_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        Debug.Print(Me.ClientSize.ToString)

    End Sub
End Class
