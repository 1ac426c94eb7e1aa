' Implements an About box that shows the product name and version, and closes itself after five
' seconds or on any key. Load starts the timer and calls GetReseler, which reads an optional
' reseller address from files beside the executable. When GetReseler returns False, Load stores
' the built-in default in ReselerURL, which the Label5 click handler later opens.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmAbout
	Inherits System.Windows.Forms.Form
	Private ReselerURL As String
	Const c_DEFReseler As String = "https://store.vendor.example/en/"

	Private Function GetReseler() As Boolean
		On Error Resume Next
		Dim l_URLMark As String
		Dim ReselerURLF As String
		Dim ff As Short
		Dim url_line As String
		Dim lMark As Short
		
		l_URLMark = "URL="
		
		ReselerURLF = My.Application.Info.DirectoryPath & "\reseler.url"
		If IsFile(ReselerURLF) Then
			ff = FreeFile
			FileOpen(ff, ReselerURLF, OpenMode.Input)
			' The first line is read and thrown away; only the second line is checked for the URL=
			' prefix, in any case, and the trimmed rest becomes ReselerURL, e.g. "url= abc" gives
			' "abc".
			url_line = LineInput(ff)
			url_line = LineInput(ff)
			lMark = InStr(UCase(url_line), l_URLMark)
			If lMark = 1 Then
				If Len(url_line) > Len(l_URLMark) Then
					ReselerURL = Trim(Microsoft.VisualBasic.Right(url_line, Len(url_line) - Len(l_URLMark)))
				End If
			End If
			FileClose(ff)
			
			' The function returns True and changes the labels only if reseler.bmp also exists;
			' otherwise Load overwrites any address read above with the default.
			ReselerURLF = My.Application.Info.DirectoryPath & "\reseler.bmp"
			
			If IsFile(ReselerURLF) Then
				Label5.Text = ReselerURL
				Label6.Text = "buy now from our reseler:"
				GetReseler = True
			End If
			
		End If
		
	End Function
	
	Private Sub frmAbout_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		' Any key stops the timer and closes the form; the key is marked handled only when its
		' code is 0.
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Timer1.Enabled = False
		Me.Close()
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error Resume Next
		Timer1.Interval = 5000
		Timer1.Enabled = True
		If My.Application.Info.ProductName = "" Then MsgBox("App.ProductName ?", MsgBoxStyle.Critical, "")
		
		' The caption shows only the major and minor version, e.g. version 2.3 gives "v.2.3" after
		' the product name.
		Label1.Text = My.Application.Info.ProductName & " v." & VB6.Format(My.Application.Info.Version.Major) & "." & VB6.Format(My.Application.Info.Version.Minor)
		
		If Not GetReseler Then
			ReselerURL = c_DEFReseler
		End If

	End Sub
	
	Private Sub frmAbout_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		Timer1.Enabled = False
	End Sub
	
	Private Sub Label3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label3.Click
		Process.Start("mailto:" & Label3.Text)
	End Sub
	
	Private Sub Label5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label5.Click
		Process.Start(ReselerURL)
	End Sub
	
	Private Sub Picture1_Click()
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' The timer is stopped before closing so Tick does not fire again.
		Timer1.Enabled = False
		Me.Close()
	End Sub
End Class
