''' <summary>
''' Provides operations on company-owned location lists, mostly by forwarding each call unchanged to
''' the remote NearestWebService proxy, which is created per call, and returning its result and
''' ByRef outputs. Local SQL Server logic also works on the Company, NearestList and NearestListDate
''' tables through MS_DBConnectionString_POSTMANAGER. ProcessNearestToPostCode links the local parts
''' in order: ValidateCompany checks the password, then GetLogLat geocodes the target postcode.
''' Next, matching rows are ranked in a SortedList and one page is rendered as XML, template text or
''' template text plus map code. Finally, UpdateListDate stamps the list.
''' </summary>
Public Class zNearestWebService

#Region "WebService Calls"


    ''' <summary>
    ''' The remote service does the whole job; any error text it writes to ErrorDesc comes back to
    ''' the caller because the parameter is ByRef.
    ''' </summary>
    Public Function RemoveAllFromList(ByVal COID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String) As Boolean
        Dim WebAPI As New NearestWebService.WebServiceNearest
        RemoveAllFromList = WebAPI.RemoveAllFromList(COID, ListID, Password, ErrorDesc)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' The stored total is recomputed from the rows rather than adjusted, so it stays right even if
    ''' earlier relative updates were missed. COID has no declared type, so it reaches the count
    ''' query as Object and is converted with CLng before it goes into the WHERE clause.
    ''' </summary>
    Public Sub UpdateCustomerTotals(ByVal COID)
        Dim count As Long
        Dim SQL As String
        ' ListID -1 tells GetRecordCountForList to count across every list the company owns, not
        ' just one.
        count = GetRecordCountForList(COID, -1)
        SQL = "UPDATE [Company] SET "
        SQL = SQL & " CO_NearestCount =  " & count & " "

        'Only Update the count for the summary TABLE, Entrys have been &, removed from the DB already
        SQL = SQL & " WHERE ((COID)=" & CLng(COID) & ");"
        ExecuteSQL_MS(SQL, MS_DBConnectionString_POSTMANAGER, 0, 0, 0)


    End Sub
    ''' <summary>
    ''' Forwards the company, list, password and YourID to the remote service and returns its
    ''' Boolean result, with error text coming back through ErrorDesc.
    ''' </summary>
    Public Function RemoveEntryFromList(ByVal COID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal YourID As Long) As Boolean
        Dim WebAPI As New NearestWebService.WebServiceNearest
        RemoveEntryFromList = WebAPI.RemoveEntryFromList(COID, ListID, Password, ErrorDesc, YourID)
        WebAPI = Nothing
    End Function

    ''' <summary>
    ''' The stored count is adjusted relative to its current value, so a negative Increase lowers it.
    ''' </summary>
    Private Sub UpdateCustomerCount(ByVal COID As Long, ByVal Increase As Long)
        Dim SQL As String
        SQL = "UPDATE [Company] SET "
        ' The arithmetic runs inside SQL against the stored value, so no read is needed first: a
        ' stored 40 with Increase -3 becomes 37.
        SQL = SQL & " CO_NearestCount = CO_NearestCount + " & Increase & " "
        SQL = SQL & " WHERE ((COID)=" & COID & ");"
        ExecuteSQL_MS(SQL, MS_DBConnectionString_POSTMANAGER, 0, 0, 0)
    End Sub
    ''' <summary>
    ''' YourCurrentLimit is ByRef, so the remote service can fill it alongside the returned count.
    ''' </summary>
    Public Function GetListCount(ByVal COID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef YourCurrentLimit As Long) As Long
        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetListCount = WebAPI.GetListCount(COID, ListID, Password, ErrorDesc, YourCurrentLimit)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' Runs a COUNT(*) over NearestList for the company, and for one list unless ListID is -1,
    ''' opening and closing its own connection. The result is 0 if the reader yields no row.
    ''' </summary>
    Private Function GetRecordCountForList(ByVal COID As Long, ByVal ListID As Long) As Long
        Dim Command As SqlClient.SqlCommand
        Dim Connection As SqlClient.SqlConnection
        Dim Results As SqlClient.SqlDataReader
        Dim SQL As String
        Dim ReturnCount As Long


        ' For example, COID 12 with ListID -1 filters on NLCOID=12 only, while ListID 3 adds "and
        ' NLListID=3".
        If ListID = -1 Then
            SQL = "SELECT Count(*) AS CountOfCOID FROM NearestList where NLCOID=" & COID & ";"
        Else
            SQL = "SELECT Count(*) AS CountOfCOID FROM NearestList where NLCOID=" & COID & " and NLListID=" & ListID & ";"
        End If

        Connection = New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
        Connection.Open()

        Command = New SqlClient.SqlCommand(SQL, Connection)

        ' A timeout of 0 lets the command wait without a time limit, which the other readers here
        ' also use.
        Command.CommandTimeout = 0
        Results = Command.ExecuteReader

        ReturnCount = 0
        If Results.Read Then
            ' COUNT(*) returns one row even when nothing matches, so a company with no entries
            ' reads back 0 here.
            ReturnCount = Results("CountOfCOID")
        End If
        Results.Close()
        Connection.Close()
        GetRecordCountForList = ReturnCount

    End Function

    ''' <summary>
    ''' Every field, including the type and area, goes to the remote service in one call, which
    ''' decides whether to add or update.
    ''' </summary>
    Public Function AddOrUpdateEntry(ByVal COID As Long, ByVal DataKey As String, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal Postcode As String, ByVal YourID As Long, ByVal YourData1 As String, ByVal YourData2 As String, ByVal YourData3 As String, ByVal YourData4 As String, ByVal YourData5 As String, ByVal YourData6 As String, ByVal YourData7 As String, ByVal YourData8 As String, ByVal Type As String, ByVal Area As String) As Boolean
        Dim WebAPI As New NearestWebService.WebServiceNearest
        AddOrUpdateEntry = WebAPI.AddOrUpdateEntry(COID, DataKey, ListID, Password, ErrorDesc, MachineID, Postcode, YourID, YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8, Type, Area)
        WebAPI = Nothing
    End Function

    ''' <summary>
    ''' Looks the postcode up through the postcode web service with the country fixed to "UK". It
    ''' returns True only when the lookup reports no error, carries no error message and both
    ''' coordinates are non-zero. The coordinates come back through the ByRef parameters.
    ''' </summary>
    Private Function GetLogLat(ByVal ComputerName As String, ByVal DataKey As String, ByVal PostCode As String, ByRef LongitudeX As Double, ByRef LatitudeX As Double, ByRef ErrorDesc As String) As Boolean
        Dim ws As New uk.co.renraro.www.WebService
        GetLogLat = False
        Dim td As uk.co.renraro.www.PL_AddressRecord
        td = ws.SearchForPostZonData(DataKey, ComputerName, "UK", PostCode, "")

        If td.AddressRecordGotWithoutError Then
            ' A lookup can succeed yet still carry a message; that message is treated as a failure
            ' and passed back through ErrorDesc.
            If td.ErrorMessage <> "" Then
                ErrorDesc = td.ErrorMessage
            Else
                LatitudeX = td.latitude_WGS84
                LongitudeX = td.longitude_WGS84

                ' Zero in either coordinate is treated as no location found. The function then
                ' stays False with ErrorDesc unchanged, so the caller supplies its own message.
                If LatitudeX <> 0 And LongitudeX <> 0 Then
                    GetLogLat = True
                End If
            End If
        Else
            ' When the lookup itself fails, its message is still passed back, and GetLogLat stays
            ' False.
            ErrorDesc = td.ErrorMessage

        End If
        td = Nothing
        ws = Nothing

    End Function
    ''' <summary>
    ''' Stamps the company and list pair with the current date, but only when
    ''' DoesListDateNeedUpdating says the stored date is missing or old. An UPDATE is tried first;
    ''' any return from ExecuteSQL_MS other than 1 leads to an INSERT for the pair instead.
    ''' </summary>
    Private Sub UpdateListDate(ByVal COID As Long, ByVal ListID As Long)
        If DoesListDateNeedUpdating(COID, ListID) Then
            Dim SQL As String
            Dim UpdateCount As Long
            SQL = "UPDATE [NearestListDate] SET "
            SQL = SQL & " NDDate =  " & QueryDate(Now, -1) & " "
            SQL = SQL & " WHERE ((NDCOID)=" & COID & ") and (NDListID=" & ListID & ");"
            UpdateCount = ExecuteSQL_MS(SQL, MS_DBConnectionString_POSTMANAGER, 0, 0, 0)
            ' The empty True branch means the single-row update was enough; only the Else does
            ' further work.
            If UpdateCount = 1 Then
            Else
                SQL = "INSERT INTO NearestListDate ( NDCOID,NDListID,NDDate)"
                SQL = SQL & " SELECT " & COID & " AS Expr1, " & ListID & " AS Expr2, " & QueryDate(Now, -1) & " AS Expr3; "
                UpdateCount = ExecuteSQL_MS(SQL, MS_DBConnectionString_POSTMANAGER, 0, 0, 0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when no NearestListDate row exists for the pair, or when the stored date is
    ''' more than one calendar month before now. DateDiff with DateInterval.Month counts month
    ''' boundaries crossed, not days. So 31 Jan to 1 Mar gives 2 and returns True, while 1 Jan to 28
    ''' Feb gives 1 and returns False.
    ''' </summary>
    Private Function DoesListDateNeedUpdating(ByVal COID As Long, ByVal ListID As Long) As Boolean
        Dim Command As SqlClient.SqlCommand
        Dim Connection As SqlClient.SqlConnection
        Dim Results As SqlClient.SqlDataReader
        Dim SQL As String
        SQL = "SELECT NDDate FROM NearestListDate where NDCOID=" & COID & " and NDListID=" & ListID & ";"
        DoesListDateNeedUpdating = False

        Connection = New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
        Connection.Open()

        Command = New SqlClient.SqlCommand(SQL, Connection)

        Command.CommandTimeout = 0
        Results = Command.ExecuteReader

        If Results.Read Then
            If DateDiff(DateInterval.Month, Results("NDDate"), Now) > 1 Then
                DoesListDateNeedUpdating = True
            End If
        Else
            DoesListDateNeedUpdating = True
        End If
        Results.Close()
        Connection.Close()
    End Function


    ''' <summary>
    ''' ExtraParameters is ByRef, so the remote service can return extra information along with the
    ''' list text.
    ''' </summary>
    Public Function GetAllInList(ByVal COID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef ExtraParameters As String) As String
        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetAllInList = WebAPI.GetAllInList(COID, ListID, Password, ErrorDesc, ExtraParameters)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' All template parts and map settings come back through ByRef parameters filled by the remote
    ''' service. The pin settings are Integers here, while the setter takes Booleans.
    ''' </summary>
    Public Function GetTemplate(ByVal COID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef HeaderTemplate As String, ByRef DetailsTemplate As String, ByRef FooterTemplate As String, ByRef NextPageURL As String, ByRef MapIconsLocation As String, ByRef ShowTargetPin As Integer, ByRef ShowShadowOnPins As Integer, ByRef UseTypeFilterPins As Integer, ByRef UseNumberedPins As Integer, ByRef MapTargetPin_Details As String, ByRef Target_PinIcon_Details As String, ByRef Included_PinIcon_Details As String, ByRef FilteredOut_PinIcon_Details As String, ByRef MapTabTemplate1 As String, ByRef MapTabTemplate2 As String, ByRef MapTabTemplate3 As String, ByRef MapTabTemplate4 As String, ByRef ExtraFlags As String) As Boolean

        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetTemplate = WebAPI.GetTemplate(COID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' Sets only the four text templates. It delegates to SetTempateWithGoogleDetails with empty
    ''' strings and False for every map-related setting.
    ''' </summary>
    Public Function SetTempate(ByVal COID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String) As Boolean
        SetTempate = SetTempateWithGoogleDetails(COID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, "", False, False, False, False, "", "", "", "", "", "", "", "", "")
    End Function
    ''' <summary>
    ''' Forwards every template and map setting to the remote service's method of the same name and
    ''' returns its Boolean result.
    ''' </summary>
    Public Function SetTempateWithGoogleDetails(ByVal COID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Boolean, ByVal ShowShadowOnPins As Boolean, ByVal UseNumberedPins As Boolean, ByVal UseTypeFilterPins As Boolean, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String) As Boolean
        Dim WebAPI As New NearestWebService.WebServiceNearest
        SetTempateWithGoogleDetails = WebAPI.SetTempateWithGoogleDetails(COID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' Maps True to 1 and False to 0.
    ''' </summary>
    Private Function DBBoolean(ByVal v As Boolean) As Integer
        If v Then
            DBBoolean = 1
        Else
            DBBoolean = 0
        End If
    End Function

    ''' <summary>
    ''' Reads the company row and checks the password. On success it returns True and fills
    ''' CurrentCount from CO_NearestCount and Limit from CO_NearestList. On failure those two
    ''' outputs are left untouched, and ErrorDesc says whether the password was wrong or the account
    ''' missing.
    ''' </summary>
    Private Function ValidateCompany(ByVal COID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef CurrentCount As Long, ByRef Limit As Long) As Boolean
        Dim SQL As String
        Dim Command As SqlClient.SqlCommand
        Dim Connection As SqlClient.SqlConnection
        Dim Results As SqlClient.SqlDataReader

        SQL = "SELECT Company.CO_Password,Company.CO_NearestCount,Company.CO_NearestList FROM [Company]  WHERE (Company.COID=" & COID & ");"

        'error checks to see if customer is allowed
        ValidateCompany = False
        Connection = New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
        Connection.Open()

        Command = New SqlClient.SqlCommand(SQL, Connection)
        ' No CommandTimeout is set here, so the SqlCommand default applies, unlike the other
        ' queries in this class.
        Results = Command.ExecuteReader
        If Results.Read Then
            ' UCase on both sides makes the comparison case-insensitive, so "Secret" and "SECRET"
            ' match.
            If UCase(Password) <> UCase(Results("CO_Password")) Then
                ErrorDesc = "Password is invalid"
            Else
                ValidateCompany = True
                CurrentCount = Results("CO_NearestCount")
                Limit = Results("CO_NearestList")
            End If
        Else
            ErrorDesc = "Account not found for license " & COID
        End If
        Results.Close()
        Connection.Close()
    End Function

    ''' <summary>
    ''' Forwards to the remote map-producing search. A fixed 10 is placed after PageNumber in the
    ''' remote call, and callers cannot change it. The map code comes back through GoogleMapCode.
    ''' </summary>
    Public Function GetNearestToPostCodeTemplateAndMap(ByVal COID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Long, ByVal TypeFilter As String, ByVal YourGoogleMapKey As String, ByVal ZoomLevel As Integer, ByVal ShowControls As Boolean, ByVal ShowOverViewWindow As Boolean, ByVal ShowTypeControls As Boolean, ByVal ExtraFlags As String, ByRef GoogleMapCode As String) As String
        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetNearestToPostCodeTemplateAndMap = WebAPI.GetNearestToPostCodeTemplateAndMap(COID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, 10, ReturnedNumberOfRecords, TypeFilter, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, ExtraFlags, GoogleMapCode)
        WebAPI = Nothing
    End Function
    ''' <summary>
    ''' Forwards the template-based search to the remote service. ReturnedNumberOfRecords is filled
    ''' through ByRef.
    ''' </summary>
    Public Function GetNearestToPostCodeTemplate(ByVal COID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String) As String
        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetNearestToPostCodeTemplate = WebAPI.GetNearestToPostCodeTemplate(COID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter)
        WebAPI = Nothing
    End Function

    ''' <summary>
    ''' The XML variant takes no TemplateID; the remote service returns the XML as the function
    ''' result.
    ''' </summary>
    Public Function GetNearestToPostCodeXML(ByVal COID As Long, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String) As String
        Dim WebAPI As New NearestWebService.WebServiceNearest
        GetNearestToPostCodeXML = WebAPI.GetNearestToPostCodeXML(COID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter)
        WebAPI = Nothing
    End Function

#End Region


    ''' <summary>
    ''' TypeOfCall chooses the output form: "XML", "TMP" for template text, or "MAP" for template
    ''' text plus map code. Flow runs from area-code parsing to company validation, geocoding, row
    ''' selection and ranking, then paging and rendering, the record-count substitution and finally
    ''' the list-date stamp. On error, XML callers get an error document; the other forms get only
    ''' ErrorDesc.
    ''' </summary>
    Private Function ProcessNearestToPostCode(ByVal TypeOfCall As String, ByVal COID As Long, ByVal TemplateID As Long, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String, ByVal YourGoogleMapKey As String, ByVal ZoomLevel As Long, ByVal ShowControls As Boolean, ByVal ShowOverViewWindow As Boolean, ByVal ShowTypeControls As Boolean, ByVal TypeFilterForTabs As String, ByRef GoogleMapCode As String) As String
        Dim CurrentCount As Long
        Dim Limit As Long
        Dim SQL As String
        Dim ReturnData As String
        ReturnData = ""
        Dim NumberOfPages As Long
        Dim LastRow As Long


        Dim AreaCode As String = ""
        'Handle Area Code param
        If InStr(UCase(ExtraFlags), "AREACODE=") > 0 Then
            Dim TmpStr As String
            Dim pos As Long
            TmpStr = UCase(ExtraFlags) & ",,"
            pos = InStr(TmpStr, "AREACODE=")
            TmpStr = Mid(TmpStr, pos + 9, 2) & ","
            AreaCode = Trim(ExtractCode(TmpStr, -1, ","))
        End If

        'error checks to see if customer is allowed
        If ValidateCompany(COID, Password, ErrorDesc, CurrentCount, Limit) Then

            Dim LongitudeX As Double = 0
            Dim LatitudeX As Double = 0
            'Get Log and Lat For Target PostCode
            If GetLogLat(MachineID, DataKey, TargetPostcode, LongitudeX, LatitudeX, ErrorDesc) Then
                Dim Command As SqlClient.SqlCommand
                Dim Connection As SqlClient.SqlConnection
                Dim Results As SqlClient.SqlDataReader
                Dim zDistance As New zDistance
                Dim Dist As Double
                Dim MilesWithin As Double
                Dim KmWithin As Double
                ' The result is added to and subtracted from raw latitude to form a rough search
                ' box. For example, WithinKM 10 gives ±0.091 around the target. A degree of
                ' longitude shrinks with the cosine of the latitude, so the longitude margin is
                ' widened by it. Rows inside the box are then checked exactly at the distance test
                ' below.
                Dim LatitudeWithin As Double = WithinKM * 0.0091
                ' For example, at latitude 51.5 the cosine is about 0.6225, so the ±0.091 latitude
                ' margin becomes about ±0.146 in longitude.
                Dim LongitudeWithin As Double = LatitudeWithin / Math.Cos(LatitudeX * Math.PI / 180)



                ' Radius mode filters by the bounding box and checks distance later. Area mode
                ' ignores distance entirely and takes every row whose NLArea matches, ordered by
                ' postcode. Bounds are formatted with the invariant culture so the decimal
                ' separator is always a dot, whatever the server locale.
                If AreaCode = "" Then
                    SQL = "SELECT NearestList.* FROM NearestList WHERE ("
                    SQL = SQL & "((NLLongitude)>" & (LongitudeX - LongitudeWithin).ToString(Globalization.CultureInfo.InvariantCulture) & ") and ((NLLongitude)<" & (LongitudeX + LongitudeWithin).ToString(Globalization.CultureInfo.InvariantCulture) & ") and "
                    SQL = SQL & "((NLLatitude)>" & (LatitudeX - LatitudeWithin).ToString(Globalization.CultureInfo.InvariantCulture) & ") and ((NLLatitude)<" & (LatitudeX + LatitudeWithin).ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                    SQL = SQL & " and NLCOID=" & COID & " and NLListID=" & ListID & ");"
                Else
                    SQL = "SELECT NearestList.* FROM NearestList WHERE ("
                    SQL = SQL & "NLArea=@AreaCode"
                    SQL = SQL & " and NLCOID=" & COID & " and NLListID=" & ListID & ") order by NLPostCode;"

                End If

                Connection = New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
                Connection.Open()

                Command = New SqlClient.SqlCommand(SQL, Connection)

                Command.CommandTimeout = 0
                If AreaCode <> "" Then
                    ' The area code is bound as a parameter, not joined into the SQL text.
                    Command.Parameters.AddWithValue("@AreaCode", AreaCode)
                End If
                Results = Command.ExecuteReader
                ' GetByIndex returns entries in key order, so the keys set the ranking. Each key
                ' ends with MatchCount padded to five digits, which keeps keys distinct;
                ' SortedList.Add rejects duplicate keys.
                Dim KeyList As New System.Collections.SortedList
                Dim MatchCount As Long
                MatchCount = 0
                Do While Results.Read

                    If AreaCode = "" Then
                        ' The result is compared with WithinKM below, so it is taken in
                        ' kilometres.
                        Dist = zDistance.distance(LatitudeX, LongitudeX, Results("NLLatitude"), Results("NLLongitude"), "K")
                        ' Box corners lie about 1.41 times WithinKM from the target, so this exact
                        ' test drops them. The key prefix is the distance rounded to whole km: 3.7
                        ' and 4.2 both give "00004", and such ties fall back to read order through
                        ' the MatchCount suffix.
                        If Dist <= WithinKM Then
                            ' The value packs thirteen fields joined by "|": YourID, six data
                            ' fields, latitude, longitude, postcode, date as yyyyMMdd, type, and
                            ' distance as ###0.0. The reading loop below splits them back in this
                            ' same order.
                            KeyList.Add(Format(Dist, "00000") & Format(MatchCount, "00000"), Results("NLYourID") & "|" & Results("NLYourData1") & "|" & Results("NLYourData2") & "|" & Results("NLYourData3") & "|" & Results("NLYourData4") & "|" & Results("NLYourData5") & "|" & Results("NLYourData6") & "|" & CDbl(Results("NLLatitude")).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CDbl(Results("NLLongitude")).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & Results("NLPostCode") & "|" & Format(Results("NLDataAdded"), "yyyyMMdd") & "|" & Results("NLType") & "|" & Format(Dist, "###0.0"))
                            MatchCount = MatchCount + 1
                        End If
                    Else
                        ' In area mode the key is postcode then counter, and the distance field is
                        ' written as "0", so km and miles come out as 0.
                        KeyList.Add(Results("NLPostCode") & Format(MatchCount, "00000"), Results("NLYourID") & "|" & Results("NLYourData1") & "|" & Results("NLYourData2") & "|" & Results("NLYourData3") & "|" & Results("NLYourData4") & "|" & Results("NLYourData5") & "|" & Results("NLYourData6") & "|" & CDbl(Results("NLLatitude")).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CDbl(Results("NLLongitude")).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & Results("NLPostCode") & "|" & Format(Results("NLDataAdded"), "yyyyMMdd") & "|" & Results("NLType") & "|0")
                        MatchCount = MatchCount + 1
                    End If


                Loop
                Results.Close()
                Connection.Close()
                zDistance = Nothing
                'name the template to load
                Dim zTemplate As New zTemplate
                Dim LoopCount As Long
                Dim StartKey As Long
                Dim counter As Long
                Dim counter2 As Long
                Dim Charvalue As String
                Dim TypeFilterDone As Boolean
                Dim VYourID As Long
                Dim VYourData1 As String
                Dim VYourData2 As String
                Dim VYourData3 As String
                Dim VYourData4 As String
                Dim VYourData5 As String
                Dim VYourData6 As String
                Dim VLatitude As String
                Dim VLongitude As String
                Dim vDataAdded As String
                Dim VPostcode As String
                Dim VType As String
                Dim VRecord As String
                Dim GoogleMapClass As New zGoogleMap

                ' A PageSize of 0 is raised to 1 so the page-count division and the paging
                ' arithmetic below never divide by or multiply with zero.
                If PageSize = 0 Then
                    PageSize = 1
                End If
                ' A part page counts as a page, so 15 matches at 10 a page make 2 pages.
                NumberOfPages = Math.Ceiling(MatchCount / PageSize)

                ' The XML header gets the raw MatchCount, before any type filtering; the template
                ' header receives page numbers and the target postcode instead.
                If TypeOfCall = "TMP" Or TypeOfCall = "MAP" Then
                    zTemplate.load(COID, TemplateID)
                    ReturnData = ReturnData & zTemplate.GetTemplateHeader(PageNumber, NumberOfPages, TargetPostcode) & vbCrLf
                    If TypeOfCall = "MAP" Then
                        GoogleMapClass.SetHeader(zTemplate, MatchCount, TargetPostcode, LongitudeX, LatitudeX, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, TypeFilterForTabs, TypeFilter)
                    End If
                Else
                    ReturnData = ReturnData & GetXMLHeader(MatchCount, "")
                End If

                ' counter2 numbers only the rows shown, starting at 1, and the rank is StartKey +
                ' counter2. With PageNumber 2, PageSize 10 and 15 matches, StartKey is 10 and
                ' LastRow is 20 capped to 15. Indices 10 to 14 give ranks 11 to 15 when nothing is
                ' filtered. A page beyond the last runs no iterations.
                counter2 = 1
                StartKey = (PageNumber - 1) * PageSize
                LoopCount = KeyList.Count

                LastRow = PageNumber * PageSize
                If LastRow > LoopCount Then
                    LastRow = LoopCount
                End If

                For counter = StartKey To LastRow - 1

                    ' The trailing "|" ends the last field, and the ExtractCode calls below take
                    ' the fields in the order they were joined.
                    VRecord = KeyList.GetByIndex(counter) & "|"
                    VYourID = ExtractCode(VRecord, -1, "|")
                    VYourData1 = ExtractCode(VRecord, -1, "|")
                    VYourData2 = ExtractCode(VRecord, -1, "|")
                    VYourData3 = ExtractCode(VRecord, -1, "|")
                    VYourData4 = ExtractCode(VRecord, -1, "|")
                    VYourData5 = ExtractCode(VRecord, -1, "|")
                    VYourData6 = ExtractCode(VRecord, -1, "|")
                    VLatitude = ExtractCode(VRecord, -1, "|")
                    VLongitude = ExtractCode(VRecord, -1, "|")
                    VPostcode = ExtractCode(VRecord, -1, "|")
                    vDataAdded = ExtractCode(VRecord, -1, "|")
                    VType = ExtractCode(VRecord, -1, "|")
                    ' The last field is Dist in km formatted as ###0.0, or "0" in area mode.
                    KmWithin = CDbl(ExtractCode(VRecord, -1, "|"))
                    ' For example, 12.5 km gives about 7.77 miles.
                    MilesWithin = KmWithin * 0.621371192
                    Charvalue = ""
                    If counter2 < 27 Then
                        ' The first 26 shown rows get letters A to Z from Chr(64 + counter2);
                        ' later rows get an empty letter.
                        Charvalue = Chr(64 + counter2)
                    End If
                    TypeFilterDone = False
                    If TypeFilter <> "" Then
                        ' This is a substring test, so TypeFilter "SHOP,CAFE" passes type "CAFE".
                        ' An empty VType also passes, because InStr returns 1 for an empty search
                        ' string.
                        If InStr(TypeFilter, VType) > 0 Then
                            'type match do it.
                            TypeFilterDone = True
                        End If
                    Else
                        TypeFilterDone = True
                    End If


                    Select Case TypeOfCall
                        Case "XML"
                            If TypeFilterDone Then
                                ReturnData = ReturnData & GetXMLDetails(VYourID, VYourData1, VYourData2, VYourData3, VYourData4, VYourData5, VYourData6, VLatitude, VLongitude, VPostcode, vDataAdded, VType, StartKey + counter2, Charvalue, KmWithin, MilesWithin)
                            End If
                        Case "TMP", "MAP"
                            If TypeFilterDone Then
                                ReturnData = ReturnData & zTemplate.GetTemplateDetails(VYourID, VYourData1, VYourData2, VYourData3, VYourData4, VYourData5, VYourData6, VLatitude, VLongitude, VPostcode, vDataAdded, VType, StartKey + counter2, Charvalue, KmWithin, MilesWithin) & vbCrLf
                            End If
                            ' Map details are sent for every row in the page window, including
                            ' rows the type filter hid. TypeFilter goes along with them.
                            If TypeOfCall = "MAP" Then
                                GoogleMapClass.SetDetails(zTemplate, TypeFilter, VYourID, VYourData1, VYourData2, VYourData3, VYourData4, VYourData5, VYourData6, VLatitude, VLongitude, VPostcode, vDataAdded, VType, StartKey + counter2, Charvalue, KmWithin, MilesWithin)
                            End If
                        Case ""

                    End Select
                    ' Hidden rows still use a slot in the page window but do not advance counter2.
                    ' So shown ranks and letters stay consecutive, and a page may hold fewer than
                    ' PageSize rows.
                    If TypeFilterDone Then
                        counter2 = counter2 + 1
                    End If

                Next
                ' Template forms close with the template footer. Every other form closes the XML
                ' list opened by GetXMLHeader.
                Select Case TypeOfCall
                    Case "TMP", "MAP"
                        ReturnData = ReturnData & zTemplate.GetTemplateFooter(PageNumber, NumberOfPages, TargetPostcode) & vbCrLf
                        If TypeOfCall = "MAP" Then
                            GoogleMapClass.SetFooter(zTemplate)
                        End If
                        ' GoogleMapCode is read from the map object for TMP too, although no map
                        ' methods were called in that case.
                        GoogleMapCode = GoogleMapClass.GoogleMapCode
                    Case Else
                        ReturnData = ReturnData & "</list>" & vbCrLf
                End Select


                ' With a type filter, the reported count is counter2 - 1, which is the number of
                ' rows shown on this page only. Without a filter, it is MatchCount, the number of
                ' matches.
                If TypeFilter <> "" Then
                    MatchCount = counter2 - 1
                End If
                ' The "_recordcount_" placeholder is replaced everywhere in the output built so
                ' far, including header and footer template text.
                ReturnData = ReturnData.Replace("_recordcount_", MatchCount)
                ReturnedNumberOfRecords = MatchCount
                zTemplate = Nothing
                GoogleMapClass = Nothing
            Else
                ErrorDesc = "Target Postcode is invalid"
            End If
            ' Runs for every validated company, whether or not the postcode was found.
            UpdateListDate(COID, ListID)
        End If
        ' The check uses ErrorDesc as it stands, including any text the caller passed in. For XML,
        ' it appends a header carrying the message, one empty record and a closing tag. Template
        ' forms add nothing and rely on ErrorDesc alone.
        If ErrorDesc <> "" Then
            Select Case TypeOfCall
                Case "XML"
                    ReturnData = ReturnData & GetXMLHeader(0, ErrorDesc)
                    ReturnData = ReturnData & GetXMLDetails("", "", "", "", "", "", "", "", "", "", "", "", 0, "", 0, 0)
                    ReturnData = ReturnData & "</list>" & vbCrLf
            End Select
        End If

        ProcessNearestToPostCode = ReturnData
    End Function
    ''' <summary>
    ''' Builds one record element with every value escaped through XmlText. The child order must
    ''' match the record content model declared in GetXMLHeader. Miles are formatted to one decimal,
    ''' so 7.767 becomes "7.8" and 0 becomes "0.0"; km is written as passed.
    ''' </summary>
    Public Function GetXMLDetails(ByVal NLYourID As Object, ByVal NLYourData1 As Object, ByVal NLYourData2 As Object, ByVal NLYourData3 As Object, ByVal NLYourData4 As Object, ByVal NLYourData5 As Object, ByVal NLYourData6 As Object, ByVal NLLatitude As Object, ByVal NLLongitude As Object, ByVal NLPostCode As Object, ByVal NLDataAdded As Object, ByVal NLType As Object, ByVal Rank As Object, ByVal RankChar As Object, ByVal km As Object, ByVal miles As Object) As String
        Dim ReturnData As String = "<record>" & vbCrLf
        ReturnData += "  <yourid>" & XmlText(NLYourID) & "</yourid>" & vbCrLf
        ReturnData += "  <yourdata1>" & XmlText(NLYourData1) & "</yourdata1>" & vbCrLf
        ReturnData += "  <yourdata2>" & XmlText(NLYourData2) & "</yourdata2>" & vbCrLf
        ReturnData += "  <yourdata3>" & XmlText(NLYourData3) & "</yourdata3>" & vbCrLf
        ReturnData += "  <yourdata4>" & XmlText(NLYourData4) & "</yourdata4>" & vbCrLf
        ReturnData += "  <yourdata5>" & XmlText(NLYourData5) & "</yourdata5>" & vbCrLf
        ReturnData += "  <yourdata6>" & XmlText(NLYourData6) & "</yourdata6>" & vbCrLf
        ReturnData += "  <type>" & XmlText(NLType) & "</type>" & vbCrLf
        ReturnData += "  <postcode>" & XmlText(NLPostCode) & "</postcode>" & vbCrLf
        ReturnData += "  <longitude>" & XmlText(NLLongitude) & "</longitude>" & vbCrLf
        ReturnData += "  <latitude>" & XmlText(NLLatitude) & "</latitude>" & vbCrLf
        ReturnData += "  <dateadded>" & XmlText(NLDataAdded) & "</dateadded>" & vbCrLf
        ReturnData += "  <rank>" & XmlText(Rank) & "</rank>" & vbCrLf
        ReturnData += "  <rankchar>" & XmlText(RankChar) & "</rankchar>" & vbCrLf
        ReturnData += "  <km>" & XmlText(km) & "</km>" & vbCrLf
        ReturnData = ReturnData & "  <mile>" & XmlText(Format(miles, "###0.0")) & "</mile>" & vbCrLf
        ReturnData = ReturnData & "</record>" & vbCrLf
        GetXMLDetails = ReturnData
    End Function
    Private Function XmlText(ByVal v As Object) As String
        ' Joining with "" turns Nothing into an empty string and numbers into text.
        ' SecurityElement.Escape then replaces <, >, &, " and ' with entities, so "A&B" becomes
        ' "A&amp;B".
        XmlText = System.Security.SecurityElement.Escape("" & v)
    End Function
    ''' <summary>
    ''' Writes the XML declaration, an inline DTD, the opening list tag, the record count and the
    ''' escaped error text. The list is left open: callers append records and then the closing tag
    ''' themselves.
    ''' </summary>
    Public Function GetXMLHeader(ByVal recordcount As Long, ByVal errordescription As String) As String
        Dim ReturnData As String
        ReturnData = "<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes"" ?>" & vbCrLf
        ReturnData = ReturnData & "<!DOCTYPE list [" & vbCrLf
        ReturnData = ReturnData & "   <!ELEMENT recordcount (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "   <!ELEMENT errordescription (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "   <!ELEMENT record (yourid,yourdata1,yourdata2,yourdata3,yourdata4,yourdata5,yourdata6,type,postcode,longitude,latitude,dateadded,rank,rankchar,km,mile )>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourid (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata1 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata2 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata3 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata4 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata5 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT yourdata6 (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT type (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT postcode (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT longitude (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT latitude (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT dateadded (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT rank (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT rankchar (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT km (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "       <!ELEMENT mile (#PCDATA)>" & vbCrLf
        ReturnData = ReturnData & "]>" & vbCrLf
        ReturnData = ReturnData & "<list>" & vbCrLf
        ReturnData = ReturnData & "<recordcount>" & recordcount & "</recordcount>" & vbCrLf
        ReturnData = ReturnData & "<errordescription>" & XmlText(errordescription) & "</errordescription>" & vbCrLf
        GetXMLHeader = ReturnData
    End Function

End Class
