' Main window that matches a package folder to a detected serial port and runs write or read
' sequences through routines held in other modules. Choosing a folder, by dialog or by drop, calls
' CheckPackageFolder; only after it returns True is FirmwareFiles.PackageID compared with the PID
' of each DWLPort entry, and a match enables Go and Read. PortNumber lists DWLPort in the same
' order, so its SelectedIndex is used directly as a DWLPort index. Waits are done by setting a
' flag, starting a one-shot timer and pumping messages until the timer's Tick clears the flag
' (Wait, PortOpenWait) or sets ComStatus to TIMEOUT. Received bytes reach RxBuffer from the serial
' port's event thread, and a serial error closes the port.
Option Strict Off
Option Explicit On
Partial Friend Class Main_Renamed
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set True just before Timer1 starts; the DoEvents loop in ButtonGo_Click spins until
	''' Timer1_Tick sets it back to False.
	''' </summary>
	Public Wait As Boolean
	''' <summary>
	''' Number of passes of the write loop in ButtonGo_Click. It is reset to 0 on each click and
	''' shown in txtContinueDisplay.
	''' </summary>
	Public continueCounter As Integer
    ''' <summary>
    ''' Timer1 interval in milliseconds, set to 500 in Main_Load, so a write run waits half a second
    ''' before its first step.
    ''' </summary>
    Public waitTimeModeChange As Integer

    ''' <summary>
    ''' Accepts a single dropped folder. It selects the first port whose PID appears in the
    ''' upper-cased package ID. Go and Read are disabled first, so they end up enabled only when a
    ''' port matches.
    ''' </summary>
    Private Sub Main_Renamed_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim s() As String
        s = e.Data.GetData(DataFormats.FileDrop)
        Dim i As Integer = 0

        ' A drop of two or more items changes nothing, not even the enabled state of the buttons.
        If s.Length = 1 Then
            FolderName = s(0)
            ButtonGo.Enabled = False
            ButtonRead.Enabled = False
            If CheckPackageFolder(FolderName) = True Then
                If DWLPort IsNot Nothing Then
                    For i = 0 To UBound(DWLPort)
                        ' Only PackageID is upper-cased and PID is compared as stored. For
                        ' example, PackageID "pkg_ab12" becomes "PKG_AB12", which contains PID
                        ' "AB12" but not "ab12".
                        If FirmwareFiles.PackageID.ToUpper.Contains(DWLPort(i).PID) And DWLPort(i).PID IsNot "" Then
                            PortNumber.SelectedIndex = i
                            ButtonGo.Enabled = True
                            ButtonRead.Enabled = True
                            Exit For
                        End If
                    Next
                End If
                ' The label shows the folder even when no port matched; in that case Go and Read
                ' stay disabled.
                LabelFolderName.Text = FolderName
            Else
                ' Clearing FolderName means a later LabelPortSelect_Click checks an empty name
                ' rather than the rejected folder.
                LabelFolderName.Text = ""
                FolderName = ""
                SubMsg(MSG.NO_FILES, "")
            End If
        End If
    End Sub

    Private Sub Main_Renamed_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Effect stays None for plain files or several items, so the form refuses those and
        ' DragDrop is not raised for them.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            '何らかのドロップされたものがある
            Dim s() As String
            s = e.Data.GetData(DataFormats.FileDrop)
            If s.Length() = 1 Then
                'ファイルまたはフォルダがドロップされた
                If System.IO.Directory.Exists(s(0)) Then
                    ' Move only allows the drop; DragDrop reads the path and does not move the
                    ' folder.
                    e.Effect = DragDropEffects.Move
                End If
            End If
        End If
    End Sub

    Private Sub Main_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = STR_CAPTION


        ' The working directory, which is the executable's folder only if the program was started
        ' from there.
        AppFolder = System.IO.Directory.GetCurrentDirectory
        PortCloseRequest = False
        PortOpenRetry = 0

        Dim cnt As Short
        With ProgressBar1
            .Value = 0
            .Visible = False
            .Step = 1
        End With
        ' GetUseComNo has to run before the list is built, because the list is read from DWLPort.
        Call GetUseComNo()

        PortNumber.Items.Clear()
        If DWLPort IsNot Nothing Then
            For cnt = 0 To UBound(DWLPort)
                ' Each item reads "PortNo  [PID]", and the item index equals the DWLPort index.
                PortNumber.Items.Add(DWLPort(cnt).PortNo & "  [" & DWLPort(cnt).PID & "]")
            Next
            PortNumber.Enabled = True
            ' Selecting an item raises PortNumber_SelectedIndexChanged, which touches Go and Read
            ' only once FirmwareFiles.PackageID is set.
            PortNumber.SelectedIndex = 0
        Else
            PortNumber.Enabled = False
        End If


        ButtonFolder.Enabled = True
        ' Go and Read start disabled and are enabled only when a chosen folder's package ID
        ' matches a port's PID.
        ButtonGo.Enabled = False
        ButtonExit.Enabled = True
        ButtonRead.Enabled = False

        ' Read stays hidden until debug mode is switched on by a Ctrl double-click on the folder
        ' label.
        ButtonRead.Visible = False

        CheckBoxCPU.Enabled = False
        CheckBoxDSP.Enabled = False
        CheckBoxEEPROM.Enabled = False
        CheckBoxBootLoader.Enabled = False

        Me.AllowDrop = True

        subInitParameter()

        gbxContinueOption.Visible = False
        cbxContinue.Visible = False
        txtContinueDisplay.Visible = False
        ' 500 ms pause used by ButtonGo_Click before the first step of a run.
        waitTimeModeChange = 500

    End Sub

    Private Sub TimeOut_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimeOut.Tick
		' One-shot: it stops itself, so each Start produces a single TIMEOUT status for code that
		' checks ComStatus.
		TimeOut.Stop()
		ComStatus = COM_STS.TIMEOUT
	End Sub

	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' One-shot; clearing Wait ends the message-pumping wait in ButtonGo_Click.
		Timer1.Stop()
		Wait = False
	End Sub

	''' <summary>
	''' SerialPort raises this event on a thread-pool thread, so RxBuffer and RxReceivedCount are
	''' shared with code on the UI thread. Under Mono, which never raises it, basComm's wait loop
	''' calls it. Under Option Strict Off, a non-zero BytesToRead counts as True.
	''' </summary>
	Friend Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
		If SerialPort1.IsOpen Then
			Do While SerialPort1.BytesToRead
				' Every byte is read; it is stored only while RxReceivedCount is within RxBuffer.
				Dim RxByte As Byte = CByte(SerialPort1.ReadByte)
				' RxReceivedCount is the next free slot. With an upper bound of 255, for example,
				' 256 bytes are stored and any more are read and lost.
				If RxReceivedCount <= UBound(RxBuffer) Then
					RxBuffer(RxReceivedCount) = RxByte
					RxReceivedCount = RxReceivedCount + 1
                End If
            Loop
        End If
    End Sub

    Private Sub SerialPort1_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPort1.ErrorReceived
        Dim err As String

        ' Five error types set a matching ComStatus; any other type leaves ComStatus unchanged.
        Select Case e.EventType
            Case System.IO.Ports.SerialError.Frame
                ComStatus = COM_STS.FRAMING_ERROR
                err = "Framing error"
            Case System.IO.Ports.SerialError.Overrun
                ComStatus = COM_STS.OVERRUN_ERROR
                err = "Overrun error"
            Case System.IO.Ports.SerialError.RXOver
                ComStatus = COM_STS.RX_OVER_ERROR
                err = "RX Over error"
            Case System.IO.Ports.SerialError.RXParity
                ComStatus = COM_STS.PARITY_ERROR
                err = "RX Parity error"
            Case System.IO.Ports.SerialError.TXFull
                ComStatus = COM_STS.TX_FULL_ERROR
                err = "TX Full error"
            Case Else
                err = "Unkwon error"
        End Select
        ' The port is closed on every error event, whatever its type.
        Try
            If SerialPort1.IsOpen Then
                SerialPort1.Close()
            End If
        Catch ex As Exception
            ' If Close throws in debug mode, the event type is logged here and then again below,
            ' so it appears twice in the log.
            If DebugMode = True Then
                subCommunicationLogWrite(LOG_TYPE.WRITE_STRING, e.EventType.ToString)
            End If
        End Try
        If DebugMode = True Then
            subCommunicationLogWrite(LOG_TYPE.WRITE_STRING, e.EventType.ToString)
        End If

	End Sub
	
	Private Sub ButtonFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFolder.Click
		Dim i As Integer
		
		
		' ShowDialog's result is not checked. On Cancel, SelectedPath keeps its earlier value, so
		' a folder picked before is checked again.
		FolderBrowserDialog1.ShowDialog(Me)
        ' The RFE2P address labels are cleared on every click, including a cancelled one.
        labRFE2PStart.Text = ""
        labRFE2PEnd.Text = ""

        If FolderBrowserDialog1.SelectedPath IsNot "" Then
            ButtonGo.Enabled = False
            ButtonRead.Enabled = False
            If CheckPackageFolder(FolderBrowserDialog1.SelectedPath) = True Then

                If DWLPort IsNot Nothing Then

                    For i = 0 To UBound(DWLPort)
                        If FirmwareFiles.PackageID.ToUpper.Contains(DWLPort(i).PID) And DWLPort(i).PID IsNot "" Then
                            PortNumber.SelectedIndex = i
                            ButtonGo.Enabled = True
                            ButtonRead.Enabled = True
                            Exit For
                        End If
                    Next
                End If

                ' Unlike the drop handler, FolderName is set only after the check succeeds, so a
                ' rejected path never reaches it.
                FolderName = FolderBrowserDialog1.SelectedPath
                LabelFolderName.Text = FolderName
            Else
                FolderName = ""
                LabelFolderName.Text = ""
                Call SubMsg(MSG.NO_FILES, "")
            End If
        End If
    End Sub

    Private Sub ButtonGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGo.Click
        '2013.12.02
        '   - Append "Go Questio Massage".

        '2013.12.09
        '   - Continuous Write Function Made.


        '--- 2013.12.02 Question Massage  ---------------------
        If SubMsg(MSG.PREMIT_SEND, "") = MsgBoxResult.No Then
            ' Answering No leaves the form untouched.
            Exit Sub
        End If
        '------------------------------------------------------

        '2013.01.08
        If DebugMode = True Then
            ' Each debug run starts a new log, written with the current time.
            subCommunicationLogWrite(LOG_TYPE.MAKE_NEW_FILE, Date.Now.ToString)
        End If
        Dim allControl As Control() = GetAllControls(Me)
        '全てのコントロールを無効にする
        Dim stat(UBound(allControl)) As Boolean
        Dim j As Integer
        ' Each control's Enabled state is saved at the same index in stat, so the loop at the end
        ' can put it back.
        For j = UBound(allControl) To 0 Step -1
            stat(j) = allControl(j).Enabled
            allControl(j).Enabled = False
        Next

        ' These are enabled again after the sweep, so the message stays visible and cbxContinue
        ' can still be unchecked during a run.
        LabelMsg.Enabled = True

        cbxContinue.Enabled = True
        gbxContinueOption.Enabled = True

        SetLastPower = True

        ProgressBar1.Visible = True
        ProgressBar1.Value = 0

        '--- 2013.12.09 Added Coding -----------------------------
        continueCounter = 0
        '---------------------------------------------------------

        Me.Cursor = Cursors.WaitCursor
        ' The marquee style animates while the state of the progress bar is unknown.
        ProgressBar1.Style = ProgressBarStyle.Marquee
        Wait = True
        Timer1.Interval = waitTimeModeChange
        Timer1.Start()
        ' DoEvents keeps the window painting during the waitTimeModeChange pause; the loop ends
        ' when Timer1_Tick clears Wait.
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While Wait

        ' cbxContinue is tested only at the end of a pass, so at least one pass always runs.
        ' Unchecking it during a pass ends the run after that pass.
        Do
            '--- 2013.12.09 Added Coding --------------------------------------------
            continueCounter = continueCounter + 1
            txtContinueDisplay.Text = continueCounter.ToString
            '-------------------------------------------------------------------------

            'Main CPU
            If CheckBoxCPU.CheckState = System.Windows.Forms.CheckState.Checked And FirmwareFiles.Cpu IsNot Nothing Then
                ' Order for the CPU step is: enter the boot loader, write Cpu, then exit the boot
                ' loader.
                If subEnterBootLoader() = False Then

                    '----------------error-------------------
                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True
                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If

                If subWriteMainCpu(FirmwareFiles.Cpu, False) = False Then

                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True
                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If

            End If
            ' This runs on every pass, even when the CPU box is unchecked or no Cpu file exists.
            If subExitBootLoader() = False Then

                If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                    Me.Cursor = Cursors.Default

                    With ProgressBar1
                        .Visible = False
                        .Value = 0
                    End With
                    ButtonExit.Enabled = True

                    LabelMsg.Visible = False
                    Exit Sub
                End If
            End If

            'Boot Loader
            If CheckBoxBootLoader.CheckState = System.Windows.Forms.CheckState.Checked And FirmwareFiles.Cpu IsNot Nothing Then

                ' The boot loader write uses the same Cpu file, passing True, and runs after the
                ' boot loader has been exited.
                If subWriteMainCpu(FirmwareFiles.Cpu, True) = False Then

                    '----------------error-------------------
                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True
                        Me.LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If

            End If

            'DSP User Application  so flash
            If CheckBoxDSP.CheckState = System.Windows.Forms.CheckState.Checked And FirmwareFiles.Dsp IsNot Nothing Then
                If subWriteDSP(FirmwareFiles.Dsp) = False Then
                    '------------------error---------------

                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True
                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If

            End If

            'RF E2P-------------------------------------------------------------------2013.12.10
            If CheckBoxRFE2P.CheckState = System.Windows.Forms.CheckState.Checked And FirmwareFiles.RFE2P IsNot Nothing And SizeRFE2P.SectorStartAddress <> 0 And SizeRFE2P.SectorEndAddress <> 0 Then
                If subWriteE2P() = False Then
                    '----------------error-------------------------------------2013.12.13

                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True

                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If
            End If

            'RF E2P Read----------------------------------------------------ADD RF_E2P

            If CheckBoxRFE2P.CheckState = System.Windows.Forms.CheckState.Checked And FirmwareFiles.RFE2P IsNot Nothing And SizeRFE2P.SectorStartAddress <> 0 And SizeRFE2P.SectorEndAddress <> 0 Then
                ' Runs straight after the write under the same condition, so each pass writes
                ' RFE2P and then reads it back.
                If subReadE2P() = False Then

                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With
                        ButtonExit.Enabled = True
                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If
            End If

        Loop While (cbxContinue.Checked = True)
        ' Reached only when every step succeeded or its failure message was answered with
        ' something other than OK.
        With ProgressBar1
            .Visible = False
            .Value = 0
        End With

        LabelMsg.Visible = False
        Me.Cursor = Cursors.Default

        ' Saved control states are put back only when the completion message returns OK.
        If SubMsg(MSG.COMPLETE_SEND, "") = MsgBoxResult.OK Then
            For j = 0 To UBound(allControl)
                allControl(j).Enabled = stat(j)
            Next
        End If

    End Sub

    Private Sub ButtonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub

    Private Sub LabelPortSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelPortSelect.Click
        Dim cnt As Integer
        Call GetUseComNo()

        PortNumber.Items.Clear()
        If DWLPort IsNot Nothing Then
            For cnt = 0 To UBound(DWLPort)
                PortNumber.Items.Add(DWLPort(cnt).PortNo & "  [" & DWLPort(cnt).PID & "]")
            Next
            PortNumber.Enabled = True
            ' Selects the first port, and the loop below may then move the selection to a matching
            ' one.
            PortNumber.SelectedIndex = 0

            ' The current FolderName is checked again, because the new port list can change which
            ' entry matches.
            If CheckPackageFolder(FolderName) = True Then
                Dim i As Integer = 0

                For i = 0 To UBound(DWLPort)
                    If FirmwareFiles.PackageID.ToUpper.Contains(DWLPort(i).PID) And DWLPort(i).PID IsNot "" Then
                        PortNumber.SelectedIndex = i
                        ButtonGo.Enabled = True
                        ButtonRead.Enabled = True
                        Exit For
                    End If
                Next
            End If
        Else
            PortNumber.Enabled = False
        End If

    End Sub


    Private Sub PortNumber_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortNumber.SelectedIndexChanged

        If FirmwareFiles.PackageID IsNot Nothing Then
            ' SelectedIndex is used as a DWLPort index, which relies on the list having been built
            ' from DWLPort in order.
            If FirmwareFiles.PackageID.ToUpper.Contains(DWLPort(PortNumber.SelectedIndex).PID) Then
                ButtonGo.Enabled = True
                ButtonRead.Enabled = True
            Else
                ButtonGo.Enabled = False
                ButtonRead.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl and a double-click toggles debug mode. Leaving it enables each box only when its
    ''' firmware file exists; the boot loader box, like CheckPackageFolder, is keyed to Cpu.
    ''' </summary>
    Private Sub LabelFolderName_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LabelFolderName.MouseDoubleClick
        ' Bit test on ModifierKeys, so Ctrl held with other modifier keys also counts.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            If DebugMode = False Then
                Me.Text = STR_CAPTION & "  -- Debug Mode --"
                ButtonRead.Visible = True
                CheckBoxCPU.Enabled = True
                CheckBoxBootLoader.Enabled = True
                CheckBoxDSP.Enabled = True
                ' The EEPROM box stays disabled in debug mode and is enabled only on leaving it,
                ' when an Eeprom file exists.
                CheckBoxEEPROM.Enabled = False
                DebugMode = True
            Else
                Me.Text = STR_CAPTION
                ButtonRead.Visible = False
                If FirmwareFiles.Cpu IsNot Nothing Then
                    CheckBoxCPU.Enabled = True
                Else
                    CheckBoxCPU.Enabled = False
                End If
                If FirmwareFiles.Cpu IsNot Nothing Then
                    CheckBoxBootLoader.Enabled = True
                Else
                    CheckBoxBootLoader.Enabled = False
                End If
                If FirmwareFiles.Dsp IsNot Nothing Then
                    CheckBoxDSP.Enabled = True
                Else
                    CheckBoxDSP.Enabled = False
                End If
                If FirmwareFiles.Eeprom IsNot Nothing Then
                    CheckBoxEEPROM.Enabled = True
                Else
                    CheckBoxEEPROM.Enabled = False
                End If

                DebugMode = False
            End If
        End If

    End Sub

    Private Sub ButtonRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRead.Click
        Dim allControl As Control() = GetAllControls(Me)
        '全てのコントールを無効にする
        Dim stat(UBound(allControl)) As Boolean
        Dim j As Integer

        '2013.12.02
        '   - Append "Read Questio Massage".

        If SubMsg(MSG.PREMIT_READ, "") = MsgBoxResult.No Then
            Exit Sub
        End If

        If DebugMode = True Then
            subCommunicationLogWrite(LOG_TYPE.MAKE_NEW_FILE, Date.Now.ToString)
        End If
        ' Saved from the last control to the first, matching indices with the restore loop at the
        ' end.
        For j = UBound(allControl) To 0 Step -1
            stat(j) = allControl(j).Enabled
            allControl(j).Enabled = False
        Next

        LabelMsg.Enabled = True

        With ProgressBar1
            .Visible = True
            .Value = 0
        End With
        Me.Cursor = Cursors.WaitCursor


        'Main CPU
        If CheckBoxCPU.CheckState = System.Windows.Forms.CheckState.Checked Then
            ' A failed CPU read always ends the run. It tries to enter the boot loader, and if
            ' that fails and OK is answered it exits there; otherwise it exits just below.
            If subReadMainCpu(FirmwareFiles.Cpu) = False Then
                If subEnterBootLoader() = False Then

                    If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                        Me.Cursor = Cursors.Default

                        With ProgressBar1
                            .Visible = False
                            .Value = 0
                        End With

                        ButtonExit.Enabled = True
                        LabelMsg.Visible = False
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.Default

                With ProgressBar1
                    .Visible = False
                    .Value = 0
                End With
                ButtonExit.Enabled = True
                LabelMsg.Visible = False
                Exit Sub

            End If
        End If

        'Boot Loader
        If CheckBoxBootLoader.CheckState = System.Windows.Forms.CheckState.Checked Then
            ' The boot loader box drives an FPGA read here, not a Cpu read.
            If subReadFPGA(FirmwareFiles.Fpga) = False Then

                If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                    Me.Cursor = Cursors.Default

                    With ProgressBar1
                        .Visible = False
                        .Value = 0
                    End With
                    ButtonExit.Enabled = True
                    LabelMsg.Visible = False
                    Exit Sub
                End If
            End If
        End If

        'DSP User Application  so flash
        If CheckBoxDSP.CheckState = System.Windows.Forms.CheckState.Checked Then
            If subReadDSP(FirmwareFiles.Dsp) = False Then
                '------------------error---------------

                If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                    Me.Cursor = Cursors.Default

                    With ProgressBar1
                        .Visible = False
                        .Value = 0
                    End With

                    ButtonExit.Enabled = True
                    LabelMsg.Visible = False
                    Exit Sub
                End If
            End If
        End If

        ' The completion message appears before the boot loader is exited, so an exit failure is
        ' reported after the read was reported as done.
        SubMsg(MSG.COMPLETE_READ, "")

        If subExitBootLoader() = False Then
            If SubMsg(MSG.FAIL, "") = MsgBoxResult.OK Then
                Me.Cursor = Cursors.Default

                With ProgressBar1
                    .Visible = False
                    .Value = 0
                End With
                ButtonExit.Enabled = True
                LabelMsg.Visible = False
                Exit Sub
            End If
        End If

        With ProgressBar1
            .Visible = False
            .Value = 0
        End With
        LabelMsg.Visible = False
        Me.Cursor = Cursors.Default

        ' On this path the saved states are put back without asking.
        For j = 0 To UBound(allControl)
            allControl(j).Enabled = stat(j)
        Next


    End Sub

    Private Sub TimerPortOpen_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPortOpen.Tick
        ' One-shot; clearing PortOpenWait ends a wait for the port to open.
        TimerPortOpen.Stop()
        PortOpenWait = False
    End Sub

    Private Sub CheckBoxBootLoader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxBootLoader.CheckedChanged
        If CheckBoxBootLoader.CheckState = Windows.Forms.CheckState.Checked Then
            ' Warns each time the box becomes checked, including when it is set from code;
            ' unchecking shows nothing.
            SubMsg(MSG.CAUTION_WRITING_BOOT, "")
        End If
    End Sub

    Private Sub btnE2PHex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnE2PHex.Click
        ' Modal, so this form waits until the hex window is closed.
        My.Forms.baseHex.ShowDialog()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Writes RFE2P without the confirmation prompt, without disabling controls and without
        ' checking the result.
        Call subWriteE2P()
    End Sub

End Class
