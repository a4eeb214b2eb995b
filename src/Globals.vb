''' <summary>
''' Shared helpers for a Windows Forms program: pulling values out of comma-separated codes and
''' HTML, building SQL literals for dates and text, running one SQL statement in its own
''' transaction, writing a text file with retries, and showing progress on Form1. ExtractCode and
''' HTMLGetSection take their source text by reference and can consume what they read, so repeated
''' calls walk forward through one string. The module fields are public state that any caller can
''' read or set.
''' </summary>
Module Globals

    ''' <summary>
    ''' Read once from the application settings when the module is first used.
    ''' </summary>
    Public MS_DBConnectionString_POSTMANAGER = My.Settings.MS_DBConnectionString_POSTMANAGER

    Public StopFlg As Integer

    Public LastErrorPosition As String

    ''' <summary>
    ''' Returns the text before the first SepChar. With "AB,CD" and ConsumeCode set, it returns "AB"
    ''' and leaves Desc as "CD". With no separator, both the result and Desc become empty, so text
    ''' after the last separator is never returned.
    ''' </summary>
    Public Function ExtractCode(ByRef Desc As String, Optional ByVal ConsumeCode As Integer = 0, Optional ByVal SepChar As String = ",") As String
        Dim LenCode As Long


        LenCode = InStr(Desc, SepChar)
        If LenCode = 0 Then
            ExtractCode = ""
            Desc = ""
        Else
            ExtractCode = Left$(Desc, LenCode - 1)
            If ConsumeCode Then
                ' Drops the code plus one separator character: Len("AB,CD") 5 - 2 - 1 = 2
                ' characters kept, giving "CD".
                Desc = Right$(Desc, Len(Desc) - Len(ExtractCode) - 1)
            End If
        End If

    End Function

    ''' <summary>
    ''' Makes up to 10 attempts when an exception occurs and returns True only after both lines are
    ''' written. An empty Filename returns False at once, with no retry.
    ''' </summary>
    Public Function WriteTextToFile(ByVal Filename As String, ByVal Line1 As String, Optional ByVal Line2 As String = "") As Boolean
        Dim I As Long
        Dim myStream As System.IO.FileStream
        Dim sw As System.IO.StreamWriter

        I = 0
        Do
            Try
                WriteTextToFile = False
                If Filename <> "" Then
                    ' Create truncates an existing file, so no bytes of older, longer text remain.
                    myStream = New System.IO.FileStream(Filename, IO.FileMode.Create)
                    sw = New System.IO.StreamWriter(myStream)
                    sw.AutoFlush = True
                    If Line1 <> "" Then
                        sw.WriteLine(Line1)
                    End If
                    If Line2 <> "" Then
                        sw.Write(Line2)
                    End If
                    sw.Close()
                    myStream.Close()
                    WriteTextToFile = True
                End If
                ' Reached after a success or an empty Filename; only an exception loops again.
                Exit Do
            Catch ex As Exception
                ' The stream of a failed attempt is closed, so the next one is not locked out by it.
                If Not myStream Is Nothing Then myStream.Close()
                I = I + 1
                If I >= 10 Then
                    Exit Do
                End If
            End Try
        Loop

    End Function

    ''' <summary>
    ''' Builds a quoted, parenthesised SQL literal: a two-digit day, the month abbreviation, a
    ''' four-digit year and, with IncludeTime, hh:mm:ss. The month name comes from Format and so
    ''' follows the current culture.
    ''' </summary>
    Public Function QueryDate(ByVal DateControl As Object, Optional ByVal IncludeTime As Integer = 0) As String
        If IncludeTime Then
            QueryDate = "('" & Format(Day(CDate(DateControl)), "00") & " " & Format(DateControl, "MMM") & " " & Year(CDate(DateControl)) & " " & Format(Hour(CDate(DateControl)), "00") & ":" & Format(Minute(CDate(DateControl)), "00") & ":" & Format(Second(CDate(DateControl)), "00") & "')"
        Else
            QueryDate = "('" & Format(Day(CDate(DateControl)), "00") & " " & Format(DateControl, "MMM") & " " & Year(CDate(DateControl)) & "')"
        End If

    End Function

    ''' <summary>
    ''' Returns the rows affected, or 0 after any failure, since the statement is rolled back.
    ''' Connection.Open sits outside the Try, so a failure to connect reaches the caller.
    ''' </summary>
    Public Function ExecuteSQL_MS(ByVal SQL As String, ByVal ConnectionString As String, Optional ByVal SuppressErrorsFlg As Integer = 0, Optional ByVal NoTimeOUT As Integer = 0, Optional ByVal ignorePirmaryKeyViolation As Integer = 0) As Long
        Dim Connection As New System.Data.SqlClient.SqlConnection
        Dim Command As System.Data.SqlClient.SqlCommand
        Dim ErrorString As String
        Dim Trans As System.Data.SqlClient.SqlTransaction
        Dim MSSQLError As System.Data.SqlClient.SqlError

        Connection.ConnectionString = ConnectionString
        Connection.Open()
        Trans = Connection.BeginTransaction()
        Try
            Command = Connection.CreateCommand
            Command.CommandText = SQL
            Command.Transaction = Trans
            If NoTimeOUT Then
                ' A timeout of 0 makes the command wait without limit.
                Command.CommandTimeout = 0
            End If
            ExecuteSQL_MS = Command.ExecuteNonQuery
            Trans.Commit()
        Catch exSQL As System.Data.SqlClient.SqlException
            ' 2627 is SQL Server's number for a primary key violation.
            If ignorePirmaryKeyViolation And exSQL.Number = 2627 Then
            Else
                ErrorString = ""
                For I As Integer = 0 To exSQL.Errors.Count - 1
                    MSSQLError = exSQL.Errors(I)
                    ErrorString = ErrorString & "Message = " & MSSQLError.Message & vbNewLine
                    ErrorString = ErrorString & "Source = " & MSSQLError.Source & vbNewLine
                Next
                MsgBox("Error SQL " & ErrorString & vbNewLine & SQL)
            End If
            Trans.Rollback()
        Catch ex As Exception
            ' Non-SQL exceptions are rolled back with no message.
            Trans.Rollback()
        Finally
            Trans = Nothing
            Command = Nothing
            Connection.Dispose()
            Connection = Nothing
        End Try

    End Function
    Public Sub WaitFor(ByVal XSeconds As Double)
        ' The milliseconds are converted to an Integer, so 1.5 seconds becomes 1500 ms. This
        ' blocks the calling thread, including the UI if called from it.
        System.Threading.Thread.Sleep(XSeconds * 1000)

    End Sub

    Public Sub UpdateStatus(ByVal Title As String, ByVal Satus As String)

        If Title <> "" Then
            Form1.Text = Title
        End If
        Form1.Label1.Text = Satus
        ' Lets the form repaint the new status while long work runs on the UI thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Function HTMLGetSection(ByVal AttributeName As String, ByRef html As String, Optional ByVal ToEndChr As String = """", Optional ByVal ConsumeHTMLBefore As Integer = 0, Optional ByVal DefaultValue As String = "") As String
        Dim temp As String, xpos As Long, endPos As Long
        HTMLGetSection = ""
        If html = "" Then
        Else
            ' Holds the position of the last character of the match. When there is no match InStr
            ' gives 0, so xpos is below Len(AttributeName) and the branch is skipped.
            xpos = InStr(UCase(html), UCase(AttributeName)) + Len(AttributeName) - 1
            If xpos >= Len(AttributeName) Then
                temp = Right$(html, Len(html) - xpos)
                endPos = InStr(UCase(temp), UCase(ToEndChr))
                If endPos > 0 Then
                    temp = Left$(temp, endPos - 1)
                End If
                If ConsumeHTMLBefore Then
                    ' With html 'href="a.htm" x' and AttributeName 'href="', xpos is 6, endPos is
                    ' 6 and the result is 'a.htm'. Here 14 - (6 + 5 + 1) leaves ' x'. If ToEndChr
                    ' is not found, the result is the whole remainder.
                    html = Right$(html, Len(html) - (xpos + (endPos - 1) + Len(ToEndChr)))
                End If
                HTMLGetSection = temp
            End If
            If DefaultValue <> "" And HTMLGetSection = "" Then
                HTMLGetSection = DefaultValue
            End If
        End If
    End Function

    ''' <summary>
    ''' Empty text gives an unquoted NULL. Otherwise single quotes become backticks, and the trimmed
    ''' text is cut to Length before quoting, so "O'Neil" with Length 3 gives 'O`N'.
    ''' </summary>
    Public Function CleanTextForSQL(ByVal TEXT As String, ByVal Length As Integer, Optional ByVal CleanWarningWords As Integer = 0) As String
        Dim desc As String
        desc = TEXT
        If desc = "" Then
            desc = "NULL"
        Else
            desc = TEXT.Replace("'", "`")
            If CleanWarningWords Then
                desc = " " & desc & " "
            End If
            desc = desc.Trim()
            desc = "'" & Left$(desc, Length) & "'"
        End If

        CleanTextForSQL = desc

    End Function


End Module
