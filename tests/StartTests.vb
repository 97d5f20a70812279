Imports WelroLia

Public Class StartTests

    <Fact>
    Public Sub StartListsTheUnitsPortWithItsPid()
        Using Unit As New Device
            OnUiThread(Sub()
                           Dim Main As Main_Renamed = OpenMain()
                           Assert.Equal(PortPath & "  [PID_6015]", Main.PortNumber.Text)
                           Assert.True(Main.PortNumber.Enabled)
                           Main.Close()
                       End Sub)
        End Using
    End Sub

End Class
