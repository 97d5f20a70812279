Imports WelroLia

''' <summary>
''' Drives the main window against a Device process with DebugMode on, then checks the READ_/SEND_
''' text files and the COMLOG frames left in the working folder.
''' </summary>
Public Class DebugTests

    ''' <summary>
    ''' Loads the test package and switches debug mode on, as Ctrl and a double-click on the folder
    ''' label do.
    ''' </summary>
    Private Shared Sub LoadInDebugMode(Main As Main_Renamed, Optional Folder As String = Nothing)
        SelectFolder(Main, If(Folder, PackageFolder))
        DebugMode = True
        ' PerformClick raises Click only on a button that can be selected, so ButtonRead must be
        ' visible before a test clicks it.
        Main.ButtonRead.Visible = True
    End Sub

    Private Shared Function DataLines(FileName As String) As String()
        ' Keeps only the "address : bytes" lines, so two files compare by their data alone.
        Return File.ReadAllLines(FileName).Where(Function(Line) Line.Contains(" : ")).ToArray
    End Function

    <Fact>
    Public Sub ReadAfterWriteSavesWhatWasWritten()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         LoadInDebugMode(Main)
                         Main.CheckBoxBootLoader.Checked = True
                         Main.ButtonGo.PerformClick()
                         Main.ButtonRead.PerformClick()
                         Assert.StartsWith("Read rom data is complete.", Dialogs.Messages.Last)
                         ' The read-back must list the same addresses and bytes as the image that
                         ' was written.
                         Assert.Equal(DataLines("SEND_TEST_CPU_V1.txt"), DataLines("READ_TEST_CPU_V1.txt"))
                         Assert.True(File.Exists("READ_TEST_FPGA_V1.txt"))
                         Assert.True(Main.CheckBoxCPU.Enabled)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AnFpgaImageBeyondTheFirstSectorsIsLoadedPageByPage()
        Dim Folder As String = CopyPackage("_FPGA_")
        ' The type 04 record sets the upper address to 0002, so the 16 bytes at offset 0300 land
        ' at 00020300, beyond the first sectors.
        File.WriteAllLines(Path.Combine(Folder, "TEST_FPGA_V1.HEXOUT"), {":020000040002F8", ":10030000000102030405060708090A0B0C0D0E0F75", ":00000001FF"})
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         LoadInDebugMode(Main, Folder)
                         Main.CheckBoxBootLoader.Checked = True
                         Main.ButtonRead.PerformClick()
                         Assert.StartsWith("Read rom data is complete.", Dialogs.Messages.Last)
                         Dim Sent() As String = DataLines("SEND_TEST_FPGA_V1.txt")
                         Dim Addresses() As String = Sent.Where(Function(Line) Not Line.StartsWith("Sector")).Select(Function(Line) Line.Substring(0, 8)).ToArray
                         ' Each address appears once, so no page was loaded twice.
                         Assert.Equal(Addresses.Distinct, Addresses)
                         Assert.Contains("00020300 : 000102030405060708090A0B0C0D0E0F", Sent)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AnsweringNoReadsNothing()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         LoadInDebugMode(Main)
                         Main.ButtonRead.PerformClick()
                         ' Answering No stops the read before any request, so no READ_ file
                         ' exists.
                         Assert.Equal({"Are you sure you want to read checked rom data?"}, Dialogs.Messages)
                         Assert.Empty(Directory.GetFiles(".", "READ_*"))
                     End Sub, DialogResult.No)
        End Using
    End Sub

    <Fact>
    Public Sub DebugWriteLogsItsFrames()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         LoadInDebugMode(Main)
                         Main.ButtonGo.PerformClick()
                         Dim Log() As String = File.ReadAllLines(Directory.GetFiles(".", "COMLOG_*").Single)
                         ' The CpuMode frame's only nonzero byte is 41, so its checksum is also
                         ' 41.
                         Assert.Contains("TX 41 00 00 00 00 00 00 00 41", Log)
                         Assert.Contains("RX 06", Log)
                         ' Checksum of the RF E2P write for row 0010: 57+03+10+10 is 7A, and the
                         ' data 07 to 16 sum to E8, giving 162, whose low byte is 62.
                         Assert.Contains("TX 57 03 00 00 00 10 00 10 07 08 09 0A 0B 0C 0D 0E 0F 10 11 12 13 14 15 16 62", Log)
                     End Sub)
        End Using
    End Sub

End Class
