''' <summary>
''' Reads one row of the NearestTemplate table, chosen by company and template ID, into public
''' fields and then uses those fields to build pages of results. load must run first, since every
''' other member reads the fields it sets, and it applies defaults for the icon location and the
''' four pin detail strings. GetTemplateHeader and GetTemplateFooter put the page number and page
''' count into their template, then pass the text to DoPageForwardBackward. That method swaps the
''' paging placeholders for anchors built by GetUrlForPage from NTNextPageURL. GetTemplateDetails
''' fills one result's placeholders in NTDetailsTemplate.
''' </summary>
Public Class zTemplate


    Public NTHeaderTemplate As String
    Public NTDetailsTemplate As String
    Public NTFooterTemplate As String
    Public NTMapIconsLocation As String
    Public NTShowTargetPin As Long
    Public NTShowShadowOnPins As Long
    Public NTUseNumberedPins As Long
    Public NTMapTargetPin_Details As String
    Public NTTarget_PinIcon_Details As String
    Public NTIncluded_PinIcon_Details As String
    Public NTFilteredOut_PinIcon_Details As String
    Public NTMapTabTemplate1 As String
    Public NTMapTabTemplate2 As String
    Public NTMapTabTemplate3 As String
    Public NTMapTabTemplate4 As String
    Public NTExtraFlags As String


    Public NTNextPageURL As String
    ''' <summary>
    ''' The tab names keep these defaults unless load finds a row whose matching tab template is
    ''' non-empty.
    ''' </summary>
    Public TabName1 As String = "Tab 1"
    Public TabName2 As String = "Tab 2"
    Public TabName3 As String = "Tab 3"
    Public TabName4 As String = "Tab 4"

    ''' <summary>
    ''' The SQL is built by joining the two numeric IDs into the text. Only the first row returned
    ''' is read. If no row matches, every field keeps its earlier value, and none of the defaults
    ''' below are applied.
    ''' </summary>
    Function load(ByVal COID As Long, ByVal TemplateID As Long)
        Dim SQLConnPM As SqlClient.SqlConnection
        Dim SQLCmd As SqlClient.SqlCommand
        Dim SQL As String
        Dim SQLReaderPM As SqlClient.SqlDataReader

        SQL = "SELECT * FROM [NearestTemplate] " & _
        " WHERE (NTCOID=" & COID & ") and (NTTemplateID=" & TemplateID & ");"

        load = False

        SQLConnPM = New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
        SQLConnPM.Open()
        SQLCmd = New SqlClient.SqlCommand(SQL, SQLConnPM)
        SQLReaderPM = SQLCmd.ExecuteReader()
        If SQLReaderPM.Read Then

            If Not IsDBNull(SQLReaderPM.Item("NTHeaderTemplate")) Then NTHeaderTemplate = SQLReaderPM.Item("NTHeaderTemplate")
            If Not IsDBNull(SQLReaderPM.Item("NTDetailsTemplate")) Then NTDetailsTemplate = SQLReaderPM.Item("NTDetailsTemplate")
            If Not IsDBNull(SQLReaderPM.Item("NTFooterTemplate")) Then NTFooterTemplate = SQLReaderPM.Item("NTFooterTemplate")
            If Not IsDBNull(SQLReaderPM.Item("NTMapIconsLocation")) Then NTMapIconsLocation = SQLReaderPM.Item("NTMapIconsLocation")
            ' In VB a Nothing string equals "", so a NULL or empty column both get the default
            ' location.
            If NTMapIconsLocation = "" Then NTMapIconsLocation = "http://www.mapicons.example/nearest/icons"

            ' These three columns have no DBNull guard, so they must hold values that convert to
            ' Long.
            NTShowTargetPin = SQLReaderPM.Item("NTShowTargetPin")
            NTShowShadowOnPins = SQLReaderPM.Item("NTShowShadowOnPins")
            NTUseNumberedPins = SQLReaderPM.Item("NTUseNumberedPins")

            ' A comma is appended to any non-NULL value, so an empty column becomes "," and skips
            ' the default below. Only a NULL column reaches the default.
            If Not IsDBNull(SQLReaderPM.Item("NTMapTargetPin_Details")) Then NTMapTargetPin_Details = SQLReaderPM.Item("NTMapTargetPin_Details") & ","
            If Not IsDBNull(SQLReaderPM.Item("NTTarget_PinIcon_Details")) Then NTTarget_PinIcon_Details = SQLReaderPM.Item("NTTarget_PinIcon_Details") & ","
            If Not IsDBNull(SQLReaderPM.Item("NTIncluded_PinIcon_Details")) Then NTIncluded_PinIcon_Details = SQLReaderPM.Item("NTIncluded_PinIcon_Details") & ","
            If Not IsDBNull(SQLReaderPM.Item("NTFilteredOut_PinIcon_Details")) Then NTFilteredOut_PinIcon_Details = SQLReaderPM.Item("NTFilteredOut_PinIcon_Details") & ","

            If NTMapTargetPin_Details = "" Then NTMapTargetPin_Details = "12,20,22,20,6,20,5,1,"
            If NTTarget_PinIcon_Details = "" Then NTTarget_PinIcon_Details = "12,20,22,20,6,20,5,1,"
            If NTIncluded_PinIcon_Details = "" Then NTIncluded_PinIcon_Details = "12,20,22,20,6,20,5,1,"
            If NTFilteredOut_PinIcon_Details = "" Then NTFilteredOut_PinIcon_Details = "12,20,22,20,6,20,5,1,"


            If Not IsDBNull(SQLReaderPM.Item("NTMapTabTemplate1")) Then NTMapTabTemplate1 = SQLReaderPM.Item("NTMapTabTemplate1")
            If Not IsDBNull(SQLReaderPM.Item("NTMapTabTemplate2")) Then NTMapTabTemplate2 = SQLReaderPM.Item("NTMapTabTemplate2")
            If Not IsDBNull(SQLReaderPM.Item("NTMapTabTemplate3")) Then NTMapTabTemplate3 = SQLReaderPM.Item("NTMapTabTemplate3")
            If Not IsDBNull(SQLReaderPM.Item("NTMapTabTemplate4")) Then NTMapTabTemplate4 = SQLReaderPM.Item("NTMapTabTemplate4")

            If Not IsDBNull(SQLReaderPM.Item("NTExtraFlags")) Then NTExtraFlags = SQLReaderPM.Item("NTExtraFlags")

            If Not IsDBNull(SQLReaderPM.Item("NTNextPageURL")) Then NTNextPageURL = SQLReaderPM.Item("NTNextPageURL")

            ' Each tab name is taken with HTMLGetSection using the <tabname> and </tabname>
            ' markers. An empty or NULL tab template leaves the default "Tab n".
            If NTMapTabTemplate1 <> "" Then TabName1 = HTMLGetSection("<tabname>", NTMapTabTemplate1, "</tabname>", -1, "")
            If NTMapTabTemplate2 <> "" Then TabName2 = HTMLGetSection("<tabname>", NTMapTabTemplate2, "</tabname>", -1, "")
            If NTMapTabTemplate3 <> "" Then TabName3 = HTMLGetSection("<tabname>", NTMapTabTemplate3, "</tabname>", -1, "")
            If NTMapTabTemplate4 <> "" Then TabName4 = HTMLGetSection("<tabname>", NTMapTabTemplate4, "</tabname>", -1, "")

        End If
        SQLReaderPM.Close()

        SQLConnPM.Close()

    End Function

    ''' <summary>
    ''' The Long page number is converted to text for the replace. The postcode is percent-escaped,
    ''' and Nothing becomes "". The whole URL is then HTML-encoded for the href attribute, but Title
    ''' is inserted as is. For example, "r?p=_page_&amp;pc=_targetpostcode_" with page 3 and "X1 2Y"
    ''' gives "r?p=3&amp;amp;pc=X1%202Y" inside the anchor.
    ''' </summary>
    Function GetUrlForPage(ByVal PageNo As Long, ByVal TargetPostcode As String, ByVal Title As String) As String
        Dim Url As String
        Url = NTNextPageURL.Replace("_page_", PageNo)
        Url = Url.Replace("_targetpostcode_", Uri.EscapeDataString(If(TargetPostcode, "")))
        Url = "<a href=""" & System.Net.WebUtility.HtmlEncode(Url) & """>" & Title & "</a>"
        GetUrlForPage = Url
    End Function

    ''' <summary>
    ''' HTML is changed in place through ByRef. If NTNextPageURL is Nothing or empty, the method
    ''' returns at once, and _previouspage_, _nextpage_ and _pageselection_ stay in the text
    ''' unreplaced.
    ''' </summary>
    Sub DoPageForwardBackward(ByRef HTML As String, ByVal CurrentPageNo As Long, ByVal NoPages As Long, ByVal TargetPostcode As String)
        Dim A As Long
        Dim PageLinks As String
        If NTNextPageURL = "" Then Exit Sub


        'DO NEXT AND PREVIOUS
        If CurrentPageNo > 1 Then
            ' A previous link appears only after page 1. On page 1 the placeholder is removed.
            HTML = HTML.Replace("_previouspage_", GetUrlForPage(CurrentPageNo - 1, TargetPostcode, "[Previous]"))
        Else
            HTML = HTML.Replace("_previouspage_", "")
        End If

        If CurrentPageNo < NoPages Then
            ' A next link appears only while the current page is below NoPages. On the last page
            ' the placeholder is removed.
            HTML = HTML.Replace("_nextpage_", GetUrlForPage(CurrentPageNo + 1, TargetPostcode, "[Next]"))
        Else
            HTML = HTML.Replace("_nextpage_", "")
        End If

        'DO PAGE SELECTION
        PageLinks = ""
        ' Every page except the current one gets a link followed by a space. With NoPages 3 and
        ' current page 2 this gives "[1] [3] ". With NoPages 0 the loop does not run and the
        ' placeholder becomes "".
        For A = 1 To NoPages

            If A <> CurrentPageNo Then PageLinks = PageLinks & GetUrlForPage(A, TargetPostcode, "[" & A & "]") & " "
        Next

        HTML = HTML.Replace("_pageselection_", PageLinks)

    End Sub

    Function GetTemplateHeader(ByVal CurrentPageNo As Long, ByVal NoPages As Long, ByVal TargetPostcode As String) As String
        ' Comparing with Nothing is also true for "", so an empty header template gives "".
        If NTHeaderTemplate = Nothing Then
            GetTemplateHeader = ""
        Else
            'NOTE PAGE NO & NO PAGES CAN BE IN URL
            GetTemplateHeader = NTHeaderTemplate.Replace("_pageno_", CurrentPageNo)
            GetTemplateHeader = GetTemplateHeader.Replace("_nopages_", NoPages)
            ' The paging links are inserted after _pageno_ and _nopages_ are replaced, so those
            ' tokens inside NTNextPageURL are not substituted.
            DoPageForwardBackward(GetTemplateHeader, CurrentPageNo, NoPages, TargetPostcode)
        End If

    End Function


    Function GetTemplateFooter(ByVal CurrentPageNo As Long, ByVal NoPages As Long, ByVal TargetPostcode As String) As String
        ' This works the same way as GetTemplateHeader, but on NTFooterTemplate.
        If NTFooterTemplate = Nothing Then
            GetTemplateFooter = ""
        Else
            'NOTE PAGE NO & NO PAGES CAN BE IN URL
            GetTemplateFooter = NTFooterTemplate.Replace("_pageno_", CurrentPageNo)
            GetTemplateFooter = GetTemplateFooter.Replace("_nopages_", NoPages)
            DoPageForwardBackward(GetTemplateFooter, CurrentPageNo, NoPages, TargetPostcode)
        End If

    End Function


    ''' <summary>
    ''' NTDetailsTemplate must already be set by load, because Replace is called on it directly.
    ''' Each Object argument is converted to text as it is substituted. The replacements run in this
    ''' order on the growing result, so a value containing a later placeholder would be replaced as
    ''' well.
    ''' </summary>
    Function GetTemplateDetails(ByVal NLYourID As Object, _
                                ByVal NLYourData1 As Object, _
                                ByVal NLYourData2 As Object, _
                                ByVal NLYourData3 As Object, _
                                ByVal NLYourData4 As Object, _
                                ByVal NLYourData5 As Object, _
                                ByVal NLYourData6 As Object, _
                                ByVal NLLatitude As Object, _
                                ByVal NLLongitude As Object, _
                                ByVal NLPostCode As Object, _
                                ByVal NLDataAdded As Object, _
                                ByVal NLType As Object, _
                                ByVal Rank As Object, _
                                ByVal RankChar As Object, _
                                ByVal km As Object, _
                                ByVal miles As Object) As String


        GetTemplateDetails = NTDetailsTemplate.Replace("_yourid_", NLYourID)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata1_", NLYourData1)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata2_", NLYourData2)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata3_", NLYourData3)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata4_", NLYourData4)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata5_", NLYourData5)
        GetTemplateDetails = GetTemplateDetails.Replace("_yourdata6_", NLYourData6)
        GetTemplateDetails = GetTemplateDetails.Replace("_latitude_", NLLatitude)
        GetTemplateDetails = GetTemplateDetails.Replace("_longitude_", NLLongitude)
        GetTemplateDetails = GetTemplateDetails.Replace("_postcode_", NLPostCode)
        GetTemplateDetails = GetTemplateDetails.Replace("_dateadded_", NLDataAdded)
        GetTemplateDetails = GetTemplateDetails.Replace("_type_", NLType)
        GetTemplateDetails = GetTemplateDetails.Replace("_rank_", Rank)
        ' _alphcount_ takes RankChar, not Rank.
        GetTemplateDetails = GetTemplateDetails.Replace("_alphcount_", RankChar)
        GetTemplateDetails = GetTemplateDetails.Replace("_km_", km)
        ' Only miles is formatted, to one decimal place with no thousands separator. For example,
        ' 2.46 becomes "2.5" and 1234.56 becomes "1234.6". The km value is inserted unformatted.
        GetTemplateDetails = GetTemplateDetails.Replace("_mile_", Format(miles, "###0.0"))
    End Function

End Class
