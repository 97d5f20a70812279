Imports Microsoft.Win32
Imports WelroLia

Public Class PackageTests

    <Fact>
    Public Sub FolderSelectLoadsThePackageAndChoosesItsPort()
        ' The Device lives for the whole form session, so its port is listed and can answer.
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         ' Choosing the package must raise no dialog and tick the CPU and RFE2P
                         ' areas. It must show the RFE2P range 0x0010 to 0x0030 and pick the
                         ' unit's port, written as its path, two spaces and the PID in brackets.
                         SelectFolder(Main, PackageFolder)
                         Assert.Empty(Dialogs.Messages)
                         Assert.True(Main.CheckBoxCPU.Checked)
                         Assert.True(Main.CheckBoxRFE2P.Checked)
                         Assert.Equal("0x0010", Main.labRFE2PStart.Text)
                         Assert.Equal("0x0030", Main.labRFE2PEnd.Text)
                         Assert.Equal(PortPath & "  [PID_6015]", Main.PortNumber.Text)
                         Assert.True(Main.ButtonGo.Enabled)
                         Assert.Equal(PackageFolder, Main.LabelFolderName.Text)
                         Assert.EndsWith("TEST_FPGA_V1.HEXOUT", FirmwareFiles.Fpga)
                         ' File.Open without a FileShare argument asks for exclusive access, so
                         ' this throws if loading left any handle to the RFE2P file open.
                         File.Open(FirmwareFiles.RFE2P, FileMode.Open, FileAccess.ReadWrite).Dispose()
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AFolderWithoutPidFileLoadsNothing()
        ' No Device is created here. The asserts expect this copy to be rejected with one message,
        ' and the CPU box, Go button and folder label left cleared.
        Dim Folder As String = CopyPackage("PID_")
        WithMain(Sub(Main, Dialogs)
                     SelectFolder(Main, Folder)
                     Assert.Equal({"Required files are not found."}, Dialogs.Messages)
                     Assert.False(Main.CheckBoxCPU.Checked)
                     Assert.False(Main.ButtonGo.Enabled)
                     Assert.Equal("", Main.LabelFolderName.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub DroppingAPackageForAnotherUnitLeavesWriteDisabled()
        Dim Other As String = CopyPackage()
        ' The copy now names PID 9999, while the unit's port is listed with PID 6015.
        File.Move(Path.Combine(Other, "PID_6015.TXT"), Path.Combine(Other, "PID_9999.TXT"))
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         ' A matching package first enables Go, so the later False shows that the
                         ' second drop turns it off.
                         DropFolder(Main, PackageFolder)
                         Assert.True(Main.ButtonGo.Enabled)
                         DropFolder(Main, Other)
                         Assert.Equal(Other, Main.LabelFolderName.Text)
                         Assert.False(Main.ButtonGo.Enabled)
                         Assert.False(Main.ButtonRead.Enabled)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EachPidFileStartsANewSectorTable()
        WithMain(Sub(Main, Dialogs)
                     DropFolder(Main, PackageFolder)
                     ' Two drops of the same package must leave two sector entries, so each load
                     ' adds to SizeCpu.Sector instead of starting it over.
                     DropFolder(Main, PackageFolder)
                     Assert.Equal(2, SizeCpu.Sector.Length)
                 End Sub)
    End Sub

    <Fact>
    Public Sub APortThatNoUsbDeviceNamesIsListedWithoutPid()
        Using Unit As New Device
            ' Adds a COM9 serial entry whose path no USB device names, so the list must show it
            ' with empty PID brackets.
            Using SerialComm As RegistryKey = Registry.LocalMachine.CreateSubKey("HARDWARE\DEVICEMAP\SERIALCOMM")
                SerialComm.SetValue("COM9", "/dev/null")
            End Using
            Try
                WithMain(Sub(Main, Dialogs)
                             Assert.Contains("/dev/null  []", Main.PortNumber.Items.Cast(Of String))
                             DropFolder(Main, PackageFolder)
                             ' Even with that entry listed, loading the package must still pick
                             ' the unit's own port.
                             Assert.Equal(PortPath & "  [PID_6015]", Main.PortNumber.Text)
                         End Sub)
            Finally
                ' Removing COM9 in Finally keeps the extra port out of later tests, even when an
                ' assert throws.
                Using SerialComm As RegistryKey = Registry.LocalMachine.CreateSubKey("HARDWARE\DEVICEMAP\SERIALCOMM")
                    SerialComm.DeleteValue("COM9")
                End Using
            End Try
        End Using
    End Sub

End Class
