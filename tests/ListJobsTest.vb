' The list jobs of ExcelFunctions as Form1 calls them, against the replacement service:
' \UPLOADDATA, \GETSTATUS, \READTOSHEET and \CLEARLIST.
Public Class ListJobsTest

    ''' <summary>
    ''' Every entry gets area LN, coordinates 51.5/-0.1 and an empty second data field, so checksums
    ''' built in these tests carry LN only where an entry comes back from the server.
    ''' </summary>
    Private Shared Sub AddEntry(ByVal COID As Long, ByVal ListID As Long, ByVal YourID As Long, ByVal Postcode As String, Optional ByVal Type As String = "", Optional ByVal Data1 As String = "")
        Jobs.Sql("INSERT INTO NearestList (NLCOID, NLListID, NLYourID, NLPostCode, NLType, NLArea, NLYourData1, NLYourData2, NLLatitude, NLLongitude, NLDataAdded) VALUES (" & COID & ", " & ListID & ", " & YourID & ", '" & Postcode & "', '" & Type & "', 'LN', '" & Data1 & "', '', 51.5, -0.1, now())")
    End Sub

    <Fact>
    Public Sub UploadDataPostsDeletesAndSkipsRows()
        Jobs.NewCompany(601, "pw")
        AddEntry(601, 1, 4, "SW1A 2AA")
        ' This is the checksum of row 13's own fields, so that row counts as already sent and is
        ' skipped. The layout is ten "|"-separated fields: YourID, postcode, the data columns from
        ' H on, type, then area.
        Dim SentBefore As String = New ExcelFunctions().getCRC("2|ZZ1 1ZZ||||||||").ToString()
        Jobs.NewWorkbook(601, "pw", "List", "D4", "1",
                         "D11", "1", "E11", "sw1a 1aa", "F11", "A", "H11", "Palace",
                         "D12", "4", "B12", "x", "E12", "SW1A 2AA",
                         "D13", "2", "E13", "ZZ1 1ZZ", "C13", SentBefore,
                         "D14", "3", "E14", "ABCDEFGHIJ")
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().UploadList)
        Assert.Contains(Boxes, Function(Box) Box.Contains("Done!"))
        Assert.Equal("POSTED", Jobs.Cell("List", "A11"))
        ' The postcode is expected upper-cased. H11 "Palace" fills the first data slot and F11 "A"
        ' the type slot, with area empty.
        Assert.Equal(New ExcelFunctions().getCRC("1|SW1A 1AA|Palace||||||A|").ToString(), Jobs.Cell("List", "C11"))
        Assert.Equal("2", Jobs.Cell("List", "D12"))
        Assert.Equal("", Jobs.Cell("List", "A12"))
        Assert.Equal("3", Jobs.Cell("List", "D13"))
        Assert.Equal("Postcode must not be longer than 8 chars", Jobs.Cell("List", "A13"))
        Assert.Equal("", Jobs.Cell("List", "D14"))
        Assert.Equal("1|SW1A 1AA|A|Palace", Jobs.Sql("SELECT NLYourID, NLPostCode, NLType, NLYourData1 FROM NearestList WHERE NLCOID=601"))
        ' D6 is the account's entry count, D7 the entries in the list chosen in D4, and D8 the
        ' account's limit, here NewCompany's default of 100.
        Assert.Equal({"1", "1", "100"}, {Jobs.Cell("List", "D6"), Jobs.Cell("List", "D7"), Jobs.Cell("List", "D8")})

        ' Two letters swapped, or the value moved to the next column, is sent again.
        Dim Sent As String = Jobs.Cell("List", "C11")
        ' Each edit carries the checksum of the posted row, so row 11 is posted only if the edit
        ' changes the checksum. The swap case relies on getCRC depending on letter order.
        For Each Edit As String() In {New String() {"H11", "Palcae"}, New String() {"I11", "Palace"}}
            Jobs.NewWorkbook(601, "pw", "List", "D4", "1", "D11", "1", "E11", "SW1A 1AA", "F11", "A", Edit(0), Edit(1), "C11", Sent)
            Jobs.Run(AddressOf New ExcelFunctions().UploadList)
            Assert.Equal("POSTED", Jobs.Cell("List", "A11"))
        Next
    End Sub

    <Fact>
    Public Sub StopEndsTheUploadAfterTheRowInHand()
        Jobs.NewCompany(605, "pw")
        Dim Cells As New List(Of String) From {"D4", "1"}
        For Row As Integer = 11 To 30
            Cells.AddRange({"D" & Row, CStr(Row), "E" & Row, "M1 1AE"})
        Next
        Jobs.NewWorkbook(605, "pw", "List", Cells.ToArray())
        Dim Form As Form1 = Global.NearestImporter.My.MyProject.Forms.Form1
        Jobs.Run(AddressOf New ExcelFunctions().UploadList, Sub()
                                                                Form.Show()
                                                                Form.Button8.Visible = True
                                                                Form.Button8.PerformClick()
                                                            End Sub)
        Dim Posted As Integer = Enumerable.Range(11, 20).Count(Function(Row) Jobs.Cell("List", "A" & Row) = "POSTED")
        ' The stop must leave at least the row in hand posted and must not let all 20 rows
        ' through.
        Assert.InRange(Posted, 1, 19)
        Assert.Equal("POSTED", Jobs.Cell("List", "A" & (10 + Posted)))
        ' The sheet and the server must agree. For example, if the stop lands on row 13, then A11
        ' to A13 read POSTED and the server holds exactly 3 entries.
        Assert.Equal(Posted.ToString(), Jobs.Sql("SELECT count(*) FROM NearestList WHERE NLCOID=605"))
    End Sub

    <Fact>
    Public Sub GetStatusWritesTheCounts()
        Jobs.NewCompany(602, "pw", 50)
        AddEntry(602, 1, 1, "M1 1AE")
        AddEntry(602, 1, 2, "B1 1BB")
        AddEntry(602, 2, 1, "G1 1XQ")
        Jobs.NewWorkbook(602, "pw", "List", "D4", "1")
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().GetCurrentStatus)
        Assert.Contains(Boxes, Function(Box) Box.Contains("Updated values!"))
        ' Three entries across lists 1 and 2 give D6 3. List 1, chosen in D4, holds 2 entries, so
        ' D7 is 2, and D8 is the limit of 50.
        Assert.Equal({"3", "2", "50"}, {Jobs.Cell("List", "D6"), Jobs.Cell("List", "D7"), Jobs.Cell("List", "D8")})
    End Sub

    <Fact>
    Public Sub ReadToSheetWritesTheListWithChecksums()
        Jobs.NewCompany(603, "pw")
        AddEntry(603, 1, 7, "M1 1AE", "B", "Mill")
        AddEntry(603, 1, 9, "B1 1BB", "A", "Bull")
        ' Row 15 stands in for stale content from an earlier read and is expected to be cleared,
        ' status column included.
        Jobs.NewWorkbook(603, "pw", "List", "D4", "1", "D15", "99", "A15", "POSTED")
        Jobs.Run(AddressOf New ExcelFunctions().ReadDataToSheet)
        Assert.Equal({"7", "M1 1AE", "B", "LN", "Mill"}, {Jobs.Cell("List", "D11"), Jobs.Cell("List", "E11"), Jobs.Cell("List", "F11"), Jobs.Cell("List", "G11"), Jobs.Cell("List", "H11")})
        ' The checksum written with the entry matches the layout that upload compares, including
        ' the area LN, so a row just read is not sent again.
        Assert.Equal(New ExcelFunctions().getCRC("7|M1 1AE|Mill||||||B|LN").ToString(), Jobs.Cell("List", "C11"))
        Assert.Equal("9", Jobs.Cell("List", "D12"))
        Assert.Equal("", Jobs.Cell("List", "D15"))
        Assert.Equal("", Jobs.Cell("List", "A15"))
    End Sub

    <Fact>
    Public Sub ClearListEmptiesTheListAndTheSheet()
        Jobs.NewCompany(604, "pw")
        AddEntry(604, 1, 1, "M1 1AE")
        AddEntry(604, 2, 1, "B1 1BB")
        Jobs.NewWorkbook(604, "pw", "List", "D4", "1", "D11", "1", "E11", "M1 1AE")
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().ClearList)
        Assert.Contains(Boxes, Function(Box) Box.Contains("List has been deleted on the server!"))
        ' Only list 1, chosen in D4, is deleted. List 2's entry stays on the server.
        Assert.Equal("2", Jobs.Sql("SELECT string_agg(NLListID::text, ',') FROM NearestList WHERE NLCOID=604"))
        Assert.Equal("", Jobs.Cell("List", "D11"))
        ' D7 counts entries of the chosen list, so it drops to 0 even though list 2 still holds
        ' one entry.
        Assert.Equal("0", Jobs.Cell("List", "D7"))
    End Sub

End Class
