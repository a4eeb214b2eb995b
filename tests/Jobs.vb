' Test helpers for the jobs: a workbook file for the Excel stand-in, POSTMANAGER through psql, and
' a Windows Forms timer that closes each MsgBox a job shows, noting its title and text.
Imports System.Windows.Forms

Friend Class Jobs

    ''' <summary>
    ''' Mono's settings provider reads no config file where there is no entry assembly, as under the
    ''' test runner, so the values of src/app.config (the test assembly's config) are handed on,
    ''' and to Globals' connection string, which may have been read before.
    ''' </summary>
    Shared Sub New()
        Dim Section As System.Configuration.ClientSettingsSection = CType(System.Configuration.ConfigurationManager.GetSection("applicationSettings/NearestImporter.My.MySettings"), System.Configuration.ClientSettingsSection)
        For Each Setting As System.Configuration.SettingElement In Section.Settings
            Global.NearestImporter.My.MySettings.Default(Setting.Name) = Setting.Value.ValueXml.InnerText
        Next
        MS_DBConnectionString_POSTMANAGER = Global.NearestImporter.My.MySettings.Default.MS_DBConnectionString_POSTMANAGER
    End Sub

    Public Shared ReadOnly Workbook As String = IO.Path.Combine(IO.Path.GetTempPath(), "nearestimporter-tests-" & Process.GetCurrentProcess().Id & ".txt")

    ''' <summary>
    ''' A new workbook: the Settings sheet of account COID and the given cells, "Sheet!Cell" to value,
    ''' with Sheet active.
    ''' </summary>
    Public Shared Sub NewWorkbook(ByVal COID As Long, ByVal Password As String, ByVal Sheet As String, ByVal ParamArray Cells() As String)
        Dim Lines As New List(Of String) From {"active" & vbTab & Sheet, "Settings!C4" & vbTab & COID, "Settings!C6" & vbTab & Password, "Settings!C8" & vbTab & "KEY"}
        For I As Integer = 0 To Cells.Length - 2 Step 2
            Lines.Add(Sheet & "!" & Cells(I) & vbTab & Cells(I + 1))
        Next
        IO.File.WriteAllLines(Workbook, Lines)
        Environment.SetEnvironmentVariable("EXCEL_WORKBOOK", Workbook)
    End Sub

    Public Shared Function Cell(ByVal Sheet As String, ByVal Address As String) As String
        For Each Line As String In IO.File.ReadAllLines(Workbook)
            If Line.StartsWith(Sheet & "!" & Address & vbTab) Then Return Line.Split(CChar(vbTab))(1)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Runs SQL in POSTMANAGER and gives the rows, fields split by "|".
    ''' </summary>
    Public Shared Function Sql(ByVal Statement As String) As String
        Dim Port As String = If(Environment.GetEnvironmentVariable("POSTMANAGER_PORT"), "5433")
        Dim Start As New ProcessStartInfo("psql", "-h 127.0.0.1 -p " & Port & " -U postgres -d POSTMANAGER -v ON_ERROR_STOP=1 -qtA") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using Psql As Process = Process.Start(Start)
            Psql.StandardInput.Write(Statement)
            Psql.StandardInput.Close()
            Dim Output As String = Psql.StandardOutput.ReadToEnd().Trim()
            Psql.WaitForExit()
            Assert.Equal(0, Psql.ExitCode)
            Return Output
        End Using
    End Function

    ''' <summary>
    ''' Account COID with no rows of its own, and room for Limit entries.
    ''' </summary>
    Public Shared Sub NewCompany(ByVal COID As Long, ByVal Password As String, Optional ByVal Limit As Long = 100)
        Sql("DELETE FROM NearestList WHERE NLCOID=" & COID & "; DELETE FROM NearestListDate WHERE NDCOID=" & COID & "; DELETE FROM NearestTemplate WHERE NTCOID=" & COID & "; DELETE FROM Company WHERE COID=" & COID & ";" &
            "INSERT INTO Company (COID, CO_Password, CO_NearestCount, CO_NearestList) VALUES (" & COID & ", '" & Password & "', 0, " & Limit & ");")
    End Sub

    ''' <summary>
    ''' Runs a job as the form runs it, closing every MsgBox it shows; gives each box's title and
    ''' text. DuringJob, when given, runs once from inside the job's first message loop.
    ''' </summary>
    Public Shared Function Run(ByVal Job As Action, Optional ByVal DuringJob As Action = Nothing) As List(Of String)
        Dim Boxes As New List(Of String)
        Global.NearestImporter.My.MyProject.Forms.Form1.Timer1.Enabled = False
        Dim Closer As New Timer With {.Interval = 5}
        AddHandler Closer.Tick, Sub()
                                    If DuringJob IsNot Nothing Then
                                        Dim Once As Action = DuringJob
                                        DuringJob = Nothing
                                        Once()
                                    End If
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If TypeOf Box Is Form1 Then Continue For
                                        Boxes.Add(Box.Text & ": " & String.Join(" ", Box.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(F) F.FieldType Is GetType(String)).Select(Function(F) CStr(F.GetValue(Box)))))
                                        Box.Close()
                                    Next
                                End Sub
        Closer.Start()
        Try
            Job()
        Finally
            Closer.Stop()
            Closer.Dispose()
        End Try
        Return Boxes
    End Function

End Class
