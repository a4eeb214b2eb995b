' Weekly CleanUp: Form1's Button7 purges POSTMANAGER rows older than six months through SqlClient.
Public Class WeeklyCleanUpTest

    <Fact>
    Public Sub PurgesOldRowsAndRecounts()
        Jobs.NewCompany(801, "pw")
        ' Each table gets one row older than six months and one newer row, and list 1 has two
        ' NearestList rows, so the purge has to follow the list ID from NearestListDate into
        ' NearestList.
        Jobs.Sql("UPDATE Company SET CO_NearestCount=3 WHERE COID=801;" &
                 "INSERT INTO NearestTemplate (NTCOID, NTTemplateID, NTDate) VALUES (801, 1, now() - interval '8 months'), (801, 2, now() - interval '2 months');" &
                 "INSERT INTO NearestListDate (NDCOID, NDListID, NDDate) VALUES (801, 1, now() - interval '7 months'), (801, 2, now() - interval '1 month');" &
                 "INSERT INTO NearestList (NLCOID, NLListID, NLYourID, NLPostCode) VALUES (801, 1, 1, 'M1 1AE'), (801, 1, 2, 'B1 1BB'), (801, 2, 1, 'G1 1XQ');")
        ' Uses the project's default Form1 instance, the same one the application shows.
        Dim Form As Form1 = Global.NearestImporter.My.MyProject.Forms.Form1
        Dim Boxes As List(Of String) = Jobs.Run(Sub()
                                                    Form.Show()
                                                    Form.Button7.PerformClick()
                                                End Sub)
        ' A successful purge shows no message boxes.
        Assert.Empty(Boxes)
        Assert.Equal("2", Jobs.Sql("SELECT string_agg(NTTemplateID::text, ',') FROM NearestTemplate WHERE NTCOID=801"))
        Assert.Equal("2", Jobs.Sql("SELECT string_agg(NDListID::text, ',') FROM NearestListDate WHERE NDCOID=801"))
        Assert.Equal("2", Jobs.Sql("SELECT string_agg(NLListID::text, ',') FROM NearestList WHERE NLCOID=801"))
        ' The seeded count of 3 must be recomputed to 1 from the rows left after the purge.
        Assert.Equal("1", Jobs.Sql("SELECT CO_NearestCount FROM Company WHERE COID=801"))
    End Sub

    <Fact>
    Public Sub FailingStatementIsReportedAndRolledBack()
        Jobs.NewCompany(802, "pw")
        ' The first statement is valid and the second fails, so the test checks that the whole
        ' batch is rolled back rather than partly applied.
        Dim Boxes As List(Of String) = Jobs.Run(Sub() ExecuteSQL_MS("UPDATE [Company] SET CO_NearestCount=5 WHERE COID=802; UPDATE NoSuchTable SET x=1;", MS_DBConnectionString_POSTMANAGER))
        ' The lower-case table name is what the test expects to find in the reported error text.
        Assert.Contains(Boxes, Function(Box) Box.Contains("Error SQL Message = ") AndAlso Box.Contains("nosuchtable"))
        Assert.Equal("0", Jobs.Sql("SELECT CO_NearestCount FROM Company WHERE COID=802"))
        ' Ignoring primary key violations does not hide other errors.
        Boxes = Jobs.Run(Sub() ExecuteSQL_MS("UPDATE NoSuchTable SET x=1;", MS_DBConnectionString_POSTMANAGER, 0, 0, 1))
        ' The missing-table error must still be shown when that option is passed.
        Assert.Contains(Boxes, Function(Box) Box.Contains("nosuchtable"))
    End Sub

End Class
