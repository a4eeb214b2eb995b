' The operations of the replacement Nearest service, each checking the licence and password
' against Company first. Data lives in POSTMANAGER in PostgreSQL: the connection string comes from
' the environment variable POSTMANAGER_PG. Postcodes are placed by postcodes.csv beside the program.
Imports Npgsql

Module Operations

    Private Postcodes As Dictionary(Of String, Double()) = LoadPostcodes()

    Private Function ConnectionString() As String
        Dim Text As String = Environment.GetEnvironmentVariable("POSTMANAGER_PG")
        If String.IsNullOrEmpty(Text) Then Text = "Host=localhost;Port=5433;Username=postgres;Database=POSTMANAGER"
        Return Text
    End Function

    Private Function LoadPostcodes() As Dictionary(Of String, Double())
        Dim Table As New Dictionary(Of String, Double())
        For Each Line As String In IO.File.ReadAllLines(IO.Path.Combine(AppContext.BaseDirectory, "postcodes.csv")).Skip(1)
            Dim Fields() As String = Line.Split(","c)
            If Fields.Length = 3 Then Table(PostcodeKey(Fields(0))) = {Double.Parse(Fields(1), Globalization.CultureInfo.InvariantCulture), Double.Parse(Fields(2), Globalization.CultureInfo.InvariantCulture)}
        Next
        Return Table
    End Function

    Private Function PostcodeKey(ByVal Postcode As String) As String
        Return Postcode.Replace(" ", "").ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Runs one operation and gives its outputs in the proxy's order: the result, then each ByRef
    ''' parameter.
    ''' </summary>
    Public Function Run(ByVal Name As String, ByVal Args As Arguments) As List(Of KeyValuePair(Of String, Object))
        Dim Outputs As New List(Of KeyValuePair(Of String, Object))
        Dim ErrorDesc As String = ""
        Dim Limit As Long = 0
        Using Db As New NpgsqlConnection(ConnectionString())
            Db.Open()
            Dim Valid As Boolean = ValidateCompany(Db, Args.Number("LicenseID"), Args.Text("Password"), ErrorDesc, Limit)
            Dim COID As Long = Args.Number("LicenseID")
            Dim ListID As Long = Args.Number("ListID")
            Select Case Name
                Case "SetTempateWithGoogleDetails"
                    Outputs.Add(Output(Name & "Result", Valid AndAlso SaveTemplate(Db, COID, Args)))
                Case "AddOrUpdateEntry"
                    Outputs.Add(Output(Name & "Result", Valid AndAlso AddOrUpdateEntry(Db, COID, ListID, Limit, Args, ErrorDesc)))
                Case "RemoveEntryFromList"
                    Dim Removed As Boolean = False
                    If Valid Then
                        Removed = Execute(Db, "DELETE FROM NearestList WHERE NLCOID=@c AND NLListID=@l AND NLYourID=@y", COID, ListID, Args.Number("YourID")) > 0
                        If Removed Then
                            Touch(Db, COID, ListID)
                        Else
                            ErrorDesc = "Entry " & Args.Number("YourID") & " is not in list " & ListID
                        End If
                    End If
                    Outputs.Add(Output(Name & "Result", Removed))
                Case "RemoveAllFromList"
                    If Valid Then
                        Execute(Db, "DELETE FROM NearestList WHERE NLCOID=@c AND NLListID=@l", COID, ListID)
                        Touch(Db, COID, ListID)
                    End If
                    Outputs.Add(Output(Name & "Result", Valid))
                Case "GetListCount"
                    Dim Count As Long = -1
                    If Valid Then
                        If ListID = -1 Then
                            Count = CLng(Scalar(Db, "SELECT count(*) FROM NearestList WHERE NLCOID=@c", COID))
                        Else
                            Count = CLng(Scalar(Db, "SELECT count(*) FROM NearestList WHERE NLCOID=@c AND NLListID=@l", COID, ListID))
                        End If
                    End If
                    Outputs.Add(Output(Name & "Result", Count))
                    Outputs.Add(Output("ErrorDesc", ErrorDesc))
                    Outputs.Add(Output("YourCurrentLimit", If(Valid, Limit, Args.Number("YourCurrentLimit"))))
                    Return Outputs
                Case "GetAllInList"
                    Outputs.Add(Output(Name & "Result", If(Valid, AllInList(Db, COID, ListID), "")))
                    Outputs.Add(Output("ErrorDesc", ErrorDesc))
                    Outputs.Add(Output("ExtraParameters", Args.Text("ExtraParameters")))
                    Return Outputs
                Case "GetNearestToPostCodeXML", "GetNearestToPostCodeTemplate", "GetNearestToPostCodeTemplateAndMap"
                    Dim Returned As Long = 0
                    Dim MapCode As String = ""
                    Dim Page As String = ""
                    If Valid Then Page = Search.Nearest(Db, Name, COID, ListID, Args, ErrorDesc, Returned, MapCode)
                    Outputs.Add(Output(Name & "Result", Page))
                    Outputs.Add(Output("ErrorDesc", ErrorDesc))
                    Outputs.Add(Output("ReturnedNumberOfRecords", Returned))
                    If Name = "GetNearestToPostCodeTemplateAndMap" Then Outputs.Add(Output("GoogleMapCode", MapCode))
                    Return Outputs
                Case Else
                    Throw New InvalidOperationException("Operation " & Name & " is not served here")
            End Select
        End Using
        Outputs.Add(Output("ErrorDesc", ErrorDesc))
        Return Outputs
    End Function

    Private Function Output(ByVal Name As String, ByVal Value As Object) As KeyValuePair(Of String, Object)
        Return New KeyValuePair(Of String, Object)(Name, Value)
    End Function

    Private Function ValidateCompany(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef Limit As Long) As Boolean
        Using Command As NpgsqlCommand = Prepare(Db, "SELECT CO_Password, CO_NearestList FROM Company WHERE COID=@c", COID)
            Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                If Not Reader.Read() Then
                    ErrorDesc = "Account not found for license " & COID
                    Return False
                End If
                If Not String.Equals(Password, Reader.GetString(0), StringComparison.OrdinalIgnoreCase) Then
                    ErrorDesc = "Password is invalid"
                    Return False
                End If
                Limit = Reader.GetInt32(1)
                Return True
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A command whose parameters @c, @l, @y and then @p4 on take the values in order.
    ''' </summary>
    Friend Function Prepare(ByVal Db As NpgsqlConnection, ByVal SQL As String, ByVal ParamArray Values() As Object) As NpgsqlCommand
        Dim Command As New NpgsqlCommand(SQL, Db)
        Dim Names() As String = {"c", "l", "y"}
        For I As Integer = 0 To Values.Length - 1
            Command.Parameters.AddWithValue(If(I < Names.Length, Names(I), "p" & I), If(Values(I), CObj(DBNull.Value)))
        Next
        Return Command
    End Function

    Friend Function Execute(ByVal Db As NpgsqlConnection, ByVal SQL As String, ByVal ParamArray Values() As Object) As Integer
        Using Command As NpgsqlCommand = Prepare(Db, SQL, Values)
            Return Command.ExecuteNonQuery()
        End Using
    End Function

    Private Function Scalar(ByVal Db As NpgsqlConnection, ByVal SQL As String, ByVal ParamArray Values() As Object) As Object
        Using Command As NpgsqlCommand = Prepare(Db, SQL, Values)
            Return Command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' After a change: the company's entry count recounted, and the list's date row set to now.
    ''' </summary>
    Private Sub Touch(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal ListID As Long)
        Execute(Db, "UPDATE Company SET CO_NearestCount=(SELECT count(*) FROM NearestList WHERE NLCOID=@c) WHERE COID=@c", COID)
        TouchListDate(Db, COID, ListID)
    End Sub

    Friend Sub TouchListDate(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal ListID As Long)
        If Execute(Db, "UPDATE NearestListDate SET NDDate=now() WHERE NDCOID=@c AND NDListID=@l", COID, ListID) = 0 Then
            Execute(Db, "INSERT INTO NearestListDate (NDCOID, NDListID, NDDate) VALUES (@c, @l, now())", COID, ListID)
        End If
    End Sub

    Private Function SaveTemplate(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal Args As Arguments) As Boolean
        Execute(Db, "DELETE FROM NearestTemplate WHERE NTCOID=@c AND NTTemplateID=@l", COID, Args.Number("TemplateID"))
        Execute(Db, "INSERT INTO NearestTemplate (NTCOID, NTTemplateID, NTDate, NTHeaderTemplate, NTDetailsTemplate, NTFooterTemplate, NTNextPageURL, NTMapIconsLocation, NTShowTargetPin, NTShowShadowOnPins, NTUseNumberedPins, NTUseTypeFilterPins, NTMapTargetPin_Details, NTTarget_PinIcon_Details, NTIncluded_PinIcon_Details, NTFilteredOut_PinIcon_Details, NTMapTabTemplate1, NTMapTabTemplate2, NTMapTabTemplate3, NTMapTabTemplate4, NTExtraFlags) " &
                "VALUES (@c, @l, now(), @y, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19)",
                COID, Args.Number("TemplateID"), Args.Text("HeaderTemplate"), Args.Text("DetailsTemplate"), Args.Text("FooterTemplate"), Args.Text("NextPageURL"), Args.Text("MapIconsLocation"),
                If(Args.Flag("ShowTargetPin"), 1, 0), If(Args.Flag("ShowShadowOnPins"), 1, 0), If(Args.Flag("UseNumberedPins"), 1, 0), If(Args.Flag("UseTypeFilterPins"), 1, 0),
                Args.Text("MapTargetPin_Details"), Args.Text("Target_PinIcon_Details"), Args.Text("Included_PinIcon_Details"), Args.Text("FilteredOut_PinIcon_Details"),
                Args.Text("MapTabTemplate1"), Args.Text("MapTabTemplate2"), Args.Text("MapTabTemplate3"), Args.Text("MapTabTemplate4"), Args.Text("ExtraFlags"))
        Return True
    End Function

    ''' <summary>
    ''' The latitude and longitude of a postcode from postcodes.csv, compared without spaces and
    ''' ignoring case; Nothing for one not there.
    ''' </summary>
    Friend Function Locate(ByVal Postcode As String) As Double()
        Dim Place As Double() = Nothing
        Postcodes.TryGetValue(PostcodeKey(Postcode), Place)
        Return Place
    End Function

    Private Function AddOrUpdateEntry(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal ListID As Long, ByVal Limit As Long, ByVal Args As Arguments, ByRef ErrorDesc As String) As Boolean
        Dim Place As Double() = Locate(Args.Text("Postcode"))
        If Place Is Nothing Then
            ErrorDesc = "Postcode " & Args.Text("Postcode") & " not found"
            Return False
        End If
        Dim Values As New List(Of Object) From {COID, ListID, Args.Number("YourID")}
        For I As Integer = 1 To 8
            Values.Add(Args.Text("YourData" & I))
        Next
        Values.AddRange({Place(0), Place(1), Args.Text("Postcode"), Args.Text("Type"), Args.Text("Area")})
        Dim Changed As Integer = Execute(Db, "UPDATE NearestList SET NLYourData1=@p3, NLYourData2=@p4, NLYourData3=@p5, NLYourData4=@p6, NLYourData5=@p7, NLYourData6=@p8, NLYourData7=@p9, NLYourData8=@p10, " &
                "NLLatitude=@p11, NLLongitude=@p12, NLPostCode=@p13, NLType=@p14, NLArea=@p15 WHERE NLCOID=@c AND NLListID=@l AND NLYourID=@y", Values.ToArray())
        If Changed = 0 Then
            If CLng(Scalar(Db, "SELECT count(*) FROM NearestList WHERE NLCOID=@c", COID)) >= Limit Then
                ErrorDesc = "The limit of " & Limit & " entries is reached"
                Return False
            End If
            Execute(Db, "INSERT INTO NearestList (NLCOID, NLListID, NLYourID, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLYourData7, NLYourData8, NLLatitude, NLLongitude, NLPostCode, NLType, NLArea, NLDataAdded) " &
                "VALUES (@c, @l, @y, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, now())", Values.ToArray())
        End If
        Touch(Db, COID, ListID)
        Return True
    End Function

    ''' <summary>
    ''' The list as &lt;record&gt; elements, the values as stored, as ReadDataToSheet parses them.
    ''' </summary>
    Private Function AllInList(ByVal Db As NpgsqlConnection, ByVal COID As Long, ByVal ListID As Long) As String
        Dim Records As New Text.StringBuilder
        Using Command As NpgsqlCommand = Prepare(Db, "SELECT NLYourID, NLPostCode, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLYourData7, NLYourData8, NLType, NLArea FROM NearestList WHERE NLCOID=@c AND NLListID=@l ORDER BY NLYourID", COID, ListID)
            Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                Dim Names() As String = {"yourid", "postcode", "yourdata1", "yourdata2", "yourdata3", "yourdata4", "yourdata5", "yourdata6", "yourdata7", "yourdata8", "type", "area"}
                While Reader.Read()
                    Records.Append("<record>")
                    For I As Integer = 0 To Names.Length - 1
                        Records.Append("<" & Names(I) & ">" & Convert.ToString(Reader.GetValue(I)) & "</" & Names(I) & ">")
                    Next
                    Records.Append("</record>")
                End While
            End Using
        End Using
        Return Records.ToString()
    End Function

End Module
