Imports WelroLia

Public Class WriteTests

    ''' <summary>
    ''' Both texts are compared with Assert.Equal, so they must match the dialogs character for
    ''' character, spelling included.
    ''' </summary>
    Private Const AskWrite As String = "Are you sure you want to write checked rom data?"
    Private Const Success As String = "Update is successfull."

    ''' <summary>
    ''' Writes the test package through Write, answering Yes, and returns the messages shown.
    ''' </summary>
    Private Shared Function Write(Optional BootArea As Boolean = False) As List(Of String)
        ' WithMain returns no value, so the lambda copies the dialog messages into this local.
        Dim Messages As List(Of String) = Nothing
        WithMain(Sub(Main, Dialogs)
                     SelectFolder(Main, PackageFolder)
                     ' Setting the box explicitly means the default False clears it, even if
                     ' loading the package had ticked it.
                     Main.CheckBoxBootLoader.Checked = BootArea
                     Main.ButtonGo.PerformClick()
                     Messages = Dialogs.Messages
                 End Sub)
        Return Messages
    End Function

    <Fact>
    Public Sub WriteLeavesTheImageAndTheChannelPlanInTheUnit()
        Using Unit As New Device
            Assert.Equal({AskWrite, Success}, Write())
            Dim Dump() As String = Unit.Dump()
            ' Dump lines hold the area, an 8-digit hex address and 16 data bytes. Area 0 at 0x1000
            ' holds 00 to 0F, and at 0x1030 it holds 30 to 3F.
            Assert.Contains("0 00001000 000102030405060708090A0B0C0D0E0F", Dump)
            Assert.Contains("0 00001030 303132333435363738393A3B3C3D3E3F", Dump)
            ' The prefix "0 00000" covers area 0 addresses 0x00000000 to 0x00000FFF, which must
            ' stay unwritten while the boot box is clear.
            Assert.DoesNotContain(Dump, Function(Line) Line.StartsWith("0 00000"))
            ' Area 3 must hold exactly these three rows, in this order, at 0x10, 0x20 and 0x30.
            ' That is the 0x0010 to 0x0030 range the package shows on screen.
            Assert.Equal({"3 00000010 0708090A0B0C0D0E0F10111213141516",
                          "3 00000020 0E0F101112131415161718191A1B1C1D",
                          "3 00000030 15161718191A1B1C1D1E1F2021222324"}, Dump.Where(Function(Line) Line.StartsWith("3 ")))
        End Using
    End Sub

    <Fact>
    Public Sub WriteWithCpuBootTickedWritesTheBootSectorsToo()
        Using Unit As New Device
            Assert.Equal(Success, Write(True).Last)
            Dim Dump() As String = Unit.Dump()
            ' With the boot box ticked, area 0 also holds data at 0x10, below the 0x1000 boundary
            ' that the plain write leaves empty.
            Assert.Contains("0 00000010 808182838485868788898A8B8C8D8E8F", Dump)
            Assert.Contains("0 00001000 000102030405060708090A0B0C0D0E0F", Dump)
        End Using
    End Sub

    <Fact>
    Public Sub WriteStopsWithTheConnectFailureWhenNoUnitAnswers()
        Using Unit As New Device
            ' After this signal the write must end with three messages. Only the second and third
            ' are checked, and only by prefix.
            Unit.Signal("STOP")
            Dim Messages As List(Of String) = Write()
            Assert.Equal(3, Messages.Count)
            Assert.StartsWith("Unable to connect to Digital Wireless.", Messages(1))
            Assert.StartsWith("Update is faild.", Messages(2))
        End Using
    End Sub

    <Fact>
    Public Sub AReadBackThatDiffersFromHexTableIsAVerifyError()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         SelectFolder(Main, PackageFolder)
                         Assert.True(subWriteE2P())
                         ' Changing one HexTable cell after a successful write makes the read-back
                         ' differ, so subReadE2P must fail with the single verify message.
                         HexTable.Rows(2)("5") = "00"
                         Assert.False(subReadE2P())
                         Assert.Equal({"Verify error are detected."}, Dialogs.Messages)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AnswersBeyondTheReceiveBufferAreStillRead()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         Assert.True(subEnterBootLoader())
                         ' The test builds 400 frames of 9 bytes each, 3600 bytes in all, and each
                         ' frame starts and ends with &H41.
                         Dim Frames() As Byte = Enumerable.Repeat(New Byte() {&H41, 0, 0, 0, 0, 0, 0, 0, &H41}, 400).SelectMany(Function(Frame) Frame).ToArray
                         Main.SerialPort1.Write(Frames, 0, Frames.Length)
                         ' Waits up to 5000 ms for exactly 400 pending bytes before the handler
                         ' runs.
                         Assert.True(Threading.SpinWait.SpinUntil(Function() Main.SerialPort1.BytesToRead = 400, 5000))
                         ' The handler is called directly on a worker thread with Nothing as event
                         ' args. The 5000 ms Wait makes a hang fail the test instead of blocking
                         ' it.
                         Assert.True(Threading.Tasks.Task.Run(Sub() Main.SerialPort1_DataReceived(Main.SerialPort1, Nothing)).Wait(5000))
                         ' One handler call must drain every pending byte.
                         Assert.Equal(0, Main.SerialPort1.BytesToRead)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub APortThatCannotBeOpenedFailsAfterThreeTries()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         ' Points the first port entry at a name under WorkFolder that this test
                         ' never creates, so opening it fails.
                         DWLPort(0).PortNo = Path.Combine(WorkFolder, "missing")
                         Assert.False(subEnterBootLoader())
                         Assert.Equal({"A port of the proposed name does not exist."}, Dialogs.Messages)
                         ' PortOpenRetry must read 3 once subEnterBootLoader has given up.
                         Assert.Equal(3, PortOpenRetry)
                     End Sub)
        End Using
    End Sub

End Class
