''' <summary>
''' Holds the program's shared state and data shapes for flash writing: the serial receive buffer
''' and counters, the port and PID list, the firmware file paths, and the size tables for FPGA, DSP,
''' CPU and an RFE2P address range. A flash image is modelled as sectors made of fixed-size pages.
''' stSectorData.AddData sends each byte to the page that covers its address and creates a
''' page-aligned page when none does. Each page's buffers start filled with &amp;HFF.
''' subInitParameter must run before SizeFpga and SizeDsp hold anything but zero. GetAllControls is
''' a separate helper that flattens a WinForms control tree.
''' </summary>
Module basDefine

    Public Enum LOG_TYPE
        MAKE_NEW_FILE
        WRITE_STRING
        WRITE_ERROR
    End Enum

    Public Enum DBG As Integer
        WRITE_SEND_DATA = 0
        WRITE_READ_DATA
    End Enum

    Public Const STR_CAPTION As String = "UWP 3rd Flash Write Ver.0.40a (140113a)"

    Public CpuMode As Integer = &H41

#Region "  Interface - ROM File"
    Public Structure stFirmwareFiles
        Dim Cpu As String
        Dim Dsp As String
        Dim Fpga As String
        Dim Eeprom As String
        Dim PackageID As String
        Dim RFE2P As String
    End Structure
#End Region

#Region " RX , TX Buffer "
    Public DebugMode As Boolean = False

    ' Recv Buffer
    Public RxBuffer(300) As Byte

    Public RxReceivedCount As Integer

    Public TotalRetryCount As Integer

    Public PortOpenRetry As Int16

    Public PortCloseRequest As Boolean
#End Region

#Region "  PortAndPID Struct"
    Public Structure stPortAndPID
        Dim PortNo As String
        Dim PID As String
    End Structure
#End Region

    Public DWLPort() As stPortAndPID

    Public FolderName As String

    Public SetLastPower As Boolean = True

    Public FirmwareFiles As stFirmwareFiles

    Public AppFolder As String

    ''' <summary>
    ''' One flash page: the address of its first byte plus send and read buffers of equal length,
    ''' with one Int16 element per byte.
    ''' </summary>
    Public Structure stPageData
        Dim PageStartAddress As Integer
        Dim SendData() As Int16
        Dim ReadData() As Int16

        ''' <summary>
        ''' Both buffers get PageSize elements, indexes 0 to PageSize - 1, and every element is set
        ''' to &amp;HFF, so any position that AddData never writes stays &amp;HFF.
        ''' </summary>
        Sub Initialize(ByVal PageStartAddress As Integer, ByVal PageSize As Integer)
            ReDim SendData(0 To PageSize - 1)
            ReDim ReadData(0 To PageSize - 1)
            Dim i As Integer
            For i = 0 To SendData.Length - 1
                SendData(i) = &HFF
                ReadData(i) = &HFF
            Next
            Me.PageStartAddress = PageStartAddress
        End Sub
    End Structure

    Public Structure stSectorData
        Dim SectorStartAddress As Integer
        Dim PageData() As stPageData

        Sub Initialize(ByVal SectorStartAddress As Integer, ByVal SectorSize As Integer, ByVal PageSize As Integer)
            ' The page count is SectorSize \ PageSize. For example, &H1000 \ &H100 gives 16 pages
            ' starting at SectorStartAddress + 0, + &H100, up to + &HF00. A SectorSize smaller
            ' than PageSize gives an empty array.
            ReDim PageData(0 To SectorSize \ PageSize - 1)
            Dim i As Integer
            For i = 0 To PageData.Length - 1
                PageData(i).Initialize(SectorStartAddress + i * PageSize, PageSize)
            Next
            Me.SectorStartAddress = SectorStartAddress
        End Sub

        ''' <summary>
        ''' Appends one page at the end and grows the array by one. It does not check whether a page
        ''' already exists at that address and does not keep the pages in address order.
        ''' </summary>
        Sub AddPage(ByVal PageStartAddress As Integer, ByVal PageSize As Integer)
            If PageData Is Nothing Then
                ReDim PageData(0)
            Else
                ReDim Preserve PageData(0 To UBound(PageData) + 1)
            End If
            PageData(UBound(PageData)).Initialize(PageStartAddress, PageSize)
        End Sub

        ''' <summary>
        ''' Stores one byte at an absolute address. PageSize must equal the size the existing pages
        ''' were built with, because it is used both to find the page that covers the address and to
        ''' size any new page.
        ''' </summary>
        Sub AddData(ByVal DataAddress As Integer, ByVal PageSize As Integer, ByVal data As Byte)
            If Not PageData Is Nothing Then
                Dim ret As Boolean = False
                Dim i As Integer
                For i = 0 To PageData.Length - 1
                    ' Linear search, in which the first page whose range from start up to start +
                    ' PageSize holds the address is used.
                    If PageData(i).PageStartAddress <= DataAddress And DataAddress < PageData(i).PageStartAddress + PageSize Then
                        PageData(i).SendData(DataAddress - PageData(i).PageStartAddress) = data
                        ret = True
                        Exit For
                    End If
                Next
                If Not ret Then
                    ' No page covers the address, so a new page is appended, aligned down to a
                    ' PageSize boundary. With PageSize &H100 and DataAddress &H1234, the page
                    ' starts at &H1200 and the byte lands at index &H34.
                    AddPage((DataAddress \ PageSize) * PageSize, PageSize)
                    PageData(UBound(PageData)).SendData(DataAddress - PageData(UBound(PageData)).PageStartAddress) = data
                End If
            Else
                AddPage((DataAddress \ PageSize) * PageSize, PageSize)
                PageData(UBound(PageData)).SendData(DataAddress - PageData(UBound(PageData)).PageStartAddress) = data
            End If
        End Sub

    End Structure

    Public Structure stCpuSectorInfo
        Dim SectorStartAddress As Integer
        Dim SectorSize As Integer
        Dim PageSize As Integer
        Dim EraseEnable As Boolean
        Dim BootArea As Boolean
    End Structure

    Public Structure stCpuRomSizeTable
        Dim Sector() As stCpuSectorInfo
        ''' <summary>
        ''' Appends a sector description, and entries stay in call order, which is the order
        ''' GetSectorIndex searches.
        ''' </summary>
        Sub AddSector(ByVal SectorStartAddress As Integer, ByVal SectorSize As Integer, ByVal PageSize As Integer, ByVal EraseEnable As Boolean, ByVal BootArea As Boolean)
            If Sector Is Nothing Then
                ReDim Sector(0)
            Else
                ReDim Preserve Sector(0 To UBound(Sector) + 1)
            End If
            Dim Idx As Integer = UBound(Sector)
            Sector(Idx).SectorStartAddress = SectorStartAddress
            Sector(Idx).SectorSize = SectorSize
            Sector(Idx).PageSize = PageSize
            Sector(Idx).EraseEnable = EraseEnable
            Sector(Idx).BootArea = BootArea
        End Sub

        ''' <summary>
        ''' Returns the index of the first sector whose range from start up to start + size contains
        ''' the address. If none does, Ret keeps its default of 0. Sector must already hold at least
        ''' one entry from AddSector, since UBound is taken on it.
        ''' </summary>
        Public Function GetSectorIndex(ByVal address As Integer) As Integer
            Dim Ret As Integer
            Dim i As Integer
            For i = 0 To UBound(Sector)
                If Sector(i).SectorStartAddress <= address And address < Sector(i).SectorStartAddress + Sector(i).SectorSize Then
                    Ret = i
                    Exit For
                End If
            Next
            Return Ret
        End Function

    End Structure

    Public Structure stRomSizeTable
        Public Rom As Integer
        Public Sector As Integer
        Public Page As Integer
        Public Checksum As Integer
        Public ChecksumAns As Integer
    End Structure

    Public Structure stRFE2PInfo
        Public SectorStartAddress As Integer
        Public SectorEndAddress As Integer
    End Structure

    Public SizeFpga As stRomSizeTable
    Public SizeDsp As stRomSizeTable
    Public SizeRFE2P As stRFE2PInfo
    Public SizeCpu As stCpuRomSizeTable
    Public Const DEF_FPGA_ROM_SIZE As Integer = &H80000
    Public Const DEF_FPGA_SECTOR_SIZE As Integer = &H10000
    Public Const DEF_FPGA_PAGE_SIZE As Integer = &H100
    Public Const DEF_FPGA_CHECKSUM As Integer = 0

    Public Const DEF_DSP_ROM_SIZE As Integer = &H100000
    Public Const DEF_DSP_SECTOR_SIZE As Integer = &H1000
    Public Const DEF_DSP_PAGE_SIZE As Integer = &H100
    Public Const DEF_DSP_CHECKSUM As Integer = &H70000

    Public Const DEF_CPU_PAGE_SIZE As Integer = &H100
    Public Const DEF_CPU_SECTOR_SIZE As Integer = &H1000

    ''' <summary>
    ''' Fills only the size fields of SizeFpga and SizeDsp from the DEF_ constants. The Checksum and
    ''' ChecksumAns fields and SizeCpu are left as they are.
    ''' </summary>
    Public Sub subInitParameter()

        SizeFpga.Rom = DEF_FPGA_ROM_SIZE
        SizeFpga.Sector = DEF_FPGA_SECTOR_SIZE
        SizeFpga.Page = DEF_FPGA_PAGE_SIZE

        SizeDsp.Rom = DEF_DSP_ROM_SIZE
        SizeDsp.Sector = DEF_DSP_SECTOR_SIZE
        SizeDsp.Page = DEF_DSP_PAGE_SIZE

    End Sub


    ''' <summary>
    ''' Walks the tree depth-first, adding each child and then all of its descendants before moving
    ''' to the next child. For a form holding panel P, which contains button B, and then label L,
    ''' the result is P, B, L. The top control itself is not included.
    ''' </summary>
    Public Function GetAllControls(ByVal top As Control) As Control()
        Dim controlList As New ArrayList()
        For Each ctrl As Control In top.Controls
            controlList.Add(ctrl)
            controlList.AddRange(GetAllControls(ctrl))
        Next
        Dim allControls As Control() = DirectCast( _
            controlList.ToArray(GetType(Control)), Control())

        Return allControls
    End Function

End Module
