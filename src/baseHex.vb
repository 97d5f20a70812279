''' <summary>
''' Lets the user pick a .hex file and parses its 43-character Intel HEX data records into a
''' DataTable. The table is shown in HexView, labAdrs shows the first and last record addresses, and
''' the same table is handed to basComm.HexTable.
''' </summary>
Public Class baseHex

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        Dim ReadLine As String
        Dim FileName As String
        Dim Position As Short
        Dim HexTable As DataTable
        Dim NewRow As DataRow
        Dim StartAddrs As String = ""
        Dim EndAddrs As String = ""
        Dim CheckSum As Integer

        FileName = ""
        OpenFileDialog1.FileName = ""

        OpenFileDialog1.InitialDirectory = Application.StartupPath.ToString
        OpenFileDialog1.Filter = "Hex File (*.HEX) | *.hex"
        OpenFileDialog1.ShowDialog()

        FileName = OpenFileDialog1.FileName

        ' A cancelled dialog leaves FileName empty, so the labels and grid keep their previous
        ' contents.
        If FileName = "" Then Exit Sub

        labFileName.Text = FileName
        labAdrs.Text = ""

        ' Create a new DataTable.
        HexTable = New DataTable("Hex")

        HexTable.Columns.Add("Addrs")
        HexTable.Columns.Add("AddrsUpper")
        HexTable.Columns.Add("AddrsDowner")

        ' Columns "0" to "42" follow the three address columns, and the parser below fills only
        ' columns 3 to 18 and 20.
        For Position = 0 To 42
            HexTable.Columns.Add(Position.ToString)
        Next

        ' The file is read whole and closed at once, so an error below leaves it free.
        Dim sr As New IO.StringReader(IO.File.ReadAllText(FileName))
        CheckSum = 0

        ' Read Hex File 
        While (1)

            ReadLine = sr.ReadLine

            If ReadLine Is Nothing Then
                Exit While
            End If

            Dim Point As Short = 3

            ' A 43-character line is a record holding 16 data bytes: a colon, 2 length characters,
            ' 4 address characters, 2 type characters, 32 data characters and 2 checksum
            ' characters. Lines of any other length, such as the end-of-file record or shorter
            ' data records, are skipped.
            If ReadLine.Length = 43 Then

                ' Data Rows.
                NewRow = HexTable.NewRow()
                NewRow.Item(0) = ReadLine.Substring(3, 4)
                NewRow.Item(1) = ReadLine.Substring(3, 2)
                NewRow.Item(2) = ReadLine.Substring(5, 2)

                If StartAddrs = "" Then
                    StartAddrs = NewRow.Item(0)
                End If

                EndAddrs = NewRow.Item(0)


                ' CheckSum restarts for each record with the length byte and both address bytes.
                ' Convert.ToInt16 throws on non-hex characters, which ends the handler.
                CheckSum = Convert.ToInt16(ReadLine.Substring(1, 2), 16)
                CheckSum = CheckSum + Convert.ToInt16(ReadLine.Substring(3, 2), 16)
                CheckSum = CheckSum + Convert.ToInt16(ReadLine.Substring(5, 2), 16)

                For Position = 9 To 42 Step 2
                    ' Points 3 to 18 take the 16 data bytes from positions 9 to 39. At Point 19
                    ' the position is 41, the checksum byte, which goes into column 20 and ends
                    ' the loop.
                    If Point = 19 Then
                        NewRow.Item(Point + 1) = ReadLine.Substring(Position, 2)
                        Exit For
                    Else
                        NewRow.Item(Point) = ReadLine.Substring(Position, 2)
                        CheckSum = CheckSum + Convert.ToInt16(NewRow.Item(Point), 16)
                    End If
                    Point = Point + 1
                Next
                HexTable.Rows.Add(NewRow)
            End If
        End While

        labAdrs.Text = "Hex Adrs : " & StartAddrs & " ~ " & EndAddrs

        HexView.DataSource = HexTable

        ' Replaces any table stored by an earlier load.
        basComm.HexTable = HexTable
    End Sub

    ''' <summary>
    ''' The labels stay blank until a file is opened.
    ''' </summary>
    Private Sub baseHex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        labFileName.Text = ""
        labAdrs.Text = ""

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

End Class
