' Loads firmware package files: it picks firmware files from a folder by name tags, reads a
' package-ID settings file into shared size, checksum and serial-port settings, and parses Intel
' HEX, Motorola S-record and channel-plan hex files into memory images. CheckPackageFolder drives
' the flow: it clears FirmwareFiles and the main form's checkboxes, classifies the folder's files,
' calls fncFileOpenPID, and only after that succeeds calls fncFileOpenRFE2P and checks its rows
' against the range the PID file gave. The HEX and S-record readers fill sector/page arrays of
' stSectorData. In debug mode they pass the arrays to subRomData2TextFile, which writes a hex dump
' to the application folder.
Imports System.IO

Module basFileOpen
    ''' <summary>
    ''' CheckPackageFolder matches these tags and extensions as substrings of the upper-cased full
    ''' path, so they must be upper case. STR_CPU2 is a second tag that also marks a CPU file.
    ''' EEPROM and channel-plan files share ".HEX", and the EEPROM test runs first, so a file
    ''' carrying both tags is not taken as a channel plan.
    ''' </summary>
    Public Const STR_CPU As String = "_CPU_"
    Public Const STR_CPU2 As String = "_3RD_"
    Public Const STR_DSP As String = "_DSP_"
    Public Const STR_FPGA As String = "_FPGA_"
    Public Const STR_EEPROM As String = "_EEPROM_"
    Public Const STR_PACKID As String = "PID_"
    Public Const STR_RFE2P As String = "CHANNEL_PLAN"
    Public Const STR_CPU_EXT As String = ".SREC"
    Public Const STR_DSP_EXT As String = ".LDR"
    Public Const STR_FPGA_EXT As String = ".HEXOUT"
    Public Const STR_EEPROM_EXT As String = ".HEX"
    Public Const STR_PACKID_EXT As String = ".TXT"
    Public Const STR_RFE2P_EXT As String = ".HEX"


    '<FileName>          :加載的檔案名稱
    '<RomData>           :加載檔案所創建的資料型態
    '<SectorSize>        :此資料型態Sector資料長度
    '<PageSize>          :此資料型態Page資料長度
    Public Function fncFileOpenHex(FileName As String, ByRef RomData() As basDefine.stSectorData, SectorSize As Integer, PageSize As Integer) As Boolean
        ' Parses Intel HEX text into RomData, a growable array of sectors of pages. Each data byte
        ' lands in sector addr \ SectorSize, page (addr Mod SectorSize) \ PageSize, at the
        ' remaining offset within that page. Returns True when the whole text is read.
        Dim StrBuff As String = ""
        Dim i As Short
        Dim tmpAddrs As Integer
        Dim tmpType As Short = 0
        Dim tmpAddrStart As Integer = 0
        Dim tmpDataLen As Short = 0
        Dim tmpSectorIndex As Integer = 0
        Dim tmpPageIndex As Integer = 0
        Dim tmpUpAddr As Integer = 0
        ' Any run-time error below, such as a missing file or an index out of range, jumps to L0,
        ' which shows the message and returns False; RomData may then be left partly filled.
        On Error GoTo L0
        ' RomData is rebuilt from scratch as one sector at address 0 holding one page, so an empty
        ' file still yields one sector.
        ReDim RomData(0)
        RomData(0).AddPage(0, PageSize)
        RomData(0).SectorStartAddress = 0
        ' The file is read whole and closed at once, so an error below leaves it free.
        Dim FileRead = New StringReader(File.ReadAllText(FileName))

        Do
            StrBuff = FileRead.ReadLine()
            If StrBuff Is Nothing Then Exit Do
            '取得資料型態
            tmpType = Val("&H" + Mid(StrBuff, 8, 2) + "&")
            Select Case tmpType
                Case &H4
                    '取得資料資料的高位
                    tmpUpAddr = Val("&H" + Mid(StrBuff, 10, 4) + "&") * 65536

                Case &H0
                    ' The byte count is characters 2–3, the 16-bit offset 4–7, and data starts at
                    ' character 10 with two hex digits per byte.
                    tmpDataLen = Val("&H" + Mid(StrBuff, 2, 2) + "&")
                    tmpAddrStart = tmpUpAddr + Val("&H" + Mid(StrBuff, 4, 4) + "&")
                    For i = 0 To tmpDataLen - 1
                        ' Example: with SectorSize 4096 and PageSize 256, a byte at 0x1234 (4660)
                        ' goes to sector 1, page 564 \ 256 = 2, offset 4660 − (4096 + 512) = 52.
                        tmpAddrs = tmpAddrStart + i
                        'Sector
                        tmpSectorIndex = tmpAddrs \ SectorSize
                        'Page
                        tmpPageIndex = (tmpAddrs Mod SectorSize) \ PageSize
                        ' Sectors are added one at a time until the byte's sector exists. Each
                        ' gets start address index × SectorSize and a first page there, so an
                        ' array index always equals address \ SectorSize, even across gaps in the
                        ' file.
                        While tmpSectorIndex > UBound(RomData)
                            ReDim Preserve RomData(UBound(RomData) + 1)
                            RomData(UBound(RomData)).SectorStartAddress = UBound(RomData) * SectorSize
                            RomData(UBound(RomData)).AddPage(UBound(RomData) * SectorSize, PageSize)
                        End While
                        ' Each new sector starts with its first page. Pages are appended to the
                        ' byte's sector, one at a time and each at its own address, until the
                        ' wanted page index exists there.
                        While tmpPageIndex > UBound(RomData(tmpSectorIndex).PageData)
                            RomData(tmpSectorIndex).AddPage(tmpSectorIndex * SectorSize + (UBound(RomData(tmpSectorIndex).PageData) + 1) * PageSize, PageSize)
                        End While
                        RomData(tmpSectorIndex).PageData(tmpPageIndex).SendData(tmpAddrs - (tmpSectorIndex * SectorSize + tmpPageIndex * PageSize)) = Val("&H" + Mid(StrBuff, 10 + (i * 2), 2) + "&")
                    Next

                ' The end-of-file record (type 1) and every other record type are ignored, and
                ' reading goes on to the last line of the text.
                Case &H1

                Case Else

            End Select
        Loop
        FileRead.Close()
        ' In debug mode the parsed image is also dumped to a SEND_ text file.
        If DebugMode Then subRomData2TextFile(DBG.WRITE_SEND_DATA, RomData, FileName)
        Return True
L0:
        MsgBox(Err.Description)
        Return False
    End Function

    '<FileName>          :加載的檔案名稱
    '<RomData>           :加載檔案所創建的資料型態
    Public Function fncFileOpenMot(ByRef FileName As String, ByRef RomData() As stSectorData, ByVal SizeInfo As stCpuRomSizeTable) As Boolean
        ' Parses S-record text into RomData, whose sectors are laid out from SizeInfo beforehand.
        ' Each data byte's sector comes from SizeInfo.GetSectorIndex and is handed to AddData with
        ' that sector's page size. Returns True when the whole text is read.
        Dim StrBuff As String = ""
        Dim StrFType As String = ""
        Dim i As Integer
        Dim tmpAddrStart As Integer = 0
        Dim tmpAddrs As Integer
        Dim tmpDataLen As Short = 0
        Dim tmpSectorIndex As Integer = 0

        ' RomData always gets exactly one entry per SizeInfo sector, with that sector's start
        ' address; any earlier contents are dropped.
        ReDim RomData(UBound(SizeInfo.Sector))
        For i = 0 To UBound(RomData)
            RomData(i).SectorStartAddress = SizeInfo.Sector(i).SectorStartAddress
        Next

        ' There is no error handler here, so a read or parse error reaches the caller. The file
        ' is read whole and closed at once, so such an error leaves it free.
        Dim FileRead As New StringReader(File.ReadAllText(FileName))
        StrBuff = ""

        Do
            StrBuff = FileRead.ReadLine()
            If StrBuff Is Nothing Then Exit Do '檢測到檔案尾端，離開迴圈
            StrFType = Mid(StrBuff, 1, 2)
            Select Case StrFType
                Case "S0"
                Case "S1"
                    ' The count byte covers address, data and checksum bytes. S1 has a 2-byte
                    ' address, so data is count − 3 bytes, hence the loop up to count − 4. For
                    ' example, count 0x13 (19) gives 16 data bytes at characters 9, 11, … 39.
                    tmpDataLen = Val("&H" & Mid(StrBuff, 3, 2) & "&")
                    tmpAddrStart = Val("&H" & Mid(StrBuff, 5, 4) & "&")
                    For i = 0 To tmpDataLen - 4
                        tmpAddrs = tmpAddrStart + i
                        tmpSectorIndex = SizeInfo.GetSectorIndex(tmpAddrs)
                        RomData(tmpSectorIndex).AddData(tmpAddrs, SizeInfo.Sector(tmpSectorIndex).PageSize, Val("&H" & Mid(StrBuff, 9 + (i * 2), 2) & "&"))
                    Next

                ' S2 uses a 3-byte (6-digit) address, so data is count − 4 bytes starting at
                ' character 11.
                Case "S2"
                    tmpDataLen = Val("&H" & Mid(StrBuff, 3, 2) & "&")
                    tmpAddrStart = Val("&H" & Mid(StrBuff, 5, 6) & "&")
                    For i = 0 To tmpDataLen - 5
                        tmpAddrs = tmpAddrStart + i
                        tmpSectorIndex = SizeInfo.GetSectorIndex(tmpAddrs)
                        RomData(tmpSectorIndex).AddData(tmpAddrs, SizeInfo.Sector(tmpSectorIndex).PageSize, Val("&H" & Mid(StrBuff, 11 + (i * 2), 2) & "&"))
                    Next

                ' S3 uses a 4-byte (8-digit) address, so data is count − 5 bytes starting at
                ' character 13. In all three cases the trailing checksum byte is excluded.
                Case "S3"
                    tmpDataLen = Val("&H" & Mid(StrBuff, 3, 2) & "&")
                    tmpAddrStart = Val("&H" & Mid(StrBuff, 5, 8) & "&")
                    For i = 0 To tmpDataLen - 6
                        tmpAddrs = tmpAddrStart + i
                        tmpSectorIndex = SizeInfo.GetSectorIndex(tmpAddrs)
                        RomData(tmpSectorIndex).AddData(tmpAddrs, SizeInfo.Sector(tmpSectorIndex).PageSize, Val("&H" & Mid(StrBuff, 13 + (i * 2), 2) & "&"))
                    Next

                ' The S0 header and the S7, S8 and S9 termination records carry no image data and
                ' are skipped.
                Case "S7", "S8"

                Case "S9"

            End Select
        Loop
        FileRead.Close()
        If DebugMode Then subRomData2TextFile(DBG.WRITE_SEND_DATA, RomData, FileName)
        Return True
    End Function

    '檢查韌體檔案是否正常
    Public Function CheckPackageFolder(ByRef tmpFolderName As String) As Boolean
        ' Returns True only when a package-ID file is found and fncFileOpenPID accepts it; only on
        ' that path are the CPU, EEPROM and channel-plan checkboxes enabled.
        Dim tmpFileName As String
        Dim tmpReturn As Boolean = False

        If tmpFolderName = "" Then CheckPackageFolder = False

        ' Every file slot except Eeprom and all five checkboxes are cleared first, so a folder
        ' that lacks a file leaves its option unchecked and disabled.
        FirmwareFiles.Cpu = Nothing
        FirmwareFiles.Dsp = Nothing
        FirmwareFiles.Fpga = Nothing
        FirmwareFiles.PackageID = Nothing
        FirmwareFiles.RFE2P = Nothing
        With Main_Renamed.CheckBoxBootLoader
            .CheckState = CheckState.Unchecked
            .Enabled = False
        End With
        With Main_Renamed.CheckBoxDSP
            .CheckState = CheckState.Unchecked
            .Enabled = False
        End With
        With Main_Renamed.CheckBoxEEPROM
            .CheckState = CheckState.Unchecked
            .Enabled = False
        End With
        With Main_Renamed.CheckBoxCPU
            .CheckState = CheckState.Unchecked
            .Enabled = False
        End With
        With Main_Renamed.CheckBoxRFE2P
            .CheckState = CheckState.Unchecked
            .Enabled = False
        End With
        If tmpFolderName IsNot Nothing Then
            If Directory.Exists(tmpFolderName) Then
                ' Only the folder's top level is listed. The If/ElseIf order decides which kind a
                ' file counts as when it matches several tests, and a later file of the same kind
                ' replaces an earlier one. The EEPROM branch stores nothing and only keeps
                ' matching files out of the later tests.
                For Each tmpFileName In Directory.GetFiles(tmpFolderName)
                    If (tmpFileName.ToUpper.Contains(STR_CPU) Or tmpFileName.ToUpper.Contains(STR_CPU2)) And tmpFileName.ToUpper.Contains(STR_CPU_EXT) Then
                        FirmwareFiles.Cpu = tmpFileName
                    ElseIf (tmpFileName.ToUpper.Contains(STR_DSP)) And tmpFileName.ToUpper.Contains(STR_DSP_EXT) Then
                        FirmwareFiles.Dsp = tmpFileName
                    ElseIf (tmpFileName.ToUpper.Contains(STR_FPGA)) And tmpFileName.ToUpper.Contains(STR_FPGA_EXT) Then
                        FirmwareFiles.Fpga = tmpFileName
                    ElseIf tmpFileName.ToUpper.Contains(STR_EEPROM) And tmpFileName.ToUpper.Contains(STR_EEPROM_EXT) Then
                    ElseIf tmpFileName.ToUpper.Contains(STR_PACKID) And tmpFileName.ToUpper.Contains(STR_PACKID_EXT) Then
                        FirmwareFiles.PackageID = tmpFileName
                    ElseIf tmpFileName.ToUpper.Contains(STR_RFE2P) And tmpFileName.ToUpper.Contains(STR_RFE2P_EXT) Then
                        FirmwareFiles.RFE2P = tmpFileName
                    End If
                Next
            End If
        End If
        tmpReturn = False
        If FirmwareFiles.PackageID IsNot Nothing Then
            ' fncFileOpenPID has no error handler, so a malformed PID file raises an error out of
            ' this function.
            If fncFileOpenPID(FirmwareFiles.PackageID) Then
                tmpReturn = True
                If FirmwareFiles.Cpu IsNot Nothing Then
                    With Main_Renamed.CheckBoxCPU
                        .CheckState = CheckState.Checked
                        .Enabled = True
                    End With
                    ' With a CPU file the boot-loader box is enabled but left unchecked. DSP and
                    ' FPGA files are recorded, but their boxes stay disabled here.
                    With Main_Renamed.CheckBoxBootLoader
                        .CheckState = CheckState.Unchecked
                        .Enabled = True
                    End With
                End If
                If FirmwareFiles.Eeprom IsNot Nothing Then
                    With Main_Renamed.CheckBoxEEPROM
                        .CheckState = CheckState.Checked
                        .Enabled = True
                    End With
                End If
                If FirmwareFiles.RFE2P IsNot Nothing Then
                    If fncFileOpenRFE2P(FirmwareFiles.RFE2P) Then
                        Dim tmpSectorStart As Integer
                        Dim tmpCheckBack_START As Boolean
                        Dim tmpCheckBack_END As Boolean
                        Dim i As Integer
                        tmpCheckBack_START = False
                        tmpCheckBack_END = False
                        ' The channel plan is accepted only if both the start and end addresses
                        ' from the PID file appear as row addresses in column 0 of HexTable. For
                        ' example, RFE2P_SECTOR=0000,01F0 needs rows whose address fields read
                        ' 0000 and 01F0.
                        For i = 0 To HexTable.Rows.Count - 1
                            tmpSectorStart = Convert.ToInt32(HexTable.Rows(i)(0), 16)
                            If tmpSectorStart = SizeRFE2P.SectorStartAddress Then tmpCheckBack_START = True
                            If tmpSectorStart = SizeRFE2P.SectorEndAddress Then tmpCheckBack_END = True
                            If tmpCheckBack_START And tmpCheckBack_END Then Exit For
                        Next
                        If tmpCheckBack_START And tmpCheckBack_END Then
                            With Main_Renamed.CheckBoxRFE2P
                                .CheckState = CheckState.Checked
                                .Enabled = True
                            End With
                            With Main_Renamed
                                ' Addresses are shown as 0x plus at least four upper-case hex
                                ' digits, so 0x1F0 is shown as "0x01F0".
                                .labRFE2PStart.Text = "0x" + String.Format("{0:x4}", SizeRFE2P.SectorStartAddress).ToUpper
                                .labRFE2PEnd.Text = "0x" + String.Format("{0:x4}", SizeRFE2P.SectorEndAddress).ToUpper
                            End With
                        End If
                    End If
                End If
            End If
        End If
        CheckPackageFolder = tmpReturn
    End Function

    Public Sub subRomData2TextFile(ByVal Mode As Integer, ByVal RomData() As basDefine.stSectorData, ByVal FileName As String)
        Dim tmpStr As String = FileName
        Dim tmpFName1 As String()
        Dim tmpFn1 As String
        Dim tmpFName2() As String
        Dim tmpFn2 As String
        ' The file's extension is swapped for "txt". For example, C:\pkg\a_CPU_.srec (or
        ' /pkg/a_CPU_.srec) gives AppFolder\SEND_a_CPU_.txt.
        tmpFName1 = tmpStr.Split("\"c, "/"c)
        tmpFn1 = tmpFName1(UBound(tmpFName1))
        ' The extension is the text after the last ".". Replace swaps every occurrence of that
        ' text in the name, not only the ending.
        tmpFName2 = tmpFn1.Split(".")
        tmpFn2 = tmpFName2(UBound(tmpFName2))
        Dim PagWrite As IO.StreamWriter
        Dim i As Integer
        Dim m As Integer
        Dim n As Integer
        Dim j As Integer

        ' WRITE_SEND_DATA dumps SendData to a SEND_ file and WRITE_READ_DATA dumps ReadData to a
        ' READ_ file. Any other mode writes nothing.
        Select Case Mode
            Case DBG.WRITE_SEND_DATA
                ' The dump overwrites any earlier file of the same name in AppFolder and is
                ' written in the system default encoding.
                PagWrite = New StreamWriter(AppFolder + "\SEND_" & tmpFn1.Replace(tmpFn2, "txt"), False, System.Text.Encoding.Default)
                For i = 0 To UBound(RomData)
                    PagWrite.WriteLine("Sector : " & i.ToString & " / Start address : " & Right("00000000" & Hex(RomData(i).SectorStartAddress), 8))
                    If RomData(i).PageData IsNot Nothing Then
                        For m = 0 To UBound(RomData(i).PageData)
                            ' tmpFn2 is reused as the line buffer here; the extension it held was
                            ' already used to build the file name.
                            tmpFn2 = ""
                            ' Each line holds 16 bytes as an 8-digit address, " : " and 32 hex
                            ' digits; for a page at 0x100 the second line begins "00000110 : ".
                            ' Because j runs to n + 15, each page's buffer length must be a
                            ' multiple of 16.
                            For n = 0 To UBound(RomData(i).PageData(m).SendData) Step 16
                                tmpFn2 = Right("00000000" & Hex(RomData(i).PageData(m).PageStartAddress + n), 8) & " : "
                                For j = n To n + 15
                                    tmpFn2 += Right("00" & Hex(RomData(i).PageData(m).SendData(j)), 2)
                                Next
                                PagWrite.WriteLine(tmpFn2)
                            Next

                        Next
                    Else
                        PagWrite.WriteLine("This sector have no data.")
                    End If
                Next
                PagWrite.Close()

            Case DBG.WRITE_READ_DATA
                PagWrite = New StreamWriter(AppFolder + "\READ_" & tmpFn1.Replace(tmpFn2, "txt"), False, System.Text.Encoding.Default)
                For i = 0 To UBound(RomData)
                    PagWrite.WriteLine("Sector : " & i.ToString & " / Start address : " & Right("00000000" & Hex(RomData(i).SectorStartAddress), 8))
                    If RomData(i).PageData IsNot Nothing Then
                        For m = 0 To UBound(RomData(i).PageData)
                            tmpFn2 = ""
                            ' Rows are still bounded by SendData while the bytes come from
                            ' ReadData, so ReadData must be at least as long as SendData.
                            For n = 0 To UBound(RomData(i).PageData(m).SendData) Step 16
                                tmpFn2 = Right("00000000" & Hex(RomData(i).PageData(m).PageStartAddress + n), 8) & " : "
                                For j = n To n + 15
                                    tmpFn2 += Right("00" & Hex(RomData(i).PageData(m).ReadData(j)), 2)
                                Next
                                PagWrite.WriteLine(tmpFn2)
                            Next

                        Next
                    Else
                        PagWrite.WriteLine("This sector have no data.")
                    End If
                Next

                PagWrite.Close()

        End Select
    End Sub


    Public Function fncFileOpenPID(ByRef FileName As String) As Boolean
        ' Reads a package-ID file of KEY=VALUE lines into the shared serial and size settings.
        ' Returns False when no valid CPU_SECTOR line is found, though every other setting read is
        ' still applied. A parse error on a known key raises to the caller.
        Dim StrBuff As String = ""
        ' The file is read whole and closed at once, so an error below leaves it free.
        Dim FileRead = New StringReader(File.ReadAllText(FileName))
        Dim StrSplit() As String
        Dim StrSplit1() As String
        Dim StrSplit2() As String
        Dim SectorCount As Integer
        SectorCount = 0

        ' The channel-plan range, the CPU sector table and the checksums are reset for each file.
        ' Other settings keep their earlier values when a key is absent.
        SizeRFE2P.SectorEndAddress = 0
        SizeRFE2P.SectorStartAddress = 0
        SizeCpu.Sector = Nothing

        SizeFpga.Checksum = &H70000
        SizeFpga.ChecksumAns = &H70000

        SizeDsp.Checksum = DEF_DSP_CHECKSUM
        SizeDsp.ChecksumAns = &H70000

        fncFileOpenPID = True
        '先將檔案讀到底
        While True
            StrBuff = FileRead.ReadLine

            If StrBuff Is Nothing Then Exit While
            ' Each line is normalised before matching: text from "#" onward is dropped, the line
            ' is upper-cased, tabs become spaces, and the hex prefixes 0X, &H and $ are removed
            ' anywhere in it. For example, "fpga_page_size = 0x100 # x" becomes "FPGA_PAGE_SIZE =
            ' 100 ".
            If StrBuff.Contains("#") = True Then StrBuff = StrBuff.Remove(StrBuff.IndexOf("#"))
            StrBuff = StrBuff.ToUpper
            StrBuff = StrBuff.Replace(vbTab, " ")
            StrBuff = StrBuff.Replace("0X", "")
            StrBuff = StrBuff.Replace("&H", "")
            StrBuff = StrBuff.Replace("$", "")
            ' Blank lines, lines without "=", and unknown keys fall to Case Else. A known key
            ' without "=" would fail when it reads StrSplit(1).
            StrSplit = StrBuff.Split("=")
            Select Case Trim(StrSplit(0))
                Case "BAUDRATE"
                    ' BAUDRATE is decimal, and a zero or non-numeric value gives 9600.
                    If Val(Trim(StrSplit(1))) <> 0 Then
                        ComBaudrate = CInt(Val(Trim(StrSplit(1))))
                    Else
                        ComBaudrate = 9600
                    End If
                Case "PARITY"
                    ' An unknown parity name falls back to None.
                    Select Case Trim(StrSplit(1))
                        Case "NONE"
                            ComParity = System.IO.Ports.Parity.None
                        Case "ODD"
                            ComParity = System.IO.Ports.Parity.Odd
                        Case "EVEN"
                            ComParity = System.IO.Ports.Parity.Even
                        Case Else
                            ComParity = System.IO.Ports.Parity.None
                    End Select

                Case "FPGA_ROM_SIZE"
                    ' Size and checksum values are hex, so "100" gives Val("&H100") = 256. A zero
                    ' or unparsable value falls back to the matching default constant.
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeFpga.Rom = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeFpga.Rom = DEF_FPGA_ROM_SIZE
                    End If
                Case "FPGA_SECTOR_SIZE"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeFpga.Sector = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeFpga.Sector = DEF_FPGA_SECTOR_SIZE
                    End If
                Case "FPGA_PAGE_SIZE"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeFpga.Page = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeFpga.Page = DEF_FPGA_PAGE_SIZE
                    End If
                Case "FPGA_CHECK_SUM"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeFpga.Checksum = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeFpga.Checksum = DEF_FPGA_CHECKSUM
                    End If
                Case "DSP_ROM_SIZE"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeDsp.Rom = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeDsp.Rom = DEF_DSP_ROM_SIZE
                    End If
                Case "DSP_SECTOR_SIZE"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeDsp.Sector = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeDsp.Sector = DEF_DSP_SECTOR_SIZE
                    End If

                Case "DSP_PAGE_SIZE"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeDsp.Page = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeDsp.Page = DEF_DSP_PAGE_SIZE
                    End If
                Case "DSP_CHECK_SUM"
                    If Val("&H" + Trim(StrSplit(1))) <> 0 Then
                        SizeDsp.Checksum = CInt(Val("&H" + Trim(StrSplit(1))))
                    Else
                        SizeDsp.Checksum = DEF_DSP_CHECKSUM
                    End If
                Case "CPU_SECTOR"
                    '格式:Sector=XXXXXX,XXXXXX,XXXXXX,Notr,Nof
                    StrSplit1 = StrSplit(1).Split(",")
                    If StrSplit1.Length = 5 Then
                        SizeCpu.AddSector(Convert.ToInt32(Trim(StrSplit1(0)), 16),
                                        Convert.ToInt32(Trim(StrSplit1(1)), 16),
                                        Convert.ToInt32(Trim(StrSplit1(2)), 16),
                                        CBool(Trim(StrSplit1(3))),
                                        CBool(Trim(StrSplit1(4))))
                        SectorCount = SectorCount + 1
                    End If
                Case "RFE2P_SECTOR"
                    '格式:Sector=XXXXXX,XXXXXX
                    StrSplit2 = StrSplit(1).Split(",")
                    If StrSplit2.Length = 2 Then
                        ' A later RFE2P_SECTOR line replaces an earlier one; with none, both
                        ' addresses stay 0.
                        SizeRFE2P.SectorStartAddress = Convert.ToInt32(Trim(StrSplit2(0)), 16)
                        SizeRFE2P.SectorEndAddress = Convert.ToInt32(Trim(StrSplit2(1)), 16)
                    End If
                Case Else
            End Select
        End While
        If SectorCount = 0 Then fncFileOpenPID = False
        FileRead.Close()
    End Function

    Public Function fncFileOpenRFE2P(ByVal FileName As String) As Boolean
        ' Loads a channel-plan hex file into the shared HexTable, one row per 43-character record,
        ' and returns True. A missing file shows a message box and returns False without touching
        ' HexTable.
        Dim StrBuff As String
        Dim EndAddrs As String
        If File.Exists(FileName) = False Then
            MessageBox.Show(FileName + vbCrLf + "File Not Found!!", "File", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return False
        End If

        Dim StartAddrs As String = ""
        EndAddrs = ""
        Dim tmpDataTable As DataTable
        Dim I As Short
        tmpDataTable = New DataTable("Hex")
        tmpDataTable.Columns.Add("Addrs")
        tmpDataTable.Columns.Add("AddrsUpper")
        tmpDataTable.Columns.Add("AddrsDowner")
        ' Columns are reached by position, so position 3 is the column named "0". The table has 46
        ' columns, and rows fill positions 0–18 and 20.
        For I = 0 To 42 Step 1
            tmpDataTable.Columns.Add(I.ToString)
        Next
        Dim CheckSum As Integer
        Dim tmpDataRow As DataRow
        ' The file is read whole and closed at once, so an error below leaves it free.
        Dim SR As StringReader = New StringReader(File.ReadAllText(FileName))
        StrBuff = ""
        CheckSum = 0
        '先將檔案讀到底
        While True
            StrBuff = SR.ReadLine
            If StrBuff Is Nothing Then Exit While
            Dim StrIndex As Short = 3
            ' Only lines of exactly 43 characters become rows: colon, count, 4-digit address,
            ' type, 16 data bytes and a checksum byte. The type field is not read, and all other
            ' lines are skipped.
            If StrBuff.Length = &H2B Then
                tmpDataRow = tmpDataTable.NewRow
                ' Column 0 holds the 4-digit address, column 1 its high byte and column 2 its low
                ' byte, all as hex text.
                tmpDataRow(0) = StrBuff.Substring(3, 4)
                tmpDataRow(1) = StrBuff.Substring(3, 2)
                tmpDataRow(2) = StrBuff.Substring(5, 2)
                If StartAddrs = "" Then StartAddrs = tmpDataRow(0)
                EndAddrs = tmpDataRow(0)
                ' CheckSum restarts for each row as the sum of the count, both address bytes and
                ' the data bytes; the type byte is left out.
                CheckSum = Convert.ToInt16(StrBuff.Substring(1, 2), 16)
                CheckSum = CheckSum + Convert.ToInt16(StrBuff.Substring(3, 2), 16)
                CheckSum = CheckSum + Convert.ToInt16(StrBuff.Substring(5, 2), 16)
                I = 9
                While True
                    If StrIndex <> &H13 Then
                        tmpDataRow(StrIndex) = StrBuff.Substring(I, 2)
                        CheckSum = CheckSum + Convert.ToInt16(tmpDataRow(StrIndex), 16)
                        StrIndex += 1
                        I += 2
                        If I > &H2A Then Exit While
                    Else
                        tmpDataRow(StrIndex + 1) = StrBuff.Substring(I, 2)
                        Exit While
                    End If
                End While
                tmpDataTable.Rows.Add(tmpDataRow)
            End If
        End While
        ' HexTable is replaced whole, so rows from an earlier load are dropped.
        HexTable = tmpDataTable
        Return True
    End Function
End Module
