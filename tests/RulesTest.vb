' The text rules the jobs rest on: Globals and the helpers of ExcelFunctions.
Public Class RulesTest

    <Fact>
    Public Sub ExtractCodeTakesUpToTheSeparator()
        Dim Desc As String = "12,ab"
        Assert.Equal("12", ExtractCode(Desc))
        Assert.Equal("12,ab", Desc)
        Assert.Equal("12", ExtractCode(Desc, -1))
        Assert.Equal("ab", Desc)
        Assert.Equal("", ExtractCode(Desc))
        Assert.Equal("", Desc)
    End Sub

    <Fact>
    Public Sub HTMLGetSectionWalksRecords()
        Dim Html As String = "<record><id>1</id></record><record><id>2</id></record>"
        Assert.Equal("<id>1</id>", HTMLGetSection("<RECORD>", Html, "</record>"))
        Assert.Equal("<id>1</id>", HTMLGetSection("<record>", Html, "</record>", -1))
        Assert.Equal("<id>2</id>", HTMLGetSection("<record>", Html, "</record>", -1))
        Assert.Equal("", HTMLGetSection("<record>", Html, "</record>", -1))
        Assert.Equal("none", HTMLGetSection("<absent>", "<id>1</id>", "</absent>", 0, "none"))
        Assert.Equal("", HTMLGetSection("<absent>", "<id>1</id>", "</absent>"))
    End Sub

    <Fact>
    Public Sub QueryDateWritesADateLiteral()
        Dim Moment As New Date(2026, 3, 5, 14, 7, 9)
        ' The month is taken from Format so the expected text follows the current culture's month
        ' names.
        Dim Month As String = Format(Moment, "MMM")
        Assert.Equal("('05 " & Month & " 2026')", QueryDate(Moment))
        Assert.Equal("('05 " & Month & " 2026 14:07:09')", QueryDate(Moment, -1))
    End Sub

    <Fact>
    Public Sub CleanTextForSQLQuotesAndCuts()
        Assert.Equal("NULL", CleanTextForSQL("", 10))
        Assert.Equal("'O`Neil'", CleanTextForSQL("O'Neil", 10))
        Assert.Equal("'abc'", CleanTextForSQL("  abcdef ", 3))
    End Sub

    <Fact>
    Public Sub WriteTextToFileReplacesTheFile()
        Dim File As String = IO.Path.GetTempFileName()
        Assert.True(WriteTextToFile(File, "a longer text written first"))
        Assert.True(WriteTextToFile(File, "short"))
        Assert.Equal("short", IO.File.ReadAllText(File).TrimEnd())
        IO.File.Delete(File)
    End Sub

    <Fact>
    Public Sub SheetHelpers()
        Dim Excel As New ExcelFunctions
        ' The checksum depends on character order, and empty text gives 0. StripSHIT upper-cases,
        ' drops hyphens and keeps inner spaces.
        Assert.NotEqual(Excel.getCRC("AB"), Excel.getCRC("BA"))
        Assert.Equal(0L, CLng(Excel.getCRC("")))
        Assert.Equal("AB1 2C", Excel.StripSHIT("ab-1 2c"))
        Assert.Equal("", Excel.StripSHIT(""))
        Assert.True(Excel.GetBoolean("yes"))
        Assert.False(Excel.GetBoolean("No"))
        Assert.False(Excel.GetBoolean(""))
    End Sub

End Class
