' Builds a full-window status display of fixed-disk sizes, physical memory and the busiest
' processes' CPU share, drawn as a star-framed text block in one label. When clsMain.PHandle is
' nonzero the form is embedded as a child of that window; otherwise it opens maximized and closes
' on a key, a click or a cursor move. Load fills disk and memory totals, creates the counters and
' starts two timers. tmrDisk refreshes the disk arrays, tmrPerCnt samples the counters, and both
' feed SetMessage, which rebuilds the label text from the shared fields.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Diagnostics.Process
Imports System.Text
Imports System.ComponentModel
Imports System.IO

Public Class frmMain

	''' <summary>
	''' Divisor that turns per-process counter values into a share of the whole machine; kept at
	''' least 1.
	''' </summary>
	Private CpuNum As Integer = 1
	Public Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
	Public Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
	Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer

	Private Declare Sub GetSystemInfo Lib "kernel32" (ByRef lpSystemInfo As SYSTEM_INFO)

	Private Const GWL_STYLE As Integer = (-16)
	Private Const WS_CHILD As Integer = &H40000000

	Public Structure RECT
		Public Left As Integer
		Public Top As Integer
		Public Right As Integer
		Public Bottom As Integer
	End Structure


	Private Structure SYSTEM_INFO
		Public dwOemID As Integer
		Public dwPageSize As Integer
		Public lpMinimumApplicationAddress As Integer
		Public lpMaximumApplicationAddress As Integer
		Public dwActiveProcessorMask As Integer
		Public dwNumberOfProcessors As Integer
		Public dwProcessorType As Integer
		Public dwAllocationGranularity As Integer
		Public dwReserved As Integer
	End Structure

	''' <summary>
	''' Last cursor position seen by MouseMove; -1 means no position has been recorded yet.
	''' </summary>
	Private xbef As Integer = -1
	Private ybef As Integer = -1

	''' <summary>
	''' Counter pool of 512 slots. PerCntn counts the slots in use, and PerCntv holds each slot's
	''' latest value.
	''' </summary>
	Private PerCnts(511) As Diagnostics.PerformanceCounter
	Private PerCntv(UBound(PerCnts)) As Double
	Private PerCntn As Integer

	Private TotalMem As Double
	Private FreeMem As Double

	''' <summary>
	''' Indexed by drive letter minus "A", so 32 slots cover letters A to Z.
	''' </summary>
	Private TotalDsk(31) As Double
	Private FreeDsk(UBound(TotalDsk)) As Double

	Private MyExeName As String

	Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			If clsMain.PHandle <> 0 Then
				Dim ParentRect As RECT
				GetWindowRect(clsMain.PHandle, ParentRect)
				' The style is replaced with WS_CHILD before SetParent, and the form is then sized
				' to the parent's rectangle, placed at its origin.
				SetWindowLong(MyBase.Handle.ToInt32, GWL_STYLE, WS_CHILD)
				SetParent(MyBase.Handle.ToInt32, clsMain.PHandle)
				Me.WindowState = FormWindowState.Normal
				Me.Left = 0
				Me.Top = 0
				Me.Width = ParentRect.Right - ParentRect.Left
				Me.Height = ParentRect.Bottom - ParentRect.Top
			Else
				Me.WindowState = FormWindowState.Maximized
			End If
			' ORing in &HFF000000 makes the alpha byte fully opaque whatever the configured colour
			' holds.
			lblMessage.ForeColor = Color.FromArgb(&HFF000000 Or clsEnv.Fields.DefaultForeColor)
			lblMessage.BackColor = Color.FromArgb(&HFF000000 Or clsEnv.Fields.DefaultBackColor)
			If clsMain.LicenseOk = False Then
				lblMessage.Text = "BelneZo" & vbCrLf _
								  & vbCrLf _
								  & "License Error..." & vbCrLf _
								  & vbCrLf _
								  & vbCrLf _
								  & ""
				frmMain_Resize(Nothing, Nothing)
				Exit Sub
			End If
			tmrDisk_Tick(Nothing, Nothing)
			' -1 marks free memory as not yet sampled, so SetMessage leaves the FREE column blank.
			TotalMem = My.Computer.Info.TotalPhysicalMemory / (1024 ^ 2)
			FreeMem = -1
			Dim sifo As SYSTEM_INFO
			GetSystemInfo(sifo)
			CpuNum = sifo.dwNumberOfProcessors
			If CpuNum <= 0 Then
				CpuNum = 1
			End If
			Dim i As Integer
			For i = 0 To UBound(PerCnts)
				PerCnts(i) = New Diagnostics.PerformanceCounter()
				PerCnts(i).CategoryName = "Process"
				PerCnts(i).CounterName = "% Processor Time"
			Next
			MyExeName = GetCurrentProcess.MainModule.ModuleName.ToLower()
			If Path.GetExtension(MyExeName) = ".exe" Then
				MyExeName = Path.GetFileNameWithoutExtension(MyExeName)
			End If

			PerCntInit()

			SetMessage(Nothing)
			frmMain_Resize(Nothing, Nothing)
			Application.DoEvents()
			tmrPerCnt.Interval = 1000
			tmrPerCnt.Enabled = True
			tmrDisk.Interval = 60000
			tmrDisk.Enabled = True
		Catch ex As Exception
		End Try
	End Sub

	Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		Try
			' Sizes the font so the lines plus four spare ones fill the label height, converting
			' 96 dpi pixels to points. For example, a 600-pixel label with 20 lines gives
			' 600*72/(24*96) = 18.75, stored as 19.
			Dim FontSize As Integer = lblMessage.Height * 72 / ((Split(lblMessage.Text, Environment.NewLine).Length + 4) * 96)
			lblMessage.Font = New Font("ＭＳ ゴシック", FontSize)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the counter list on every call. Slot 0 is free memory, followed by one slot per
	''' process instance except "_total" and this program. Each new counter's first NextValue only
	''' primes it, because rate counters need two samples. A slot is kept only if that call
	''' succeeds, and filling stops when the pool is full.
	''' </summary>
	Private Sub PerCntInit()
		Try
			PerCntn = 0
			Try
				PerCnts(PerCntn).CategoryName = "Memory"
				PerCnts(PerCntn).CounterName = "Available MBytes"
				PerCnts(PerCntn).MachineName = "."
				PerCnts(PerCntn).NextValue()
				PerCntv(PerCntn) = 0
				PerCntn += 1
			Catch ex As Exception
			End Try

			Dim PCatO As New Diagnostics.PerformanceCounterCategory("Process")
			Dim PInsNames As String() = PCatO.GetInstanceNames()
			Dim i As Integer
			For i = 0 To UBound(PInsNames)
				If PerCnts.Length <= PerCntn Then Exit Sub
				Dim temp As String = PInsNames(i).ToLower
				If temp = "_total" Or temp = MyExeName Then Continue For
				PerCnts(PerCntn).InstanceName = PInsNames(i)
				Try
					PerCnts(PerCntn).NextValue()
					PerCntv(PerCntn) = 0
					PerCntn += 1
				Catch ex As Exception
				End Try
			Next
		Catch ex As Exception
		End Try
	End Sub

	Private Sub tmrPerCnt_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrPerCnt.Tick
		Try
			tmrPerCnt.Enabled = False
			Dim CpuSum As Double = 0
			Dim CpuStr(-1) As String
			Dim i As Integer
			For i = 0 To PerCntn - 1
				If PerCnts(i).CategoryName = "Process" Then
					Try
						' Divides by CpuNum so that one process fully using one of 4 cores shows
						' 25.0 instead of 100.
						PerCntv(i) = Val(PerCnts(i).NextValue()) / CpuNum
						If PerCntv(i) > 0 Then
							CpuSum += PerCntv(i)
							ReDim Preserve CpuStr(UBound(CpuStr) + 1)
							CpuStr(UBound(CpuStr)) = String.Format("{0,6:0.0}", PerCntv(i)) & ":" & PerCnts(i).InstanceName
						End If
					Catch ex As Exception

					End Try
				ElseIf PerCnts(i).CategoryName = "Memory" Then
					Try
						PerCntv(i) = Val(PerCnts(i).NextValue())
						FreeMem = PerCntv(i)
					Catch ex As Exception

					End Try
				End If
			Next
			' The fixed-width, right-aligned number prefix makes the string sort follow the
			' numeric order, so the largest share comes last.
			Array.Sort(CpuStr)
			' Adds the unaccounted remainder, floored to one decimal, to the top entry. For
			' example, with a sum of 87.35 and a top entry of 40.0, Int(126.5)/10 = 12.6, giving
			' 52.6.
			Dim CpuIdl As Double = CType(CpuStr(UBound(CpuStr)).Substring(0, 6), Double) + _
								Int((100 - CpuSum) * 10) / 10
			CpuStr(UBound(CpuStr)) = String.Format("{0,6:0.0}", CpuIdl) & CpuStr(UBound(CpuStr)).Substring(6)

			Dim sbCpu As New StringBuilder("")
			' Lists at most six entries, from the largest down.
			For i = UBound(CpuStr) To 0 Step -1
				If UBound(CpuStr) - i > 5 Then Exit For
				sbCpu.AppendLine(CpuStr(i))
			Next
			SetMessage(sbCpu.ToString)
			' Re-enumerating after each sample picks up processes started since the last tick.
			PerCntInit()
		Catch ex As Exception
		Finally
			' Only the first sample comes after 1 second; every later one waits 10 seconds.
			tmrPerCnt.Interval = 10000
			tmrPerCnt.Enabled = True
		End Try
	End Sub

	Private Sub tmrDisk_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrDisk.Tick
		Try
			' The arrays are zeroed first, so a drive that has disappeared drops out of the
			' display.
			tmrDisk.Enabled = False
			Dim i0, i1, i2 As Integer
			For i0 = 0 To UBound(TotalDsk)
				TotalDsk(i0) = 0
				FreeDsk(i0) = 0
			Next
			For i1 = 0 To DriveInfo.GetDrives().Length - 1
				If DriveInfo.GetDrives()(i1).DriveType = DriveType.Fixed Then
					' Maps the drive letter to an index, so drive C goes to slot 2.
					i2 = Asc(DriveInfo.GetDrives()(i1).Name.Substring(0, 1).ToUpper) - 65
					TotalDsk(i2) = DriveInfo.GetDrives()(i1).TotalSize / (1024 ^ 2)
					FreeDsk(i2) = DriveInfo.GetDrives()(i1).TotalFreeSpace / (1024 ^ 2)
				End If
			Next
		Catch ex As Exception

		Finally
			tmrDisk.Interval = 60000
			tmrDisk.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' A Nothing argument shows a blank CPU line. The three blocks are joined, and every line is
	''' padded to the widest one and framed with "*".
	''' </summary>
	Private Sub SetMessage(ByVal cpuStr As String)
		Dim sbDsk As New StringBuilder("")
		sbDsk.AppendLine("PHYSICAL DISK SIZE(MB)")
		Dim i As Integer
		For i = 0 To UBound(TotalDsk)
			If TotalDsk(i) > 0 Then
				sbDsk.AppendLine(Chr(65 + i) & ":" & _
								String.Format("{0,11:#,##0}", TotalDsk(i)) & "(TOTAL)" & _
								String.Format("{0,11:#,##0}", FreeDsk(i)) & "(FREE)")
			End If
		Next
		sbDsk.AppendLine("")

		Dim sbMem As New StringBuilder("")
		sbMem.AppendLine("PHYSICAL MEMORY SIZE(MB)")
		If FreeMem < 0 Then
			sbMem.AppendLine("  " & _
								String.Format("{0,11:#,##0}", TotalMem) & "(TOTAL)           (FREE)")
		Else
			sbMem.AppendLine("  " & _
										String.Format("{0,11:#,##0}", TotalMem) & "(TOTAL)" & _
										String.Format("{0,11:#,##0}", FreeMem) & "(FREE)")
		End If
		sbMem.AppendLine("")
		Dim sbCpu As New StringBuilder("")
		sbCpu.AppendLine("CPU(%):PROCESS")
		If cpuStr = Nothing Then
			sbCpu.AppendLine("           ")
		Else
			sbCpu.Append(cpuStr)
		End If
		' Pads the CPU block until splitting it gives at least eight pieces, which keeps the frame
		' height steady as the process count changes.
		For i = UBound(Split(sbCpu.ToString, Environment.NewLine)) + 1 To 7
			sbCpu.AppendLine("")
		Next
		Dim sbWk As New StringBuilder("")
		sbWk.Append(sbDsk.ToString)
		sbWk.Append(sbMem.ToString)
		sbWk.Append(sbCpu.ToString)
		Dim TmpStr() As String = Split(sbWk.ToString, Environment.NewLine)
		Dim strcnt As Integer = 0
		For i = 0 To UBound(TmpStr)
			If strcnt < TmpStr(i).Length Then
				strcnt = TmpStr(i).Length
			End If
		Next
		sbWk = New StringBuilder("")
		sbWk.AppendLine(New String("*"c, strcnt + 2))
		' Skips the last piece, which is the empty string after the final line break.
		For i = 0 To UBound(TmpStr) - 1
			sbWk.AppendLine("*" & TmpStr(i) & New String(" "c, strcnt - TmpStr(i).Length) & "*")
		Next
		sbWk.AppendLine(New String("*"c, strcnt + 2))
		sbWk.AppendLine("")
		sbWk.AppendLine("")

		lblMessage.Text = sbWk.ToString
	End Sub

	''' <summary>
	''' Closing on input happens only when the form runs standalone. An embedded form ignores the
	''' input.
	''' </summary>
	Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, lblMessage.MouseDown
		Try
			If clsMain.PHandle = 0 Then
				Close()
			End If
		Catch ex As Exception
		End Try
	End Sub

	Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, lblMessage.KeyDown
		Try
			If clsMain.PHandle = 0 Then
				Close()
			End If
		Catch ex As Exception
		End Try
	End Sub

	Private Sub frmMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, lblMessage.MouseMove
		Try
			' The first event only records the position. A later move of more than 5 pixels on
			' either axis closes the standalone form, so small jitter is ignored.
			If xbef >= 0 And ybef >= 0 Then
				If Math.Abs(xbef - Cursor.Position.X) > 5 Or _
											Math.Abs(ybef - Cursor.Position.Y) > 5 Then
					If clsMain.PHandle = 0 Then
						Close()
					End If
				End If
			End If
			xbef = Cursor.Position.X
			ybef = Cursor.Position.Y
		Catch ex As Exception
		End Try
	End Sub


End Class
