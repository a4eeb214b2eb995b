' \TEST: ExcelFunctions.TextMap searches the list near a postcode and writes the page at J3.
Public Class NearestSearchTest

    ''' <summary>
    ''' Every search writes to this one path. Search deletes the file first so that a page left by
    ''' an earlier run cannot pass the test.
    ''' </summary>
    Private Shared ReadOnly Page As String = IO.Path.Combine(IO.Path.GetTempPath(), "nearestimporter-test-page.html")

    ''' <summary>
    ''' A list near SW1A 2AA: entry 1 about 1 km off, entry 2 about 3 km, entry 3 in Manchester.
    ''' </summary>
    Private Shared Function Search(ByVal Output As String, ByVal Target As String) As String
        Jobs.NewCompany(701, "pw")
        ' Entries are inserted farthest first (3, 2, 1), so the nearest-first order asserted later
        ' comes from the search, not from insertion order. The template has ID 4, matching D4.
        Jobs.Sql("INSERT INTO NearestList (NLCOID, NLListID, NLYourID, NLPostCode, NLType, NLYourData1, NLLatitude, NLLongitude, NLDataAdded) VALUES " &
                 "(701, 1, 3, 'M1 1AE', 'A', 'Far', 53.4808, -2.2426, now()), (701, 1, 2, 'EC2N 2DB', 'A', 'Bank', 51.514858, -0.08403, now()), (701, 1, 1, 'SW1A 1AA', 'A', 'Palace', 51.501009, -0.141588, now());" &
                 "INSERT INTO NearestTemplate (NTCOID, NTTemplateID, NTDate, NTHeaderTemplate, NTDetailsTemplate, NTFooterTemplate) VALUES (701, 4, now(), '<ol>', '<li>_rank_ _yourdata1_ _postcode_</li>', '</ol>');")
        If IO.File.Exists(Page) Then IO.File.Delete(Page)
        Jobs.NewWorkbook(701, "pw", "Test", "D3", "1", "D4", "4", "D5", Target, "D6", "1", "D7", "10", "D8", "50", "D14", Output, "D19", "KEY", "D20", "12", "J3", Page)
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().TextMap)
        Assert.Contains(Boxes, Function(Box) Box.Contains("Test page written to " & Page))
        Return IO.File.ReadAllText(Page)
    End Function

    <Fact>
    Public Sub HtmlHoldsTheNearEntriesInOrder()
        Dim Html As String = Search("HTML", "SW1A 2AA")
        Assert.Contains("<title>Demo Results 2</title>", Html)
        ' The page holds header, one rendered detail line per hit with rank, first data field and
        ' postcode, then footer, joined by LF. Manchester stays outside the search.
        Assert.Contains("<ol>" & vbLf & "<li>1 Palace SW1A 1AA</li>" & vbLf & "<li>2 Bank EC2N 2DB</li>" & vbLf & "</ol>", Html)
        Assert.DoesNotContain("Far", Html)
    End Sub

    <Fact>
    Public Sub OtherOutputsAndAnUnknownTarget()
        ' A lower-case target without a space must still find both London entries.
        Dim Xml As String = Search("XML", "sw1a2aa")
        Assert.Contains("<recordcount>2</recordcount>", Xml)
        Assert.Contains("<yourid>1</yourid>", Xml)
        Assert.True(Xml.IndexOf("<yourid>1</yourid>") < Xml.IndexOf("<yourid>2</yourid>"))
        Assert.DoesNotContain("<yourid>3</yourid>", Xml)

        Dim Map As String = Search("MAP", "SW1A 2AA")
        Assert.Contains("<body onload=""load()""", Map)
        Assert.Contains("function load()", Map)
        Assert.Contains("GLatLng(51.501009,-0.141588)", Map)
        Assert.Contains("GLatLng(51.514858,-0.08403)", Map)
        Assert.DoesNotContain("53.4808", Map)

        Dim Unknown As String = Search("HTML", "ZZ9 9ZZ")
        ' A postcode the search cannot place yields a page with zero records rather than an error.
        Assert.Contains("<title>Demo Results 0</title>", Unknown)
        Assert.DoesNotContain("Palace", Unknown)
    End Sub

End Class
