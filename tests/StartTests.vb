Imports WelroLia

Public Class StartTests

    <Fact>
    Public Sub StartListsTheUnitsPortWithItsPid()
        Using Unit As New Device
            WithMain(Sub(Main, Dialogs)
                         ' Right after start, with no folder chosen, the port list must already
                         ' select the unit's port with its PID and be enabled.
                         Assert.Equal(PortPath & "  [PID_6015]", Main.PortNumber.Text)
                         Assert.True(Main.PortNumber.Enabled)
                     End Sub)
        End Using
    End Sub

End Class
