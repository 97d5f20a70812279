Imports WelroLia

Public Class HexViewTests

    <Fact>
    Public Sub FileOpenFillsTheGridAndHexTable()
        OnUiThread(Sub()
                       Using Dialogs As New DialogAnswers With {.FileToOpen = Path.Combine(PackageFolder, "CHANNEL_PLAN.HEX")}
                           Dim Viewer As baseHex = WelroLia.My.MyProject.Forms.baseHex
                           Viewer.Show()
                           Viewer.mnuOpen.PerformClick()
                           Assert.Equal(Dialogs.FileToOpen, Viewer.labFileName.Text)
                           ' The rows run from 0000 to 0040 in steps of 16, which gives the five
                           ' rows counted below.
                           Assert.Equal("Hex Adrs : 0000 ~ 0040", Viewer.labAdrs.Text)
                           Assert.Same(basComm.HexTable, Viewer.HexView.DataSource)
                           Assert.Equal(5, basComm.HexTable.Rows.Count)
                           ' Row 1 holds the bytes 07 to 16, the same data that the RF E2P write
                           ' frame in DebugTests carries for address 0010.
                           Assert.Equal("0708090A0B0C0D0E0F10111213141516", String.Concat(Enumerable.Range(0, 16).Select(Function(i) basComm.HexTable.Rows(1)(i.ToString))))
                           ' Opening the file for reading and writing checks that the viewer left
                           ' it free after loading.
                           File.Open(Dialogs.FileToOpen, FileMode.Open, FileAccess.ReadWrite).Dispose()
                           Viewer.Close()
                       End Using
                   End Sub)
    End Sub

End Class
