''' <summary>
''' Runs spreadsheet operations through ExcelFunctions, started either by buttons or by a switch on
''' the command line that is read on the first Timer1 tick, and purges list data older than six
''' months. Each button handler makes a new ExcelFunctions, makes one call and drops it, so this
''' form keeps no instance between presses. The timer path runs the operation named by the first
''' word of the command line and then ends the process; an unknown word instead shows a message and
''' enlarges the form. Button8 only sets the shared StopFlg.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim oExcel As New ExcelFunctions
        oExcel.ImportTemplate()
        oExcel = Nothing
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim oExcel As New ExcelFunctions
        oExcel.GetCurrentStatus()
        oExcel = Nothing
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim oExcel As New ExcelFunctions
        oExcel.UploadList()
        oExcel = Nothing
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim oExcel As New ExcelFunctions
        oExcel.ReadDataToSheet()
        oExcel = Nothing

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim oExcel As New ExcelFunctions
        oExcel.ClearList()
        oExcel = Nothing
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim LSQL As String

        '//delete any nearest Template data
        LSQL = "delete FROM NearestTemplate where NTDate<" & QueryDate(DateAdd(DateInterval.Month, -6, Now)) & ";"
        ' The cutoff is six months before now, so a run on the 20th of month 8 removes rows dated
        ' before the 20th of month 2.
        ExecuteSQL_MS(LSQL, MS_DBConnectionString_POSTMANAGER)

        '//Delete Any Old List
        LSQL = "SELECT * FROM NearestListDate where NDDate<" & QueryDate(DateAdd(DateInterval.Month, -6, Now)) & ";"
        ' This connection stays open for the reader while ExecuteSQL_MS runs each delete on its
        ' own connection.
        Dim Conn As New SqlClient.SqlConnection(MS_DBConnectionString_POSTMANAGER)
        Conn.Open()
        Dim cmd As New SqlClient.SqlCommand(LSQL, Conn)
        ' Zero removes the time limit on this select.
        cmd.CommandTimeout = 0
        Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
        Dim oNearestService As New zNearestWebService
        While reader.Read
            LSQL = "delete FROM NearestList where NLCOID=" & reader("NDCOID") & " and NLListID=" & reader("NDListID") & ";"
            ExecuteSQL_MS(LSQL, MS_DBConnectionString_POSTMANAGER)
            ' Customer totals are updated once per old list header, after that list's NearestList
            ' rows are deleted.
            oNearestService.UpdateCustomerTotals(reader.Item("NDCOID"))
        End While
        oNearestService = Nothing
        reader.Close()
        Conn.Close()

        ' Headers are deleted only after the loop because the loop reads them to find which
        ' NearestList rows to remove; deleting them first would leave those rows behind.
        LSQL = "delete FROM NearestListDate where NDDate<" & QueryDate(DateAdd(DateInterval.Month, -6, Now)) & ";"
        ExecuteSQL_MS(LSQL, MS_DBConnectionString_POSTMANAGER)

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim oExcel As New ExcelFunctions
        oExcel.TextMap()
        oExcel = Nothing
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        StopFlg = True

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Height = 90
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes this handler run once.
        Timer1.Enabled = False
        Dim sParams As String = Command()

        ' Only the first space-separated word is used, so "\GETSTATUS extra" still selects
        ' GetCurrentStatus; an empty command line gives a single empty word, which falls to Case
        ' Else.
        Dim st() As String = Split(sParams, " ")

        Dim oExcel As ExcelFunctions
        Dim sEscape As String = ""
        Dim bDoEnd As Boolean = False

        sEscape = st(0)
        Application.DoEvents()

        oExcel = New ExcelFunctions

        Select Case sEscape
            Case "\CLEARLIST"
                UpdateStatus("Nearest Uploader:Clearing list on Server", "Please wait...")
                bDoEnd = True
                oExcel.ClearList()

            Case "\GETSTATUS"
                UpdateStatus("Nearest Uploader:Downloading status", "Please wait...")

                bDoEnd = True
                oExcel.GetCurrentStatus()

            Case "\UPLOADDATA"
                ' Button8 is shown only for uploads, so StopFlg can be set from the form while
                ' that run is in progress.
                Button8.Visible = True
                UpdateStatus("Nearest Uploader:Uploading data", "Please wait...")

                bDoEnd = True
                oExcel.UploadList()

            Case "\UPLOADTEMPLATE"
                UpdateStatus("Nearest Uploader:Uploading Template", "Please wait...")

                bDoEnd = True
                oExcel.ImportTemplate()

            Case "\READTOSHEET"
                UpdateStatus("Nearest Uploader:Read to sheet", "Please wait...")

                bDoEnd = True
                oExcel.ReadDataToSheet()

            Case "\TEST"
                UpdateStatus("Nearest Uploader:Calling nearest function", "Please wait...")

                bDoEnd = True
                oExcel.TextMap()

            Case Else

                UpdateStatus("Nearest Uploader:TEST MODE", "Test mode")
                MsgBox("Dont understand:" & sEscape & " this should only be called from our upload template", MsgBoxStyle.SystemModal)


        End Select

        oExcel = Nothing

        ' End stops the whole process right after a recognized switch finishes, so the form is
        ' never left open.
        If bDoEnd Then

            End
        Else
            Me.Height = 339
        End If

    End Sub
End Class
