' Stand-in for the MELNEZO access-control server, which commands door controllers and can't be had
' here. It speaks the protocol as the plug-in's client (src/Plugin/MELNEZO_Client.vb) reads and
' writes it: frames of byte 33, Int32 length, AES-128-CBC cipher text and byte 10; the login on the
' event port; tables on the large-data port; the status answer; door and output commands; and the
' server messages that Execute builds from typed lines. Its tables come from data.xml.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Threading

Public Class Server

    ' The login is encrypted with an all-zero key; the IV is the protocol's.
    Private Shared ReadOnly PredefinedKey As Byte() = New Byte(15) {}
    Private Shared ReadOnly IV As Byte() = {&H58, &H36, &HDE, &H41, &H8, &H2D, &H13, &H8, &H43, &H17, &HC8, &H90, &H4E, &HA, &H64, &H6E}

    ' Table numbers of the [20, n] request.
    Private Shared ReadOnly TableNames As New Dictionary(Of Byte, String) From {
        {2, "Controllers"}, {3, "Departments"}, {4, "Doors"}, {5, "FI"}, {6, "FO"}, {8, "Operators"}, {11, "Readers"}, {17, "Users"}}

    Private Const HelpText As String =
        "event CODE CONTROLLER [DOOR USER CARD READER FI FO]  hardware event, time now" & vbLf &
        "controller N online|offline                         door controller online or offline" & vbLf &
        "portal N offline                                    portal offline" & vbLf &
        "status                                              portals, controllers and doors status answer" & vbLf &
        "hardware start|stop                                 hardware communication started or stopped" & vbLf &
        "changed controller|door|reader N [NAME]             configuration changed (renamed when NAME is given)" & vbLf &
        "user add N CARD NAME | user change N NAME | user remove N" & vbLf &
        "operator NAME COLUMN=VALUE...                       operator changed (Dozvoli=8,… lists allowed indexes)" & vbLf &
        "quit"

    Private ReadOnly _data As New DataSet
    Private ReadOnly _output As TextWriter
    Private ReadOnly _sessions As New List(Of Session)
    Private _eventListener As TcpListener
    Private _largeDataListener As TcpListener
    Private _running As Boolean

    Public Sub New(dataFile As String, output As TextWriter)
        _data.ReadXml(dataFile, XmlReadMode.ReadSchema)
        _output = TextWriter.Synchronized(output)
    End Sub

    ''' <summary>The event port; Start(0) takes a free one.</summary>
    Public ReadOnly Property Port As Integer
        Get
            Return CType(_eventListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property LargeDataPort As Integer
        Get
            Return CType(_largeDataListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start(eventPort As Integer)
        _eventListener = NewListener(eventPort)
        _largeDataListener = NewListener(0)
        _running = True
        StartThread(AddressOf AcceptEvents)
        StartThread(AddressOf AcceptLargeData)
        StartThread(AddressOf KeepAlive)
        Write("MELNEZO server stand-in on 127.0.0.1:{0}, large data on port {1}", Port, LargeDataPort)
    End Sub

    ''' <summary>Closes the listeners and every session without a word to the clients.</summary>
    Public Sub [Stop]()
        _running = False
        _eventListener.Stop()
        _largeDataListener.Stop()
        For Each session In Sessions()
            session.Close()
        Next
    End Sub

    Private Shared Function NewListener(port As Integer) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Return listener
    End Function

    Private Shared Sub StartThread(work As ThreadStart)
        Dim thread As New Thread(work) With {.IsBackground = True}
        thread.Start()
    End Sub

    Private Sub Write(format As String, ParamArray args As Object())
        _output.WriteLine(format, args)
    End Sub

    Private Function Sessions() As Session()
        SyncLock _sessions
            Return _sessions.ToArray()
        End SyncLock
    End Function

    Private Function Table(name As String) As DataTable
        Return _data.Tables(name)
    End Function

#Region "Connections"

    Private Sub AcceptEvents()
        While _running
            Try
                Dim session As New Session(_eventListener.AcceptTcpClient())
                SyncLock _sessions
                    _sessions.Add(session)
                End SyncLock
                StartThread(Sub() Serve(session))
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                Return
            End Try
        End While
    End Sub

    ''' <summary>A large-data connection belongs to the oldest logged-in session that has none yet.</summary>
    Private Sub AcceptLargeData()
        While _running
            Try
                Dim client = _largeDataListener.AcceptTcpClient()
                Dim session = Sessions().FirstOrDefault(Function(s) s.OperatorName IsNot Nothing AndAlso s.LargeData Is Nothing)
                If session Is Nothing Then
                    client.Close()
                Else
                    session.LargeData = client
                End If
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                Return
            End Try
        End While
    End Sub

    ''' <summary>A frame every 10 s keeps the client's 30 s silence limit from being reached.</summary>
    Private Sub KeepAlive()
        While _running
            Thread.Sleep(10000)
            For Each session In Sessions().Where(Function(s) s.OperatorName IsNot Nothing)
                Send(session, session.Events, New Byte() {0, 0})
            Next
        End While
    End Sub

    Private Sub Serve(session As Session)
        Try
            Dim stream = session.Events.GetStream()
            While _running AndAlso Not session.Closed
                Dim message = ReadFrame(stream, session.Key)
                If message Is Nothing Then Exit While
                Handle(session, message)
            End While
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
        session.Close()
        SyncLock _sessions
            _sessions.Remove(session)
        End SyncLock
    End Sub

    Private Sub Handle(session As Session, message As Byte())
        Select Case message(0)
            Case 0
                If message(1) = 28 Then
                    Login(session, message)
                ElseIf message(1) = 56 Then
                    Write("logout {0}", session.OperatorName)
                    session.Close()
                End If
            Case 20
                SendTable(session, message(1))
            Case 1
                If message(1) = 59 Then Send(session, session.Events, StatusAnswer())
            Case 3
                Write("door {0} command {1}", BitConverter.ToInt32(message, 2), message(1))
            Case 6
                Write("output {0} command {1}", BitConverter.ToInt32(message, 2), message(1))
        End Select
    End Sub

    ''' <summary>
    ''' [0, 28, user, password, computer (each a length byte and UTF-8), version, Int32]. Answers
    ''' [0, 10, session key, large-data port] to a known operator and password, else [0, 12].
    ''' </summary>
    Private Sub Login(session As Session, message As Byte())
        Dim index = 2
        Dim user = ReadText(message, index)
        Dim password = ReadText(message, index)
        Dim computer = ReadText(message, index)
        Dim known = Table("Operators").Rows.Cast(Of DataRow)().Any(Function(r) r("Name").ToString() = user AndAlso r("Password").ToString() = password)
        If Not known Then
            Write("login refused for {0} from {1}", user, computer)
            Send(session, session.Events, New Byte() {0, 12})
            session.Close()
            Return
        End If
        Dim key(15) As Byte
        Using random = RandomNumberGenerator.Create()
            random.GetBytes(key)
        End Using
        Dim answer As New List(Of Byte) From {0, 10}
        answer.AddRange(key)
        answer.AddRange(BitConverter.GetBytes(LargeDataPort))
        Send(session, session.Events, answer.ToArray())
        session.Key = key
        session.OperatorName = user
        Write("login {0} from {1}", user, computer)
    End Sub

    Private Shared Function ReadText(message As Byte(), ByRef index As Integer) As String
        Dim length = message(index)
        Dim value = System.Text.Encoding.UTF8.GetString(message, index + 1, length)
        index += length + 1
        Return value
    End Function

    ''' <summary>[20, n, Int32 L, L + 1 bytes of GZip(BinaryFormatter(table))] on the large-data port.</summary>
    Private Sub SendTable(session As Session, number As Byte)
        Dim name As String = Nothing
        If Not TableNames.TryGetValue(number, name) Then Return
        Dim waited = 0
        While session.LargeData Is Nothing AndAlso waited < 10000
            Thread.Sleep(10)
            waited += 10
        End While
        If session.LargeData Is Nothing Then Return
        Dim data = Compress(Table(name).Copy())
        Dim message As New List(Of Byte) From {20, number}
        message.AddRange(BitConverter.GetBytes(data.Length - 1))
        message.AddRange(data)
        Send(session, session.LargeData, message.ToArray())
    End Sub

#End Region

#Region "Frames"

    Private Shared Function Crypt(data As Byte(), key As Byte(), encrypt As Boolean) As Byte()
        Using aes As New RijndaelManaged With {.Mode = CipherMode.CBC, .KeySize = 128, .BlockSize = 128, .Padding = PaddingMode.Zeros}
            Using transform = If(encrypt, aes.CreateEncryptor(key, IV), aes.CreateDecryptor(key, IV))
                Return transform.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Using
    End Function

    ''' <summary>The plain text ends with the current second and zeros up to a multiple of 16.</summary>
    Private Sub Send(session As Session, client As TcpClient, message As Byte())
        Dim plain As New List(Of Byte)(message)
        plain.Add(CByte(DateTime.Now.Second))
        While plain.Count Mod 16 <> 0
            plain.Add(0)
        End While
        Dim cipher = Crypt(plain.ToArray(), session.Key, True)
        Dim frame As New List(Of Byte) From {33}
        frame.AddRange(BitConverter.GetBytes(cipher.Length))
        frame.AddRange(cipher)
        frame.Add(10)
        Try
            SyncLock session
                client.GetStream().Write(frame.ToArray(), 0, frame.Count)
            End SyncLock
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            session.Close()
        End Try
    End Sub

    ''' <summary>The next frame's plain text, or Nothing when the connection ends.</summary>
    Private Shared Function ReadFrame(stream As NetworkStream, key As Byte()) As Byte()
        Do
            Dim first = stream.ReadByte()
            If first = -1 Then Return Nothing
            If first <> 33 Then Continue Do
            Dim length = BitConverter.ToInt32(ReadBytes(stream, 4), 0)
            Dim cipher = ReadBytes(stream, length)
            If stream.ReadByte() = 10 AndAlso length > 0 AndAlso length Mod 16 = 0 Then Return Crypt(cipher, key, False)
        Loop
    End Function

    Private Shared Function ReadBytes(stream As NetworkStream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done = 0
        While done < count
            Dim read = stream.Read(buffer, done, count - done)
            If read = 0 Then Throw New IOException("connection closed")
            done += read
        End While
        Return buffer
    End Function

    Private Shared Function Compress(graph As Object) As Byte()
        Using compressed As New MemoryStream()
            Using zip As New GZipStream(compressed, CompressionMode.Compress)
                Call New BinaryFormatter().Serialize(zip, graph)
            End Using
            Return compressed.ToArray()
        End Using
    End Function

#End Region

#Region "Server messages"

    ''' <summary>Sends a typed command's message to every logged-in client.</summary>
    Public Sub Execute(line As String)
        Dim words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        Try
            Dim message = BuildMessage(words)
            If message Is Nothing Then Return
            Dim clients = Sessions().Where(Function(s) s.OperatorName IsNot Nothing).ToArray()
            For Each session In clients
                Send(session, session.Events, message)
            Next
            Write("sent {0} to {1} client(s)", words(0), clients.Length)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is InvalidCastException
            Write("{0}: {1} (type help)", words(0), ex.Message)
        End Try
    End Sub

    Private Function BuildMessage(words As String()) As Byte()
        Select Case words(0).ToLowerInvariant()
            Case "help"
                Write(HelpText)
            Case "event"
                Return HardwareEvent(words.Skip(1).Select(Function(w) Integer.Parse(w)).ToArray())
            Case "controller"
                Dim redBr = Integer.Parse(words(1))
                Dim online = words(2).Equals("online", StringComparison.OrdinalIgnoreCase)
                Find("Controllers", redBr)("Online") = online
                Return Join(New Byte() {2, If(online, 30, 31)}, BitConverter.GetBytes(redBr))
            Case "portal"
                Return Join(New Byte() {1, 33}, BitConverter.GetBytes(Integer.Parse(words(1))))
            Case "status"
                Return StatusAnswer()
            Case "hardware"
                Return New Byte() {253, If(words(1).Equals("start", StringComparison.OrdinalIgnoreCase), 85, 86)}
            Case "changed"
                Dim kind = Array.IndexOf(New String() {"controller", "door", "reader"}, words(1).ToLowerInvariant())
                If kind < 0 Then Throw New ArgumentException("controller, door or reader")
                Dim row = Find(New String() {"Controllers", "Doors", "Readers"}(kind), Integer.Parse(words(2)))
                If words.Length > 3 Then row("Name") = String.Join(" ", words.Skip(3))
                Return RowMessage(CByte(kind + 2), 2, row)
            Case "user"
                Return UserMessage(words)
            Case "operator"
                Return OperatorMessage(words)
            Case Else
                Write("unknown command {0} (type help)", words(0))
        End Select
        Return Nothing
    End Function

    Private Function Find(tableName As String, redBr As Integer) As DataRow
        Dim row = Table(tableName).Rows.Find(redBr)
        If row Is Nothing Then Throw New ArgumentException(String.Format("no {0} row {1}", tableName, redBr))
        Return row
    End Function

    Private Shared Function Join(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(p) p).ToArray()
    End Function

    ''' <summary>
    ''' [255, time (year - 2000, month, day, hour, minute, second), controller, user, code, door,
    ''' card, reader, FI, FO, 4 bytes, controller time, portal].
    ''' </summary>
    Private Function HardwareEvent(values As Integer()) As Byte()
        Array.Resize(values, 8)
        Dim now = DateTime.Now
        Dim time = New Byte() {CByte(now.Year - 2000), CByte(now.Month), CByte(now.Day), CByte(now.Hour), CByte(now.Minute), CByte(now.Second)}
        Dim controller = Table("Controllers").Rows.Find(values(1))
        Dim portal = If(controller Is Nothing, 0, CInt(controller("Portal")))
        Return Join(New Byte() {255}, time, BitConverter.GetBytes(values(1)), BitConverter.GetBytes(values(3)), New Byte() {CByte(values(0))},
                    BitConverter.GetBytes(values(2)), BitConverter.GetBytes(CUInt(values(4))), BitConverter.GetBytes(values(5)),
                    BitConverter.GetBytes(values(6)), BitConverter.GetBytes(values(7)), New Byte(3) {}, time, BitConverter.GetBytes(portal))
    End Function

    ''' <summary>
    ''' [1, 34, portals (Int32 count, then Int32 portal and status 32 each), controllers (Int32
    ''' count, then RedBr and 30 online or 31 offline each), doors (Int32 count, then RedBr, state,
    ''' mode and alarm each)].
    ''' </summary>
    Private Function StatusAnswer() As Byte()
        Dim message As New List(Of Byte) From {1, 34}
        Dim controllers = Table("Controllers").Rows.Cast(Of DataRow)().ToArray()
        Dim portals = controllers.Select(Function(r) CInt(r("Portal"))).Distinct().ToArray()
        message.AddRange(BitConverter.GetBytes(portals.Length))
        For Each portal In portals
            message.AddRange(BitConverter.GetBytes(portal))
            message.Add(32)
        Next
        message.AddRange(BitConverter.GetBytes(controllers.Length))
        For Each row In controllers
            message.AddRange(BitConverter.GetBytes(CInt(row("RedBr"))))
            message.Add(If(CBool(row("Online")), CByte(30), CByte(31)))
        Next
        message.AddRange(BitConverter.GetBytes(Table("Doors").Rows.Count))
        For Each row As DataRow In Table("Doors").Rows
            message.AddRange(BitConverter.GetBytes(CInt(row("RedBr"))))
            message.AddRange(New Byte() {CByte(row("State")), CByte(row("Mode")), CByte(row("Alarm"))})
        Next
        Return message.ToArray()
    End Function

    ''' <summary>[type, 1|2|3, RedBr, UInt16 size, GZip(BinaryFormatter(ItemArray))].</summary>
    Private Shared Function RowMessage(type As Byte, change As Byte, row As DataRow) As Byte()
        Dim data = Compress(row.ItemArray)
        Return Join(New Byte() {type, change}, BitConverter.GetBytes(CInt(row("RedBr"))), BitConverter.GetBytes(CUShort(data.Length)), data)
    End Function

    Private Function UserMessage(words As String()) As Byte()
        Dim users = Table("Users")
        Dim redBr = Integer.Parse(words(2))
        Select Case words(1).ToLowerInvariant()
            Case "add"
                Dim row = users.NewRow()
                row("RedBr") = redBr
                row("ID") = Long.Parse(words(3))
                row("Name") = String.Join(" ", words.Skip(4))
                row("Start") = DateTime.Today
                row("Stop") = DateTime.Today.AddYears(1)
                row("Department") = 1
                row("Detail2") = ""
                users.Rows.Add(row)
                Return RowMessage(115, 1, row)
            Case "change"
                Dim row = Find("Users", redBr)
                row("Name") = String.Join(" ", words.Skip(3))
                Return RowMessage(115, 2, row)
            Case "remove"
                Find("Users", redBr).Delete()
                users.AcceptChanges()
                Return Join(New Byte() {115, 3}, BitConverter.GetBytes(redBr), BitConverter.GetBytes(redBr))
        End Select
        Throw New ArgumentException("add, change or remove")
    End Function

    ''' <summary>Sets the operator's columns and sends the row; Dozvoli takes the allowed indexes.</summary>
    Private Function OperatorMessage(words As String()) As Byte()
        Dim row = Table("Operators").Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) r("Name").ToString() = words(1))
        If row Is Nothing Then Throw New ArgumentException("no operator " & words(1))
        For Each pair In words.Skip(2)
            Dim parts = pair.Split("="c)
            If parts(0) = "Dozvoli" Then
                Dim allowed(49) As Byte
                For Each index In parts(1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    allowed(Integer.Parse(index)) = 1
                Next
                row("Dozvoli") = allowed
            Else
                row(parts(0)) = parts(1)
            End If
        Next
        Return RowMessage(130, 2, row)
    End Function

#End Region

    ''' <summary>One client: its event connection, large-data connection and session key.</summary>
    Private Class Session
        Friend ReadOnly Events As TcpClient
        Friend LargeData As TcpClient
        Friend Key As Byte() = PredefinedKey
        Friend OperatorName As String
        Friend Closed As Boolean

        Friend Sub New(events As TcpClient)
            Me.Events = events
        End Sub

        Friend Sub Close()
            Closed = True
            Events.Close()
            If LargeData IsNot Nothing Then LargeData.Close()
        End Sub
    End Class

End Class
