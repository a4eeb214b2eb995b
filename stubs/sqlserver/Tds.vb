' The TDS framing and tokens that the SQL Server stand-in reads and writes.
Module Tds

    Public Const SqlBatch As Byte = 1
    Public Const Attention As Byte = 6
    Public Const TransactionManager As Byte = 14
    Public Const Login7 As Byte = 16
    Public Const PreLogin As Byte = 18
    Const Reply As Byte = 4
    Const PacketSize As Integer = 4096

    ''' <summary>
    ''' Reads the packets of one message up to the one marked end of message; Nothing once the
    ''' client has gone.
    ''' </summary>
    Public Function ReadMessage(ByVal Stream As IO.Stream, ByRef Type As Byte) As Byte()
        Dim Message As New IO.MemoryStream
        Do
            Dim Header(7) As Byte
            If Not ReadFully(Stream, Header) Then Return Nothing
            Type = Header(0)
            Dim Body((Header(2) * 256 + Header(3)) - 9) As Byte
            If Not ReadFully(Stream, Body) Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And 1) = 1 Then Return Message.ToArray()
        Loop
    End Function

    Private Function ReadFully(ByVal Stream As IO.Stream, ByVal Buffer() As Byte) As Boolean
        Dim Done As Integer = 0
        While Done < Buffer.Length
            Dim Count As Integer = Stream.Read(Buffer, Done, Buffer.Length - Done)
            If Count = 0 Then Return False
            Done += Count
        End While
        Return True
    End Function

    ''' <summary>
    ''' The length of the ALL_HEADERS block that opens a batch or a transaction request.
    ''' </summary>
    Public Function HeadersLength(ByVal Payload() As Byte) As Integer
        Return CInt(BitConverter.ToUInt32(Payload, 0))
    End Function

    ''' <summary>
    ''' One reply: tokens gathered, then sent as packets of at most PacketSize bytes.
    ''' </summary>
    Public Class Writer

        Private Data As New IO.MemoryStream
        Private Kinds As New List(Of Byte)

        Private Sub Bytes(ByVal ParamArray Values() As Byte)
            Data.Write(Values, 0, Values.Length)
        End Sub

        Private Sub UShort16(ByVal Value As Integer)
            Bytes(CByte(Value And &HFF), CByte((Value >> 8) And &HFF))
        End Sub

        Private Sub Int32(ByVal Value As Integer)
            Bytes(BitConverter.GetBytes(Value))
        End Sub

        Private Sub Int64(ByVal Value As Long)
            Bytes(BitConverter.GetBytes(Value))
        End Sub

        Private Sub Unicode(ByVal Text As String)
            Bytes(System.Text.Encoding.Unicode.GetBytes(Text))
        End Sub

        ''' <summary>
        ''' A B_VARCHAR: a length in characters in one byte, then UCS-2.
        ''' </summary>
        Private Sub ShortText(ByVal Text As String)
            Bytes(CByte(Text.Length))
            Unicode(Text)
        End Sub

        ''' <summary>
        ''' A token of a length given in two bytes before its body.
        ''' </summary>
        Private Sub Token(ByVal Kind As Byte, ByVal Body As Action)
            Dim Outer As IO.MemoryStream = Data
            Data = New IO.MemoryStream
            Body()
            Dim Inner() As Byte = Data.ToArray()
            Data = Outer
            Bytes(Kind)
            UShort16(Inner.Length)
            Bytes(Inner)
        End Sub

        Public Sub PreLoginResponse()
            ' Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, each an
            ' offset and length, then their data.
            Dim Options()() As Byte = {New Byte() {15, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
            Dim Offset As Integer = Options.Length * 5 + 1
            For I As Integer = 0 To Options.Length - 1
                Bytes(CByte(I), CByte(Offset >> 8), CByte(Offset And &HFF), 0, CByte(Options(I).Length))
                Offset += Options(I).Length
            Next
            Bytes(&HFF)
            For Each Option1 As Byte() In Options
                Bytes(Option1)
            Next
        End Sub

        Public Sub LoginAck()
            ' The ENVCHANGE always names POSTMANAGER as the database. The stub reads nothing of
            ' the LOGIN7 packet, while SQL Server reports the database the login asked for.
            EnvironmentChange(1, "POSTMANAGER", "master")
            Token(&HE3, Sub()
                            Bytes(7, 5, &H9, &H4, &HD0, 0, &H34, 0)
                        End Sub)
            EnvironmentChange(4, CStr(PacketSize), CStr(PacketSize))
            Token(&HAD, Sub()
                            ' The LOGINACK always claims TDS 7.4, whatever the client requested.
                            ' SQL Server answers with the version it settles on with the client.
                            Bytes(1, &H74, 0, 0, 4)
                            ShortText("POSTMANAGER")
                            Bytes(15, 0, 0, 0)
                        End Sub)
            Done(0, 0, 0)
        End Sub

        Private Sub EnvironmentChange(ByVal Kind As Byte, ByVal NewValue As String, ByVal OldValue As String)
            Token(&HE3, Sub()
                            Bytes(Kind)
                            ShortText(NewValue)
                            ShortText(OldValue)
                        End Sub)
        End Sub

        ''' <summary>
        ''' Begin (8), commit (9) or rollback (10) of the transaction with this descriptor.
        ''' </summary>
        Public Sub TransactionChange(ByVal Kind As Byte, ByVal Descriptor As Long)
            Token(&HE3, Sub()
                            Bytes(Kind)
                            If Kind <> 8 Then Bytes(0)
                            Bytes(8)
                            Int64(Descriptor)
                            If Kind = 8 Then Bytes(0)
                        End Sub)
        End Sub

        Public Sub Done(ByVal Status As Integer, ByVal Command As Integer, ByVal Count As Long)
            Bytes(&HFD)
            UShort16(Status)
            UShort16(Command)
            Int64(Count)
        End Sub

        Public Sub ErrorMessage(ByVal Message As String)
            Token(&HAA, Sub()
                            Int32(50000)
                            Bytes(1, 16)
                            UShort16(Message.Length)
                            Unicode(Message)
                            ShortText("")
                            ShortText("")
                            Int32(1)
                        End Sub)
        End Sub

        ''' <summary>
        ''' COLMETADATA: integers as INTN, reals as FLTN, booleans as BITN, dates as DATETIMN,
        ''' all else as NVARCHAR(4000).
        ''' </summary>
        Public Sub Columns(ByVal Reader As System.Data.Common.DbDataReader)
            Kinds.Clear()
            Bytes(&H81)
            UShort16(Reader.FieldCount)
            For I As Integer = 0 To Reader.FieldCount - 1
                Int32(0)
                UShort16(1)
                Dim Kind As Type = Reader.GetFieldType(I)
                ' Every integer width goes out as an 8-byte INTN and decimals as FLTN floats,
                ' unlike SQL Server, which keeps the column's own integer size and sends DECIMALN.
                If Kind Is GetType(Short) OrElse Kind Is GetType(Integer) OrElse Kind Is GetType(Long) Then
                    Kinds.Add(&H26)
                    Bytes(&H26, 8)
                ElseIf Kind Is GetType(Double) OrElse Kind Is GetType(Single) OrElse Kind Is GetType(Decimal) Then
                    Kinds.Add(&H6D)
                    Bytes(&H6D, 8)
                ElseIf Kind Is GetType(Boolean) Then
                    Kinds.Add(&H68)
                    Bytes(&H68, 1)
                ElseIf Kind Is GetType(DateTime) Then
                    Kinds.Add(&H6F)
                    Bytes(&H6F, 8)
                Else
                    Kinds.Add(&HE7)
                    Bytes(&HE7)
                    UShort16(8000)
                    Bytes(&H9, &H4, &HD0, 0, &H34)
                End If
                ShortText(Reader.GetName(I))
            Next
        End Sub

        Public Sub Row(ByVal Reader As System.Data.Common.DbDataReader)
            Bytes(&HD1)
            For I As Integer = 0 To Kinds.Count - 1
                Dim Value As Object = Reader.GetValue(I)
                If TypeOf Value Is DBNull Then
                    If Kinds(I) = &HE7 Then UShort16(&HFFFF) Else Bytes(0)
                    Continue For
                End If
                Select Case Kinds(I)
                    Case &H26
                        Bytes(8)
                        Int64(Convert.ToInt64(Value))
                    Case &H6D
                        Bytes(8)
                        Bytes(BitConverter.GetBytes(Convert.ToDouble(Value)))
                    Case &H68
                        Bytes(1, CByte(If(CBool(Value), 1, 0)))
                    Case &H6F
                        Dim Moment As DateTime = CDate(Value)
                        Bytes(8)
                        Int32(CInt((Moment.Date - New DateTime(1900, 1, 1)).TotalDays))
                        Int32(CInt(Math.Round(Moment.TimeOfDay.TotalMilliseconds * 0.3)))
                    Case Else
                        Dim Text As String = Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
                        ' The stub cuts text to 4000 characters, while SQL Server returns a longer
                        ' value whole as nvarchar(max).
                        If Text.Length > 4000 Then Text = Text.Substring(0, 4000)
                        UShort16(Text.Length * 2)
                        Unicode(Text)
                End Select
            Next
        End Sub

        Public Sub Send(ByVal Stream As IO.Stream)
            Dim Message() As Byte = Data.ToArray()
            Dim Offset As Integer = 0
            Dim Number As Byte = 1
            Do
                Dim Size As Integer = Math.Min(PacketSize - 8, Message.Length - Offset)
                Dim Last As Boolean = Offset + Size >= Message.Length
                Dim Packet(Size + 7) As Byte
                Packet(0) = Reply
                Packet(1) = CByte(If(Last, 1, 0))
                Packet(2) = CByte((Size + 8) >> 8)
                Packet(3) = CByte((Size + 8) And &HFF)
                Packet(6) = Number
                Array.Copy(Message, Offset, Packet, 8, Size)
                Stream.Write(Packet, 0, Packet.Length)
                Offset += Size
                Number = CByte((Number + 1) Mod 256)
                If Last Then Exit Do
            Loop
        End Sub

    End Class

End Module
