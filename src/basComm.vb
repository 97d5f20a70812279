Imports Microsoft.Win32

''' <summary>
''' Serial transfers to the Digital Wireless unit, on this protocol (our own design; the device
''' stand-in stubs/dwl_device.py answers the same):
''' Line: SerialPort1 on DWLPort(PortNumber.SelectedIndex).PortNo, ComBaudrate, ComParity, 8 data
''' bits, 1 stop bit.
''' Request: a command byte, a memory byte, the address (4 bytes, big-endian), the length (2 bytes,
''' big-endian), the data of a write, then one checksum byte: the low byte of the sum of all bytes
''' before it.
''' Commands: CpuMode (&amp;H41) enters the boot loader, &amp;H51 leaves it, &amp;H45 erases length
''' bytes from the address, &amp;H57 writes the data, &amp;H52 reads length bytes. Memories: 0 CPU
''' flash, 1 DSP flash, 2 FPGA flash, 3 RF E2P. A write or a read carries 256 bytes at most.
''' Answer: &amp;H06 (ACK), followed for a read by the bytes and their own checksum byte (the low
''' byte of their sum); &amp;H15 (NAK) for a bad checksum, an unknown command or memory, or a length
''' over 256.
''' </summary>
Module basComm

    Public Enum COM_STS
        NO_ERROR
        TIMEOUT
        FRAMING_ERROR
        OVERRUN_ERROR
        RX_OVER_ERROR
        PARITY_ERROR
        TX_FULL_ERROR
    End Enum

    ''' <summary>
    ''' The RF E2P rows: column 0 the address in hex, columns "0" to "15" the data bytes in hex.
    ''' </summary>
    Public HexTable As DataTable

    Public ComBaudrate As Integer = 38400
    Public ComParity As IO.Ports.Parity = IO.Ports.Parity.None
    Public ComStatus As COM_STS = COM_STS.NO_ERROR
    Public PortOpenWait As Boolean

    Private Const CMD_EXIT As Byte = &H51
    Private Const CMD_ERASE As Byte = &H45
    Private Const CMD_WRITE As Byte = &H57
    Private Const CMD_READ As Byte = &H52
    Private Const MEM_CPU As Byte = 0
    Private Const MEM_DSP As Byte = 1
    Private Const MEM_FPGA As Byte = 2
    Private Const MEM_RFE2P As Byte = 3
    Private Const ACK As Byte = &H6
    Private Const NAK As Byte = &H15
    Private Const MAX_DATA As Integer = 256
    ' The length field holds 16 bits, so a larger sector is erased in pieces of this size.
    Private Const MAX_ERASE As Integer = &H8000
    Private Const MAX_RETRY As Integer = 3
    Private Const MAX_PORT_OPEN As Integer = 3

    ' Mono never raises SerialPort.DataReceived, so there the wait loop calls the handler itself.
    Private ReadOnly IsMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Private LogFileName As String

    ''' <summary>
    ''' One request to the unit; a read leaves its bytes in Answer and, where Target is set, copies
    ''' them into Target from Offset on.
    ''' </summary>
    Private Class Request
        Public Command As Byte
        Public Memory As Byte
        Public Address As Integer
        Public Length As Integer
        ' The bytes of a write; for an RF E2P read, the bytes expected back.
        Public Data() As Byte
        Public Answer() As Byte
        Public Target() As Int16
        Public Offset As Integer
    End Class

    ''' <summary>
    ''' Fills DWLPort with every serial port listed under HARDWARE\DEVICEMAP\SERIALCOMM, with the
    ''' PID_xxxx of the USB device whose Device Parameters name that port, or "" where none does.
    ''' DWLPort stays Nothing when no port is found.
    ''' </summary>
    Public Sub GetUseComNo()
        DWLPort = Nothing
        Dim SerialComm As RegistryKey = Registry.LocalMachine.OpenSubKey("HARDWARE\DEVICEMAP\SERIALCOMM")
        If SerialComm Is Nothing Then Exit Sub
        Dim Usb As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Enum\USB")
        Dim Count As Integer = 0
        For Each ValueName As String In SerialComm.GetValueNames
            Dim Port As stPortAndPID
            Port.PortNo = CStr(SerialComm.GetValue(ValueName))
            Port.PID = ""
            If Usb IsNot Nothing Then
                For Each DeviceName As String In Usb.GetSubKeyNames
                    Dim PidIndex As Integer = DeviceName.ToUpper.IndexOf(STR_PACKID)
                    If PidIndex < 0 Then Continue For
                    Dim Device As RegistryKey = Usb.OpenSubKey(DeviceName)
                    For Each InstanceName As String In Device.GetSubKeyNames
                        Dim Parameters As RegistryKey = Device.OpenSubKey(InstanceName & "\Device Parameters")
                        If Parameters IsNot Nothing Then
                            If CStr(Parameters.GetValue("PortName")) = Port.PortNo Then
                                Port.PID = Mid(DeviceName, PidIndex + 1, 8).ToUpper
                            End If
                            Parameters.Close()
                        End If
                    Next
                    Device.Close()
                Next
            End If
            ReDim Preserve DWLPort(Count)
            DWLPort(Count) = Port
            Count = Count + 1
        Next
        If Usb IsNot Nothing Then Usb.Close()
        SerialComm.Close()
    End Sub

    Public Function subEnterBootLoader() As Boolean
        If fncRun("Connecting to the boot loader", {fncRequest(CByte(CpuMode), MEM_CPU, 0, 0)}) Then Return True
        If ComStatus = COM_STS.TIMEOUT And RxReceivedCount = 0 Then SubMsg(MSG.UNABLECONNECT, "")
        Return False
    End Function

    Public Function subExitBootLoader() As Boolean
        Dim Ret As Boolean = fncRun("Leaving the boot loader", {fncRequest(CMD_EXIT, MEM_CPU, 0, 0)})
        If Main_Renamed.SerialPort1.IsOpen Then Main_Renamed.SerialPort1.Close()
        Return Ret
    End Function

    ''' <summary>
    ''' Writes the sectors of the S-record image whose BootArea flag equals BootArea, each erased
    ''' first where its EraseEnable is set.
    ''' </summary>
    Public Function subWriteMainCpu(ByVal FileName As String, ByVal BootArea As Boolean) As Boolean
        Dim RomData() As stSectorData = Nothing
        If Not fncLoadMot(FileName, RomData) Then Return False
        Dim Requests As New List(Of Request)
        Dim i As Integer
        For i = 0 To UBound(RomData)
            With SizeCpu.Sector(i)
                If .BootArea = BootArea And RomData(i).PageData IsNot Nothing Then
                    If .EraseEnable Then subAddErase(Requests, MEM_CPU, .SectorStartAddress, .SectorSize)
                    subAddPages(Requests, CMD_WRITE, MEM_CPU, RomData(i))
                End If
            End With
        Next
        Return fncRun(If(BootArea, "Writing CPU boot area", "Writing CPU application"), Requests)
    End Function

    Public Function subWriteDSP(ByVal FileName As String) As Boolean
        Dim RomData() As stSectorData = Nothing
        If Not fncFileOpenHex(FileName, RomData, SizeDsp.Sector, SizeDsp.Page) Then Return False
        Dim Requests As New List(Of Request)
        For Each Sector As stSectorData In RomData
            If Sector.PageData IsNot Nothing Then
                subAddErase(Requests, MEM_DSP, Sector.SectorStartAddress, SizeDsp.Sector)
                subAddPages(Requests, CMD_WRITE, MEM_DSP, Sector)
            End If
        Next
        Return fncRun("Writing DSP flash", Requests)
    End Function

    Public Function subWriteE2P() As Boolean
        If HexTable Is Nothing Then Return False
        Return fncRun("Writing RF E2P", fncE2PRequests(CMD_WRITE))
    End Function

    ''' <summary>
    ''' Reads back the rows that subWriteE2P writes; a difference shows MSG.VERIFY_ERROR.
    ''' </summary>
    Public Function subReadE2P() As Boolean
        If HexTable Is Nothing Then Return False
        Dim Requests As List(Of Request) = fncE2PRequests(CMD_READ)
        If Not fncRun("Verifying RF E2P", Requests) Then Return False
        For Each Req As Request In Requests
            If Not Req.Answer.SequenceEqual(Req.Data) Then
                If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_ERROR, "VERIFY " & Hex(Req.Address))
                SubMsg(MSG.VERIFY_ERROR, "")
                Return False
            End If
        Next
        Return True
    End Function

    Public Function subReadMainCpu(ByVal FileName As String) As Boolean
        Dim RomData() As stSectorData = Nothing
        If Not fncLoadMot(FileName, RomData) Then Return False
        Return fncReadRom("Reading CPU flash", MEM_CPU, RomData, FileName)
    End Function

    Public Function subReadFPGA(ByVal FileName As String) As Boolean
        Dim RomData() As stSectorData = Nothing
        If Not fncFileOpenHex(FileName, RomData, SizeFpga.Sector, SizeFpga.Page) Then Return False
        Return fncReadRom("Reading FPGA flash", MEM_FPGA, RomData, FileName)
    End Function

    Public Function subReadDSP(ByVal FileName As String) As Boolean
        Dim RomData() As stSectorData = Nothing
        If Not fncFileOpenHex(FileName, RomData, SizeDsp.Sector, SizeDsp.Page) Then Return False
        Return fncReadRom("Reading DSP flash", MEM_DSP, RomData, FileName)
    End Function

    ''' <summary>
    ''' MAKE_NEW_FILE starts a new log in AppFolder holding Text; WRITE_STRING adds Text as a line,
    ''' WRITE_ERROR adds it as a line marked as an error.
    ''' </summary>
    Public Sub subCommunicationLogWrite(ByVal LogType As LOG_TYPE, ByVal Text As String)
        Select Case LogType
            Case LOG_TYPE.MAKE_NEW_FILE
                LogFileName = IO.Path.Combine(AppFolder, "COMLOG_" & Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".txt")
                IO.File.WriteAllText(LogFileName, Text & vbCrLf)
            Case LOG_TYPE.WRITE_STRING
                If LogFileName Is Nothing Then subCommunicationLogWrite(LOG_TYPE.MAKE_NEW_FILE, Date.Now.ToString)
                IO.File.AppendAllText(LogFileName, Text & vbCrLf)
            Case LOG_TYPE.WRITE_ERROR
                subCommunicationLogWrite(LOG_TYPE.WRITE_STRING, "ERROR " & Text)
        End Select
    End Sub

    ' fncFileOpenMot has no error handler: a file that can't be read or parsed fails the step here.
    Private Function fncLoadMot(ByVal FileName As String, ByRef RomData() As stSectorData) As Boolean
        Try
            Return fncFileOpenMot(FileName, RomData, SizeCpu)
        Catch ex As Exception
            If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_ERROR, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads every page of RomData into its ReadData and saves them as READ_&lt;name&gt;.txt.
    ''' </summary>
    Private Function fncReadRom(ByVal Text As String, ByVal Memory As Byte, ByVal RomData() As stSectorData, ByVal FileName As String) As Boolean
        Dim Requests As New List(Of Request)
        For Each Sector As stSectorData In RomData
            If Sector.PageData IsNot Nothing Then subAddPages(Requests, CMD_READ, Memory, Sector)
        Next
        If Not fncRun(Text, Requests) Then Return False
        subRomData2TextFile(DBG.WRITE_READ_DATA, RomData, FileName)
        Return True
    End Function

    Private Function fncRequest(ByVal Command As Byte, ByVal Memory As Byte, ByVal Address As Integer, ByVal Length As Integer) As Request
        Return New Request With {.Command = Command, .Memory = Memory, .Address = Address, .Length = Length}
    End Function

    Private Sub subAddErase(ByVal Requests As List(Of Request), ByVal Memory As Byte, ByVal Address As Integer, ByVal Size As Integer)
        Dim Offset As Integer
        For Offset = 0 To Size - 1 Step MAX_ERASE
            Requests.Add(fncRequest(CMD_ERASE, Memory, Address + Offset, Math.Min(MAX_ERASE, Size - Offset)))
        Next
    End Sub

    ''' <summary>
    ''' Adds the requests that write each page's SendData, or read it back into its ReadData, in
    ''' pieces of MAX_DATA bytes at most.
    ''' </summary>
    Private Sub subAddPages(ByVal Requests As List(Of Request), ByVal Command As Byte, ByVal Memory As Byte, ByVal Sector As stSectorData)
        Dim Offset As Integer
        Dim i As Integer
        For Each Page As stPageData In Sector.PageData
            For Offset = 0 To Page.SendData.Length - 1 Step MAX_DATA
                Dim Req As Request = fncRequest(Command, Memory, Page.PageStartAddress + Offset, Math.Min(MAX_DATA, Page.SendData.Length - Offset))
                If Command = CMD_WRITE Then
                    ReDim Req.Data(Req.Length - 1)
                    For i = 0 To Req.Length - 1
                        Req.Data(i) = CByte(Page.SendData(Offset + i))
                    Next
                Else
                    Req.Target = Page.ReadData
                    Req.Offset = Offset
                End If
                Requests.Add(Req)
            Next
        Next
    End Sub

    ''' <summary>
    ''' One request per HexTable row whose address lies from SizeRFE2P.SectorStartAddress to
    ''' SizeRFE2P.SectorEndAddress, each with the row's 16 data bytes.
    ''' </summary>
    Private Function fncE2PRequests(ByVal Command As Byte) As List(Of Request)
        Dim Requests As New List(Of Request)
        Dim i As Integer
        For Each Row As DataRow In HexTable.Rows
            Dim Address As Integer = Convert.ToInt32(Row(0), 16)
            If Address >= SizeRFE2P.SectorStartAddress And Address <= SizeRFE2P.SectorEndAddress Then
                Dim Req As Request = fncRequest(Command, MEM_RFE2P, Address, 16)
                ReDim Req.Data(15)
                For i = 0 To 15
                    Req.Data(i) = Convert.ToByte(Row(i.ToString), 16)
                Next
                Requests.Add(Req)
            End If
        Next
        Return Requests
    End Function

    ''' <summary>
    ''' Sends the requests one by one, showing Text in LabelMsg and counting them in ProgressBar1.
    ''' </summary>
    Private Function fncRun(ByVal Text As String, ByVal Requests As IList(Of Request)) As Boolean
        With Main_Renamed
            .LabelMsg.Text = Text
            .LabelMsg.Visible = True
            .ProgressBar1.Style = ProgressBarStyle.Continuous
            .ProgressBar1.Maximum = Requests.Count
            .ProgressBar1.Value = 0
        End With
        For Each Req As Request In Requests
            If Not fncSendFrame(Req) Then Return False
            Main_Renamed.ProgressBar1.PerformStep()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Opens SerialPort1 on the chosen port when it is closed or holds another port, retrying
    ''' after TimerPortOpen; after MAX_PORT_OPEN failed tries it shows MSG.CANT_FOUND_COM_PORT.
    ''' </summary>
    Private Function fncPortOpen() As Boolean
        With Main_Renamed.SerialPort1
            If DWLPort Is Nothing OrElse Main_Renamed.PortNumber.SelectedIndex < 0 Then
                SubMsg(MSG.CANT_FOUND_COM_PORT, "")
                Return False
            End If
            Dim PortName As String = DWLPort(Main_Renamed.PortNumber.SelectedIndex).PortNo
            If .IsOpen And .PortName <> PortName Then .Close()
            If .IsOpen Then Return True
            .PortName = PortName
            .BaudRate = ComBaudrate
            .Parity = ComParity
            .DataBits = 8
            .StopBits = IO.Ports.StopBits.One
            PortOpenRetry = 0
            Do
                Try
                    .Open()
                    Return True
                Catch ex As Exception
                    PortOpenRetry = PortOpenRetry + 1
                    If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_ERROR, ex.Message)
                End Try
                If PortOpenRetry >= MAX_PORT_OPEN Then
                    SubMsg(MSG.CANT_FOUND_COM_PORT, "")
                    Return False
                End If
                PortOpenWait = True
                Main_Renamed.TimerPortOpen.Start()
                Do
                    Application.DoEvents()
                Loop While PortOpenWait
            Loop
        End With
    End Function

    ''' <summary>
    ''' Sends one frame and waits for its whole answer in RxBuffer. A NAK, a timeout or a bad read
    ''' checksum is retried MAX_RETRY times, counted in TotalRetryCount; a line error fails at once.
    ''' </summary>
    Private Function fncSendFrame(ByVal Req As Request) As Boolean
        ComStatus = COM_STS.NO_ERROR
        RxReceivedCount = 0
        If Not fncPortOpen() Then Return False
        Dim Port As IO.Ports.SerialPort = Main_Renamed.SerialPort1
        Dim DataLength As Integer = If(Req.Command = CMD_WRITE, Req.Length, 0)
        Dim Frame(8 + DataLength) As Byte
        Frame(0) = Req.Command
        Frame(1) = Req.Memory
        Frame(2) = CByte((Req.Address >> 24) And &HFF)
        Frame(3) = CByte((Req.Address >> 16) And &HFF)
        Frame(4) = CByte((Req.Address >> 8) And &HFF)
        Frame(5) = CByte(Req.Address And &HFF)
        Frame(6) = CByte((Req.Length >> 8) And &HFF)
        Frame(7) = CByte(Req.Length And &HFF)
        If DataLength > 0 Then Array.Copy(Req.Data, 0, Frame, 8, DataLength)
        Frame(8 + DataLength) = fncChecksum(Frame, 0, 8 + DataLength)
        Dim AnswerLength As Integer = If(Req.Command = CMD_READ, Req.Length + 2, 1)
        Dim Retry As Integer = 0
        Dim Failure As String
        Do
            RxReceivedCount = 0
            ComStatus = COM_STS.NO_ERROR
            If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_STRING, "TX " & fncHexText(Frame, Frame.Length))
            Try
                Port.DiscardInBuffer()
                Port.Write(Frame, 0, Frame.Length)
            Catch ex As Exception
                If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_ERROR, ex.Message)
                Return False
            End Try
            Main_Renamed.TimeOut.Stop()
            Main_Renamed.TimeOut.Start()
            Do
                Application.DoEvents()
                If IsMono AndAlso Port.IsOpen AndAlso Port.BytesToRead > 0 Then Main_Renamed.SerialPort1_DataReceived(Port, Nothing)
            Loop While ComStatus = COM_STS.NO_ERROR And RxReceivedCount < AnswerLength And Not (RxReceivedCount > 0 AndAlso RxBuffer(0) = NAK)
            Main_Renamed.TimeOut.Stop()
            If DebugMode And RxReceivedCount > 0 Then subCommunicationLogWrite(LOG_TYPE.WRITE_STRING, "RX " & fncHexText(RxBuffer, RxReceivedCount))
            If ComStatus <> COM_STS.NO_ERROR Then
                Failure = ComStatus.ToString
            ElseIf RxBuffer(0) <> ACK Then
                Failure = "NAK"
            ElseIf Req.Command = CMD_READ AndAlso RxBuffer(AnswerLength - 1) <> fncChecksum(RxBuffer, 1, Req.Length) Then
                Failure = "CHECKSUM"
            Else
                If Req.Command = CMD_READ Then
                    ReDim Req.Answer(Req.Length - 1)
                    Array.Copy(RxBuffer, 1, Req.Answer, 0, Req.Length)
                    If Req.Target IsNot Nothing Then Array.Copy(Req.Answer, 0, Req.Target, Req.Offset, Req.Length)
                End If
                Return True
            End If
            If DebugMode Then subCommunicationLogWrite(LOG_TYPE.WRITE_ERROR, Failure)
            If Retry >= MAX_RETRY Or (ComStatus <> COM_STS.NO_ERROR And ComStatus <> COM_STS.TIMEOUT) Then Return False
            Retry = Retry + 1
            TotalRetryCount = TotalRetryCount + 1
        Loop
    End Function

    ''' <summary>
    ''' The low byte of the sum of Count bytes of Data from Start on.
    ''' </summary>
    Private Function fncChecksum(ByVal Data() As Byte, ByVal Start As Integer, ByVal Count As Integer) As Byte
        Dim Sum As Integer = 0
        Dim i As Integer
        For i = Start To Start + Count - 1
            Sum = Sum + Data(i)
        Next
        Return CByte(Sum And &HFF)
    End Function

    Private Function fncHexText(ByVal Data() As Byte, ByVal Count As Integer) As String
        Return BitConverter.ToString(Data, 0, Count).Replace("-", " ")
    End Function

End Module
