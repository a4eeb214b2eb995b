' \UPLOADTEMPLATE: ExcelFunctions.ImportTemplate saves the template sheet on the service.
Public Class UploadTemplateTest

    ''' <summary>
    ''' Creates company 501 with password "pw" and a workbook that carries the given password, so
    ''' any value other than "pw" makes the import fail on the password check.
    ''' </summary>
    Private Shared Sub TemplateSheet(ByVal Password As String)
        Jobs.NewCompany(501, "pw")
        Jobs.NewWorkbook(501, Password, "Template", "C5", "3", "C7", "<h1>_pageno_</h1>", "C8", "<p>_postcode_</p>", "C9", "<hr/>", "C16", "Yes", "C19", "y", "C26", "<b>_yourid_</b>", "C11", "FLAGS")
    End Sub

    <Fact>
    Public Sub SavesTheTemplate()
        TemplateSheet("pw")
        ' Jobs.Run collects the text of every message box shown while the import runs.
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().ImportTemplate)
        Assert.Contains(Boxes, Function(Box) Box.Contains("Updated!"))
        ' The template ID comes from cell C5, and the expected string joins the selected columns
        ' with "|" in query order.
        Assert.Equal("<h1>_pageno_</h1>|<p>_postcode_</p>|<hr/>|1|0|1|<b>_yourid_</b>|FLAGS", Jobs.Sql("SELECT NTHeaderTemplate, NTDetailsTemplate, NTFooterTemplate, NTShowTargetPin, NTShowShadowOnPins, NTUseTypeFilterPins, NTMapTabTemplate1, NTExtraFlags FROM NearestTemplate WHERE NTCOID=501 AND NTTemplateID=3"))
    End Sub

    <Fact>
    Public Sub WrongPasswordLeavesItUnsaved()
        TemplateSheet("wrong")
        Dim Boxes As List(Of String) = Jobs.Run(AddressOf New ExcelFunctions().ImportTemplate)
        Assert.Contains(Boxes, Function(Box) Box.Contains("Failed update:Password is invalid"))
        ' A rejected password must leave company 501 with no template rows at all.
        Assert.Equal("0", Jobs.Sql("SELECT count(*) FROM NearestTemplate WHERE NTCOID=501"))
    End Sub

End Class
