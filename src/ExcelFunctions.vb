''' <summary>
''' Sends data between the running Excel workbook and a web service client, one Public Sub per user
''' action: uploading template settings, uploading, downloading or clearing list rows, refreshing
''' list totals, and writing a test results page. Each Public Sub attaches to Excel through the
''' shared excel field and reads the account number and password from Settings C4 and C6. Before
''' each risky step it sets LastErrorPosition, so the shared Failed handler can say where it
''' stopped, and it clears excel on the way out. UploadList and ReadDataToSheet share one row layout
''' from row 11, with a checksum in column C that lets unchanged rows be skipped on upload.
''' UpdateTotals reads excel, so only call it after the caller has set that field.
''' </summary>
Public Class ExcelFunctions
    ''' <summary>
    ''' Untyped, so every Excel call is late bound. Each Public Sub assigns this field at its start
    ''' and sets it to Nothing at exitsub, so it holds nothing between runs.
    ''' </summary>
    Dim excel
    Public Sub ImportTemplate()
        ' Any runtime error jumps to Failed, which shows the error and LastErrorPosition and then
        ' resumes at exitsub, so the references are released on both paths.
        On Error GoTo Failed

        LastErrorPosition = "ImportTemplate : Initialisation of Excel object, please reboot."
        ' GetObject with no path attaches to an Excel that is already running; if there is none,
        ' the error goes to Failed with the reboot hint set just above.
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "ImportTemplate : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "ImportTemplate : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        ' Assigning the cell to a Long converts it, so text in C4 raises an error and goes to
        ' Failed with the Settings hint.
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value

        LastErrorPosition = "ImportTemplate : Reading Template sheet.  Have you moved the data?"
        ' Every template value comes from the active sheet, so the macro must be run while the
        ' template sheet is in front.
        Dim TemplateID As Long = excel.ActiveSheet.Range("C5").value
        Dim HeaderTemplate As String = excel.ActiveSheet.Range("C7").value
        Dim DetailsTemplate As String = excel.ActiveSheet.Range("C8").value
        Dim FooterTemplate As String = excel.ActiveSheet.Range("C9").value
        Dim MapIconsLocation As String = excel.ActiveSheet.Range("C14").value
        Dim ShowTargetPinText As String = excel.ActiveSheet.Range("C16").value
        Dim ShowShadowOnPinsText As String = excel.ActiveSheet.Range("C17").value
        Dim UseNumberedPinsText As String = excel.ActiveSheet.Range("C18").value
        Dim UseTypeFilterPinsText As Object = excel.ActiveSheet.Range("C19").value
        Dim MapTargetPin_Details As String = excel.ActiveSheet.Range("C20").value
        Dim Target_PinIcon_Details As String = excel.ActiveSheet.Range("C22").value
        Dim Included_PinIcon_Details As String = excel.ActiveSheet.Range("C23").value
        Dim FilteredOut_PinIcon_Details As String = excel.ActiveSheet.Range("C24").value
        Dim MapTabTemplate1 As String = excel.ActiveSheet.Range("C26").value
        Dim MapTabTemplate2 As String = excel.ActiveSheet.Range("C27").value
        Dim MapTabTemplate3 As String = excel.ActiveSheet.Range("C28").value
        Dim MapTabTemplate4 As String = excel.ActiveSheet.Range("C29").value
        Dim ExtraFlags As String = excel.ActiveSheet.Range("C11").value
        Dim NextPageURL As Object = excel.ActiveSheet.Range("C10").value

        Dim ShowTargetPin As Boolean = False
        Dim ShowShadowOnPins As Boolean = False
        Dim UseNumberedPins As Boolean = False
        Dim UseTypeFilterPins As Boolean = False

        ' Only the first character is checked, ignoring case: "yes", "Y" and "y" give True, while
        ' "No", an empty cell or anything else leaves False.
        If UCase(Left(ShowTargetPinText, 1)) = "Y" Then ShowTargetPin = True
        If UCase(Left(ShowShadowOnPinsText, 1)) = "Y" Then ShowShadowOnPins = True
        If UCase(Left(UseNumberedPinsText, 1)) = "Y" Then UseNumberedPins = True
        If UCase(Left(UseTypeFilterPinsText, 1)) = "Y" Then UseTypeFilterPins = True

        Dim LastError As String = ""

        LastErrorPosition = "ImportTemplate : Calling web service"
        ' The service call returns a Boolean; on False the message shows whatever LastError holds
        ' after the call.
        If NearestService.SetTempateWithGoogleDetails(COID, TemplateID, YourPassword, LastError, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags) Then
            MsgBox("Updated!", MsgBoxStyle.SystemModal)
        Else
            MsgBox("Failed update:" & LastError, MsgBoxStyle.SystemModal)
        End If

' Reached both after a normal run and through Resume exitsub from Failed.
exitsub:
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        ' Resume clears the error state before the cleanup code runs; jumping there with GoTo
        ' would leave the error active.
        Resume exitsub
    End Sub

    ''' <summary>
    ''' Upper-cases the text and keeps only digits, A to Z and spaces, so " sw1a-1aa! " becomes "
    ''' SW1A1AA ". An empty input returns an empty string.
    ''' </summary>
    Public Function StripSHIT(ByVal TEXT As String) As String
        On Error Resume Next
        Dim i As Integer = 0
        ' The result is built up in the function name itself, one accepted character at a time.
        StripSHIT = ""
        TEXT = UCase(TEXT)

        If Len(TEXT) > 0 Then

            For i = 1 To Len(TEXT)
                ' Because the text was upper-cased first, lower-case letters pass the A to Z test
                ' and are kept as capitals.
                If (Mid(TEXT, i, 1) >= "0" And Mid(TEXT, i, 1) <= "9") Or (Mid(TEXT, i, 1) >= "A" And Mid(TEXT, i, 1) <= "Z") Or Mid(TEXT, i, 1) = " " Then
                    StripSHIT = StripSHIT & Mid(TEXT, i, 1)
                End If
            Next
        End If

    End Function

    Public Sub UploadList()
        On Error GoTo Failed

        LastErrorPosition = "UploadList : Initialisation of Excel object, please reboot."
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "UploadList : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "UploadList : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value
        ' The data key is read only here and in TextMap, and it is passed on to the service calls.
        Dim DataKey As String = excel.sheets("Settings").Range("C8").value

        LastErrorPosition = "UploadList : Reading List sheet.  Have you moved the data?"
        Dim ListID As Long = excel.ActiveSheet.Range("D4").value

        Dim LastError As String = ""

        Dim youridnumber As Long
        Dim myrow As Long

        ' Cleared before the loop and checked after each row, so a stop requested during an
        ' earlier run does not end this one.
        StopFlg = 0
        ' Data rows start at 11. The cells above hold the list ID in D4 and the totals that
        ' UpdateTotals writes to D6 to D8.
        myrow = 11 'start row

        Dim yourid As String = excel.ActiveSheet.Range("D" & myrow).value

        ' The loop ends at the first row with an empty column D, so a blank ID stops the upload
        ' for every row below it.
        Do Until yourid = ""
            'Reset status
            excel.ActiveSheet.Range("A" & myrow).select()
            excel.ActiveSheet.Range("A" & myrow).value = ""
            UpdateStatus("", "Processing row " & myrow)

            LastErrorPosition = "UploadList : Your ID must be a unique number"
            ' Val takes only the leading number: "12A" gives 12 and "A12" gives 0. This value is
            ' used for deletes and for the checksum.
            youridnumber = Val(yourid)
            ' An "X" in column B, in either case, deletes the entry. Any other value, including an
            ' empty cell, adds or updates it.
            Select Case UCase(excel.ActiveSheet.Range("B" & myrow).value)
                Case "X"   'delete
                    ' A failed delete writes the error to column A and ends the whole loop,
                    ' whereas a failed add or update only marks its row and moves on.
                    If NearestService.RemoveEntryFromList(COID, ListID, YourPassword, LastError, youridnumber) = False Then
                        excel.ActiveSheet.Range("A" & myrow).value = LastError
                        Exit Do
                    Else
                        ' The whole row is deleted and the rows below move up, so myrow is not
                        ' increased in this branch; the next entry now has the same row number.
                        excel.Rows(myrow & ":" & myrow).Select()
                        excel.Selection.Delete(Shift:=-4162)
                    End If
                Case Else  'add or update
                    Dim Postcode As String
                    Dim Type As String
                    Dim Area As String
                    Dim CRC As Long
                    Dim YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8 As String

                    LastErrorPosition = "UploadList : reading row " & myrow & " please check you have no errors in sheet or strange values in row"

                    Postcode = excel.ActiveSheet.Range("E" & myrow).value
                    Postcode = Trim(Postcode)
                    ' Trimming and cleaning happen before the length check: " sw1a 1aa " becomes
                    ' "SW1A 1AA", which is 8 characters and passes.
                    Postcode = StripSHIT(Postcode)

                    If Len(Postcode) > 8 Then
                        LastError = "Postcode must not be longer than 8 chars"
                        ' RowFailed writes LastError to column A and carries on with the next row.
                        GoTo RowFailed
                    End If

                    Type = excel.ActiveSheet.Range("F" & myrow).value
                    ' Type may have up to 50 characters and Area up to 2. The postcode is the only
                    ' field that gets cleaned.
                    If Len(Type) > 50 Then
                        LastError = "Postcode must not be longer than 50 chars"
                        GoTo RowFailed
                    End If

                    Area = excel.ActiveSheet.Range("G" & myrow).value
                    If Len(Area) > 2 Then
                        LastError = "Postcode must not be longer than 2 chars"
                        GoTo RowFailed
                    End If

                    YourData1 = excel.ActiveSheet.Range("H" & myrow).value
                    YourData2 = excel.ActiveSheet.Range("I" & myrow).value
                    YourData3 = excel.ActiveSheet.Range("J" & myrow).value
                    YourData4 = excel.ActiveSheet.Range("K" & myrow).value
                    YourData5 = excel.ActiveSheet.Range("L" & myrow).value
                    YourData6 = excel.ActiveSheet.Range("M" & myrow).value
                    YourData7 = excel.ActiveSheet.Range("N" & myrow).value
                    YourData8 = excel.ActiveSheet.Range("O" & myrow).value

                    LastErrorPosition = "UploadList : Creating CRC"
                    ' The checksum is taken over the ID, column E, H to M, F and G, joined by "|"
                    ' so a value moved to another column changes it. Columns N and O are not part
                    ' of it, so a change only there does not resend the row.
                    CRC = getCRC(youridnumber & "|" & Postcode & "|" & YourData1 & "|" & YourData2 & "|" & YourData3 & "|" & YourData4 & "|" & YourData5 & "|" & YourData6 & "|" & Type & "|" & Area)

                    ' A row is sent only when its checksum differs from the value stored in column
                    ' C. Clearing a row's column C therefore forces it to be sent again, while a
                    ' downloaded or posted row that has not been edited is skipped.
                    If CRC <> excel.ActiveSheet.Range("C" & myrow).value Then
                        LastErrorPosition = "UploadList : Calling web service"
                        ' Unlike the Val above, CLng needs the whole ID to be numeric. "12A"
                        ' raises an error here, which ends the run through Failed with the
                        ' "Calling web service" position and skips UpdateTotals.
                        If NearestService.AddOrUpdateEntry(COID, DataKey, ListID, YourPassword, LastError, System.Environment.MachineName, Postcode, CLng(yourid), YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8, Type, Area) = True Then
                            ' The status and the new checksum are written only after success, so a
                            ' failed row keeps its old checksum and is retried on the next run.
                            excel.ActiveSheet.Range("A" & myrow).value = "POSTED"
                            excel.ActiveSheet.Range("C" & myrow).value = CRC

                        Else
                            GoTo RowFailed
                        End If
                    End If
                    ' Skips RowFailed, so a successful or unchanged row keeps its column A status,
                    ' and then advances to the next row.
                    GoTo NextRow
RowFailed:
                    excel.ActiveSheet.Range("A" & myrow).value = LastError
NextRow:
                    myrow = myrow + 1
            End Select

            ' Lets pending window messages run, so a change to StopFlg made while they are handled
            ' can end the loop after this row.
            Application.DoEvents()
            If StopFlg <> 0 Then Exit Do

            yourid = excel.ActiveSheet.Range("D" & myrow).value
        Loop

        ' Runs after a normal finish, a failed delete or a stop, but not after an error that went
        ' to Failed.
        UpdateTotals(NearestService, COID, ListID, YourPassword)

exitsub:
        ' "Done!" is shown on every exit, including after the error message from Failed.
        Beep()
        MsgBox("Done!", MsgBoxStyle.SystemModal)
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        Resume exitsub
    End Sub

    ''' <summary>
    ''' Refreshes only the totals cells of the active list sheet and makes no change to its rows.
    ''' </summary>
    Public Sub GetCurrentStatus()
        On Error GoTo Failed

        LastErrorPosition = "GetCurrentStatus : Initialisation of Excel object, please reboot."
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "GetCurrentStatus : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "GetCurrentStatus : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value

        LastErrorPosition = "GetCurrentStatus : Reading List sheet.  Have you moved the data?"
        Dim ListID As Long = excel.ActiveSheet.Range("D4").value
        UpdateTotals(NearestService, COID, ListID, YourPassword)

        MsgBox("Updated values!", MsgBoxStyle.SystemModal)

exitsub:
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        Resume exitsub
    End Sub


    ''' <summary>
    ''' Writes the last ID to D8 and this list's count to D7, then writes to D6 the result of a
    ''' second call that uses list -1. It has no error handler of its own, so an error here is
    ''' handled by the caller's Failed block, and the position names UpdateTotals.
    ''' </summary>
    Private Sub UpdateTotals(ByVal WebService As zNearestWebService, ByVal COID As Long, ByVal ListID As Long, ByVal Password As String)
        Dim ListCount As Object
        Dim LastError As String = ""
        Dim LastID As Long = 0

        LastErrorPosition = "UpdateTotals : Calling web service"
        ListCount = WebService.GetListCount(COID, ListID, Password, LastError, LastID)
        ' The late-bound comparison treats any result of -1 or lower as a failure; in that case no
        ' cell is written. The second call's result is not checked.
        If ListCount > -1 Then
            excel.ActiveSheet.Range("D8").value = LastID
            excel.ActiveSheet.Range("D7").value = ListCount

            ListCount = WebService.GetListCount(COID, -1, Password, LastError, LastID) 'get current size

            excel.ActiveSheet.Range("D6").value = ListCount

        Else
            MsgBox("Failed get value:" & LastError, MsgBoxStyle.SystemModal)
        End If

    End Sub

    ''' <summary>
    ''' Replaces rows 11 to 9999 of the active list sheet with the entries the service returns for
    ''' the list in D4, recomputing each row's checksum.
    ''' </summary>
    Public Sub ReadDataToSheet()
        On Error GoTo Failed

        LastErrorPosition = "ReadDataToSheet : Initialisation of Excel object, please reboot."
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "ReadDataToSheet : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "ReadDataToSheet : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value

        LastErrorPosition = "ReadDataToSheet : Reading List sheet.  Have you moved the data?"
        Dim ListID As Long = excel.ActiveSheet.Range("D4").value

        Dim LastError As String = ""
        Dim AllRecords As String = NearestService.GetAllInList(COID, ListID, YourPassword, LastError, "")
        ' The loop depends on repeated calls with -1 on the same AllRecords returning successive
        ' records and then an empty string; the calls with 0 below read fields inside one record.
        Dim CurrentData As String = HTMLGetSection("<record>", AllRecords, "</record>", -1, "")
        Dim myrow As Long = 11 'start row
        Dim CRCText As String = ""
        Dim FieldValue As String = ""

        UpdateStatus("", "Writing to sheet")
        ' The old rows are cleared first, so no stale row, status or checksum is left below the
        ' downloaded ones. Rows past 9999 are left as they are.
        excel.Rows(myrow & ":9999").Select()
        excel.Selection.ClearContents()

        Do Until CurrentData = ""
            LastErrorPosition = "ReadDataToSheet : Reading List sheet.  row " & myrow
            excel.ActiveSheet.Range("A" & myrow).select()
            ' Column B is cleared so that no downloaded row is marked "X" for deletion on the next
            ' upload.
            excel.ActiveSheet.Range("B" & myrow).value = ""

            FieldValue = HTMLGetSection("<yourid>", CurrentData, "</yourid>", 0, "")
            ' The checksum text is built in the order the fields are read, not in column order.
            CRCText = FieldValue
            excel.ActiveSheet.Range("D" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<postcode>", CurrentData, "</postcode>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("E" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata1>", CurrentData, "</yourdata1>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("H" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata2>", CurrentData, "</yourdata2>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("I" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata3>", CurrentData, "</yourdata3>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("J" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata4>", CurrentData, "</yourdata4>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("K" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata5>", CurrentData, "</yourdata5>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("L" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata6>", CurrentData, "</yourdata6>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("M" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata7>", CurrentData, "</yourdata7>", 0, "")
            CRCText = CRCText & FieldValue
            excel.ActiveSheet.Range("N" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<yourdata8>", CurrentData, "</yourdata8>", 0, "")
            CRCText = CRCText & FieldValue
            excel.ActiveSheet.Range("O" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<type>", CurrentData, "</type>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("F" & myrow).value = FieldValue

            FieldValue = HTMLGetSection("<area>", CurrentData, "</area>", 0, "")
            CRCText = CRCText & "|" & FieldValue
            excel.ActiveSheet.Range("G" & myrow).value = FieldValue

            ' The stored checksum covers the downloaded values in the order they were read here,
            ' joined by "|" as UploadList joins them. Your data 7 and 8 get no separator, so while
            ' they are empty the checksum is the one UploadList takes.
            excel.ActiveSheet.Range("C" & myrow).value = getCRC(CRCText)

            ' Fetches the next record from the same downloaded text; an empty result ends the
            ' loop.
            CurrentData = HTMLGetSection("<record>", AllRecords, "</record>", -1, "")
            myrow = myrow + 1

        Loop
exitsub:

        Beep()
        MsgBox("Done!", MsgBoxStyle.SystemModal)
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        Resume exitsub
    End Sub

    ''' <summary>
    ''' Sum of character codes, each times its position, held in a Long, so swapped characters
    ''' change it. Empty input gives 0.
    ''' </summary>
    Public Function getCRC(ByVal Line As String)
        Dim I As Long
        Dim CRC As Long

        For I = 1 To Len(Line)
            ' Example: "AB" gives 1*65 + 2*66 = 197 and "BA" gives 1*66 + 2*65 = 196.
            CRC = CRC + I * Asc(Mid(Line, I, 1))
        Next

        getCRC = CRC
    End Function

    ''' <summary>
    ''' Deletes every entry of the list in D4 on the server. The totals are refreshed and sheet rows
    ''' 11 to 9999 are cleared only after the server reports success.
    ''' </summary>
    Public Sub ClearList()
        On Error GoTo Failed

        LastErrorPosition = "ClearList : Initialisation of Excel object, please reboot."
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "ClearList : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "ClearList : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value

        LastErrorPosition = "ClearList : Reading List sheet.  Have you moved the data?"
        Dim ListID As Long = excel.ActiveSheet.Range("D4").value

        Dim LastError As String = ""

        LastErrorPosition = "ClearList : Calling web service"
        If NearestService.RemoveAllFromList(COID, ListID, YourPassword, LastError) = True Then
            MsgBox("List has been deleted on the server!", MsgBoxStyle.SystemModal)
            UpdateTotals(NearestService, COID, ListID, YourPassword)
            excel.Rows("11:9999").Select()
            excel.Selection.ClearContents()
        Else
            MsgBox("Failed get value:" & LastError, MsgBoxStyle.SystemModal)
        End If

exitsub:
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        Resume exitsub
    End Sub

    Public Sub TextMap()
        On Error GoTo Failed

        LastErrorPosition = "TextMap : Initialisation of Excel object, please reboot."
        excel = GetObject(, "Excel.Application")

        LastErrorPosition = "TextMap : Initialisation of Web Service, firewall or internet problems."
        Dim NearestService As New zNearestWebService

        LastErrorPosition = "TextMap : Reading Settings sheet.  Have you renamed it, moved the data or in edit mode?"
        Dim COID As Long = excel.sheets("Settings").Range("C4").value
        Dim YourPassword As String = excel.sheets("Settings").Range("C6").value
        Dim DataKey As String = excel.sheets("Settings").Range("C8").value

        LastErrorPosition = "TextMap : Reading List sheet.  Have you moved the data?"
        ' This sheet keeps the list ID in D3 and the template ID in D4, unlike the list sheets,
        ' where D4 holds the list ID.
        Dim ListID As Long = excel.ActiveSheet.Range("D3").value
        Dim TemplateID As Long = excel.ActiveSheet.Range("D4").value


        Dim LastError As String = ""
        Dim MachineID As Object = System.Environment.MachineName
        Dim NearestResult As Long = 0
        Dim YourGoogleMapKey As String = ""
        ' 16 is used only until the MAP case reads D20; the other formats never send a zoom level.
        Dim ZoomLevel As Long = 16

        Dim ShowControls As Boolean = False
        Dim ShowOverViewWindow As Boolean = False
        Dim ShowTypeControls As Boolean = False


        Dim TargetPostcode As String = excel.ActiveSheet.Range("D5").value
        Dim PageNumber As Long = excel.ActiveSheet.Range("D6").value

        Dim PageSize As Long = excel.ActiveSheet.Range("D7").value

        Dim WithinKM As Long = excel.ActiveSheet.Range("D8").value
        Dim TypeFilter As String = excel.ActiveSheet.Range("D10").value

        Dim ExtraFlags As String = excel.ActiveSheet.Range("D11").value
        Dim OutputFormat As String = excel.ActiveSheet.Range("D14").value
        Dim SaveTo As String = excel.ActiveSheet.Range("J3").value

        Dim Map As String = ""
        Dim MapControlCode As String = ""

        Dim ReturnData As String = ""

        ' The match is exact and case-sensitive, so "xml" or an empty D14 calls no service and
        ' writes a page with an empty body.
        Select Case OutputFormat
            Case "XML"
                ReturnData = NearestService.GetNearestToPostCodeXML(COID, ListID, YourPassword, DataKey, LastError, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, NearestResult, ExtraFlags, TypeFilter)
            Case "HTML"
                ReturnData = NearestService.GetNearestToPostCodeTemplate(COID, TemplateID, ListID, YourPassword, DataKey, LastError, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, NearestResult, ExtraFlags, TypeFilter)
            Case "MAP"

                YourGoogleMapKey = excel.ActiveSheet.Range("D19").value
                ZoomLevel = excel.ActiveSheet.Range("D20").value
                ' Uses the same first-letter "Y" rule as the template flags.
                ShowControls = GetBoolean(excel.ActiveSheet.Range("D21").value)
                ShowOverViewWindow = GetBoolean(excel.ActiveSheet.Range("D22").value)
                ShowTypeControls = GetBoolean(excel.ActiveSheet.Range("D23").value)

                MapControlCode = excel.ActiveSheet.Range("D24").value
                ' Map is passed in the last argument, and whatever it holds afterwards goes into
                ' the page head. For XML and HTML it stays empty.
                ReturnData = NearestService.GetNearestToPostCodeTemplateAndMap(COID, TemplateID, ListID, YourPassword, DataKey, LastError, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, NearestResult, TypeFilter, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, ExtraFlags, Map)
        End Select

        'Write the HTML (testing only can comment out)
        Dim HTML2 As String

        HTML2 = "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Strict//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd""> "
        HTML2 = HTML2 & "<html xmlns=""http://www.w3.org/1999/xhtml""> " & vbCrLf
        HTML2 = HTML2 & "<head>" & vbCrLf
        HTML2 = HTML2 & "<meta http-equiv=""content-type"" content=""text/html; charset=utf-8""/> " & vbCrLf
        ' The title shows NearestResult as it stands after the service call, or 0 if no call was
        ' made.
        HTML2 = HTML2 & "<title>Demo Results " & NearestResult & "</title>" & vbCrLf
        HTML2 = HTML2 & Map & vbCrLf
        HTML2 = HTML2 & "</head>" & vbCrLf

        ' With map text present, the body calls load() and GUnload() and adds a 600 by 400 div
        ' with id map, so the head text must define those functions.
        If Map = "" Then
            HTML2 = HTML2 & "<body><font face=""Arial"">" & vbCrLf
        Else
            HTML2 = HTML2 & "<body onload=""load()"" onunload=""GUnload()""><font face=""Arial"">" & vbCrLf
            HTML2 = HTML2 & "<div id=""map"" style=""width: 600px; height: 400px""></div> " & vbCrLf
        End If

        HTML2 = HTML2 & ReturnData & vbCrLf
        HTML2 = HTML2 & "</font></body>" & vbCrLf
        HTML2 = HTML2 & "</html>" & vbCrLf

        ' Any existing file at the J3 path is deleted before the new page is written.
        If My.Computer.FileSystem.FileExists(SaveTo) = True Then
            My.Computer.FileSystem.DeleteFile(SaveTo)
        End If

        WriteTextToFile(SaveTo, HTML2, "")


        ' Answering Yes opens the saved file with the system's default handler.
        If MsgBox("Test page written to " & SaveTo & vbCrLf & "Open in Internet explorer?", MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, "TelteLix") = MsgBoxResult.Yes Then System.Diagnostics.Process.Start(SaveTo)

exitsub:
        Beep()
        NearestService = Nothing
        excel = Nothing
        Exit Sub

Failed:
        MsgBox("Error : " & ErrorToString() & vbCrLf & vbCrLf & "At position : " & LastErrorPosition, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)

        Resume exitsub
    End Sub

    ''' <summary>
    ''' Returns True only when the first character is Y or y, so "Yes" gives True while "No" or an
    ''' empty cell gives False.
    ''' </summary>
    Function GetBoolean(ByVal t As String) As Boolean
        If UCase(Left(t, 1)) = "Y" Then GetBoolean = True Else GetBoolean = False
    End Function


End Class
