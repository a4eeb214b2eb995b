' Stand-in for SQL Server, which can't be had here: a small TDS listener on 127.0.0.1 (port 1433,
' or the first argument) speaking the part of TDS that Mono's SqlClient uses with NearestImporter:
' PRELOGIN without encryption, LOGIN7 (any login), SQL batches, and the transaction requests of
' BeginTransaction, Commit and Rollback. Each batch goes to POSTMANAGER in PostgreSQL (connection
' string from POSTMANAGER_PG), with T-SQL's [Name] quoting read as a plain name; result rows, row
' counts and errors go back as TDS tokens.
Imports Npgsql

Module Program

    Sub Main(ByVal Args() As String)
        Dim Port As Integer = If(Args.Length > 0, CInt(Args(0)), 1433)
        Dim Listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening on port " & Port)
        Do
            Dim Client As System.Net.Sockets.TcpClient = Listener.AcceptTcpClient()
            Dim Worker As New System.Threading.Thread(Sub() Serve(Client)) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Sub

    Private Function ConnectionString() As String
        Dim Text As String = Environment.GetEnvironmentVariable("POSTMANAGER_PG")
        If String.IsNullOrEmpty(Text) Then Text = "Host=localhost;Port=5433;Username=postgres;Database=POSTMANAGER"
        Return Text
    End Function

    ''' <summary>
    ''' One client connection: one PostgreSQL connection, and its open transaction if any.
    ''' </summary>
    Private Sub Serve(ByVal Client As System.Net.Sockets.TcpClient)
        Dim Transaction As NpgsqlTransaction = Nothing
        Dim Descriptor As Long = 0
        Try
            Using Stream As System.Net.Sockets.NetworkStream = Client.GetStream(), Db As New NpgsqlConnection(ConnectionString())
                Db.Open()
                Do
                    Dim Type As Byte
                    Dim Payload() As Byte = Tds.ReadMessage(Stream, Type)
                    If Payload Is Nothing Then Exit Do
                    Dim Reply As New Tds.Writer
                    Select Case Type
                        Case Tds.PreLogin
                            Reply.PreLoginResponse()
                        Case Tds.Login7
                            Reply.LoginAck()
                        Case Tds.SqlBatch
                            Dim Text As String = System.Text.Encoding.Unicode.GetString(Payload, Tds.HeadersLength(Payload), Payload.Length - Tds.HeadersLength(Payload))
                            RunBatch(Db, Transaction, PlainNames(Text), Reply)
                        Case Tds.TransactionManager
                            Dim Request As UInt16 = BitConverter.ToUInt16(Payload, Tds.HeadersLength(Payload))
                            Select Case Request
                                Case 5
                                    Transaction = Db.BeginTransaction()
                                    Descriptor += 1
                                    Reply.TransactionChange(8, Descriptor)
                                Case 7, 8
                                    If Transaction IsNot Nothing Then
                                        If Request = 7 Then Transaction.Commit() Else Transaction.Rollback()
                                        Transaction.Dispose()
                                        Transaction = Nothing
                                    End If
                                    Reply.TransactionChange(If(Request = 7, 9, 10), Descriptor)
                            End Select
                            Reply.Done(0, 0, 0)
                        Case Tds.Attention
                            Reply.Done(&H20, 0, 0)
                    End Select
                    Reply.Send(Stream)
                Loop
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' T-SQL's [Name] quoting read as a plain name: brackets outside string literals are dropped.
    ''' </summary>
    Private Function PlainNames(ByVal Text As String) As String
        Dim Result As New System.Text.StringBuilder
        Dim InLiteral As Boolean = False
        For Each Character As Char In Text
            If Character = "'"c Then InLiteral = Not InLiteral
            If InLiteral OrElse (Character <> "["c AndAlso Character <> "]"c) Then Result.Append(Character)
        Next
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' Runs a batch: each result set as column metadata and rows, then a DONE with the count;
    ''' a failure as an ERROR token.
    ''' </summary>
    Private Sub RunBatch(ByVal Db As NpgsqlConnection, ByVal Transaction As NpgsqlTransaction, ByVal Text As String, ByVal Reply As Tds.Writer)
        Try
            Using Command As New NpgsqlCommand(Text, Db, Transaction)
                Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                    Do
                        If Reader.FieldCount > 0 Then
                            Reply.Columns(Reader)
                            Dim Rows As Long = 0
                            While Reader.Read()
                                Reply.Row(Reader)
                                Rows += 1
                            End While
                            Reply.Done(&H10 Or &H1, &HC1, Rows)
                        End If
                    Loop While Reader.NextResult()
                    Reply.Done(&H10, &HC5, Math.Max(0, Reader.RecordsAffected))
                End Using
            End Using
        Catch ex As NpgsqlException
            Reply.ErrorMessage(ex.Message)
            Reply.Done(&H2, 0, 0)
        End Try
    End Sub

End Module
