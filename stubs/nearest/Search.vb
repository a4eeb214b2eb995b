' The nearest search of the replacement Nearest service: the list's entries within WithinKM of the
' target postcode, nearest first, one page of them, as XML, as the saved template's page, or as
' that page with a map script.
Imports Npgsql

Module Search

    Private Class Entry
        Public Fields As New Dictionary(Of String, String)
        Public Latitude As Double
        Public Longitude As Double
        Public Km As Double
    End Class

    Public Function Nearest(ByVal Db As NpgsqlConnection, ByVal Name As String, ByVal COID As Long, ByVal ListID As Long, ByVal Args As Arguments, ByRef ErrorDesc As String, ByRef Returned As Long, ByRef MapCode As String) As String
        Dim Target As Double() = Operations.Locate(Args.Text("TargetPostcode"))
        If Target Is Nothing Then
            ErrorDesc = "Target Postcode is invalid"
            Return ""
        End If
        Dim PageSize As Long = Math.Max(1, Args.Number("PageSize"))
        Dim PageNumber As Long = Math.Max(1, Args.Number("PageNumber"))
        Dim TypeFilter As String = Args.Text("TypeFilter")

        Dim Found As New List(Of Entry)
        Using Command As NpgsqlCommand = Operations.Prepare(Db, "SELECT * FROM NearestList WHERE NLCOID=@c AND NLListID=@l ORDER BY NLYourID", COID, ListID)
            Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                While Reader.Read()
                    Dim Item As New Entry With {.Latitude = Reader.GetDouble(Reader.GetOrdinal("nllatitude")), .Longitude = Reader.GetDouble(Reader.GetOrdinal("nllongitude"))}
                    Item.Km = Distance(Target(0), Target(1), Item.Latitude, Item.Longitude)
                    For I As Integer = 0 To Reader.FieldCount - 1
                        Item.Fields(Reader.GetName(I)) = If(Reader.IsDBNull(I), "", Convert.ToString(Reader.GetValue(I), Globalization.CultureInfo.InvariantCulture))
                    Next
                    Item.Fields("nldataadded") = If(Reader.IsDBNull(Reader.GetOrdinal("nldataadded")), "", Reader.GetDateTime(Reader.GetOrdinal("nldataadded")).ToString("yyyyMMdd"))
                    If Item.Km <= Args.Real("WithinKM") AndAlso (TypeFilter = "" OrElse (Item.Fields("nltype") <> "" AndAlso TypeFilter.Contains(Item.Fields("nltype")))) Then Found.Add(Item)
                End While
            End Using
        End Using
        Operations.TouchListDate(Db, COID, ListID)

        Dim Pages As Long = CLng(Math.Ceiling(Found.Count / PageSize))
        Dim Page As List(Of Entry) = Found.OrderBy(Function(Item) Item.Km).Skip(CInt((PageNumber - 1) * PageSize)).Take(CInt(PageSize)).ToList()
        Dim FirstRank As Long = (PageNumber - 1) * PageSize + 1
        Returned = Page.Count

        Dim Result As New Text.StringBuilder
        If Name = "GetNearestToPostCodeXML" Then
            Result.Append("<list>" & vbCrLf & "<recordcount>" & Page.Count & "</recordcount>" & vbCrLf)
            For I As Integer = 0 To Page.Count - 1
                Result.Append(XmlRecord(Page(I), FirstRank + I))
            Next
            Result.Append("</list>" & vbCrLf)
            Return Result.ToString()
        End If

        Dim Template As New Dictionary(Of String, String)
        Using Command As NpgsqlCommand = Operations.Prepare(Db, "SELECT * FROM NearestTemplate WHERE NTCOID=@c AND NTTemplateID=@l", COID, Args.Number("TemplateID"))
            Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                If Reader.Read() Then
                    For I As Integer = 0 To Reader.FieldCount - 1
                        Template(Reader.GetName(I)) = If(Reader.IsDBNull(I), "", Convert.ToString(Reader.GetValue(I)))
                    Next
                End If
            End Using
        End Using
        Dim PageText As Func(Of String, String) = Function(Column) If(Template.ContainsKey(Column), Template(Column), "").Replace("_pageno_", CStr(PageNumber)).Replace("_nopages_", CStr(Pages))
        Result.Append(PageText("ntheadertemplate") & vbCrLf)
        For I As Integer = 0 To Page.Count - 1
            Result.Append(Fill(If(Template.ContainsKey("ntdetailstemplate"), Template("ntdetailstemplate"), ""), Page(I), FirstRank + I) & vbCrLf)
        Next
        Result.Append(PageText("ntfootertemplate") & vbCrLf)

        If Name = "GetNearestToPostCodeTemplateAndMap" Then
            Dim Map As New Text.StringBuilder
            Map.Append("<script src=""http://maps.google.com/maps?file=api&amp;v=2&amp;key=" & Args.Text("YourGoogleMapKey") & """ type=""text/javascript""></script>" & vbCrLf)
            Map.Append("<script type=""text/javascript"">" & vbCrLf & "//<![CDATA[" & vbCrLf & "function load() {" & vbCrLf & "if (GBrowserIsCompatible()) {" & vbCrLf)
            Map.Append("var map = new GMap2(document.getElementById(""map""));" & vbCrLf)
            Map.Append("map.setCenter(new GLatLng(" & Number(Target(0)) & "," & Number(Target(1)) & "), " & Math.Max(1, Args.Number("ZoomLevel")) & ");" & vbCrLf)
            For Each Item As Entry In Page
                Map.Append("map.addOverlay(new GMarker(new GLatLng(" & Number(Item.Latitude) & "," & Number(Item.Longitude) & ")));" & vbCrLf)
            Next
            Map.Append("}}" & vbCrLf & "//]]>" & vbCrLf & "</script>" & vbCrLf)
            MapCode = Map.ToString()
        End If
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' Great-circle distance in km by the spherical law of cosines.
    ''' </summary>
    Private Function Distance(ByVal Lat1 As Double, ByVal Lon1 As Double, ByVal Lat2 As Double, ByVal Lon2 As Double) As Double
        Dim R As Double = Math.PI / 180
        Dim Cosine As Double = Math.Sin(Lat1 * R) * Math.Sin(Lat2 * R) + Math.Cos(Lat1 * R) * Math.Cos(Lat2 * R) * Math.Cos((Lon1 - Lon2) * R)
        Return Math.Acos(Math.Min(1, Math.Max(-1, Cosine))) * 6371.0
    End Function

    Private Function Number(ByVal Value As Double) As String
        Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The placeholder values of one entry at a rank, as the templates and the XML name them.
    ''' </summary>
    Private Function Values(ByVal Item As Entry, ByVal Rank As Long) As List(Of KeyValuePair(Of String, String))
        Dim Pairs As New List(Of KeyValuePair(Of String, String))
        Dim Add As Action(Of String, String) = Sub(Key, Value) Pairs.Add(New KeyValuePair(Of String, String)(Key, Value))
        Add("yourid", Item.Fields("nlyourid"))
        For I As Integer = 1 To 6
            Add("yourdata" & I, Item.Fields("nlyourdata" & I))
        Next
        Add("type", Item.Fields("nltype"))
        Add("postcode", Item.Fields("nlpostcode"))
        Add("longitude", Number(Item.Longitude))
        Add("latitude", Number(Item.Latitude))
        Add("dateadded", Item.Fields("nldataadded"))
        Add("rank", CStr(Rank))
        Add("rankchar", If(Rank < 27, ChrW(64 + CInt(Rank)).ToString(), ""))
        Add("km", Item.Km.ToString("0.0", Globalization.CultureInfo.InvariantCulture))
        Add("mile", (Item.Km * 0.621371192).ToString("0.0", Globalization.CultureInfo.InvariantCulture))
        Return Pairs
    End Function

    Private Function XmlRecord(ByVal Item As Entry, ByVal Rank As Long) As String
        Dim Record As String = "<record>" & vbCrLf
        For Each Pair As KeyValuePair(Of String, String) In Values(Item, Rank)
            Record &= "  <" & Pair.Key & ">" & System.Security.SecurityElement.Escape(Pair.Value) & "</" & Pair.Key & ">" & vbCrLf
        Next
        Return Record & "</record>" & vbCrLf
    End Function

    Private Function Fill(ByVal Details As String, ByVal Item As Entry, ByVal Rank As Long) As String
        For Each Pair As KeyValuePair(Of String, String) In Values(Item, Rank)
            Details = Details.Replace("_" & If(Pair.Key = "rankchar", "alphcount", Pair.Key) & "_", Pair.Value)
        Next
        Return Details
    End Function

End Module
