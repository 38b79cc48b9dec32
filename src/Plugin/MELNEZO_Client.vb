Imports System.Data
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports VideoOS.Platform.AccessControl.Controls

Namespace Plugin
    ''' <summary>
    ''' Handles the TCP connection to the MELNEZO access control system servers.
    ''' </summary>
    Friend Class MELNEZO_Client
        Implements IDisposable

        ' Replace these class members with control properties as necessary.
        Dim _address As String
        ''' <summary>
        ''' Port of the event channel. The second, large-data channel uses the port the server
        ''' returns at login (gintPortLargeData), not this one.
        ''' </summary>
        Dim _port As Integer
        Dim _adminUser As String
        Dim _adminPassword As String

        ''' <summary>
        ''' Set True only at the end of a successful Connect, and set back to False when the polling
        ''' thread's beacon deadline passes.
        ''' </summary>
        Dim _isConnected As Boolean = False

        ' Set when the MELNEZO client should stop polling and disconnect TCP connection.
        Dim _isStopped As Boolean = False

        ' Will contain the thread that reads events from the MELNEZO server.
        Dim _eventPollingThread As Threading.Thread

        ' Reference to the system object.
        Dim _system As ISystem
        ''' <summary>
        ''' Lookup tables loaded once per Connect by fnObrabotiDatatableRecieved, which replaces
        ''' each field with the table the server sent. Handlers locate rows with Rows.Find, so the
        ''' server's tables need a primary key. Without one, Find throws and the surrounding Try
        ''' drops the event.
        ''' </summary>
        Public gdtControlers As DataTable = New DataTable
        Friend gdtDoors As DataTable = New DataTable
        Friend gdtReaders As DataTable = New DataTable
        Friend gdtUsers As DataTable = New DataTable
        Friend gdtFI As DataTable = New DataTable
        Friend gdtFO As DataTable = New DataTable
        Friend gdtOperators As DataTable = New DataTable
        Friend gdtDepartments As DataTable = New DataTable
        ''' <summary>
        ''' Ids the logged-in operator must not see, filled by subFillHideLists. Hardware events
        ''' naming a door, input or output in these lists are dropped before they reach the
        ''' EventManager.
        ''' </summary>
        Private glistHideDoors As New List(Of Integer)
        Private glistHideInputs As New List(Of Integer)
        Private glistHideOutputs As New List(Of Integer)
        ''' <summary>
        ''' Also filled by subFillHideLists from the operator row, but no handler in this class
        ''' consults them.
        ''' </summary>
        Friend glistNoControlDoors As New List(Of Integer)
        Friend glistNoControlOutpus As New List(Of Integer)
        ''' <summary>
        ''' Carries every client request, the login exchange and all pushed server messages. Each
        ''' message is framed as start byte, 4-byte length, encrypted body and end byte.
        ''' </summary>
        Dim tcpclientEvents As TcpClient
        Dim streamEvents As NetworkStream
        ''' <summary>
        ''' Read only by fnReadLargeDataAtStartup during table loading. The client asks for a table
        ''' on the event channel, and the framed, encrypted table arrives here.
        ''' </summary>
        Dim tcpClientLargeData As TcpClient
        Dim streamLargeData As NetworkStream
        Dim portLargeData As Integer
        Dim intMessageLength As Int32
        Dim intMessageLengthLargeData As Int32
        ''' <summary>
        ''' Receives the 4-byte body length of each frame. BitConverter reads it in the machine's
        ''' byte order, the same way fnCreateMessage writes it.
        ''' </summary>
        Dim arrMessageLength(3) As Byte
        Dim arrMessageLengthLargeData(3) As Byte
        ''' <summary>
        ''' Shared buffer holding the decrypted body of the last event-channel message. The
        ''' subObraboti handlers read their fields straight from it, so it must not be refilled
        ''' until the dispatched handler returns.
        ''' </summary>
        Dim arrEventFromServer() As Byte
        Dim arrEventFromServerLargeData() As Byte
        ''' <summary>
        ''' Only its element count matters: 26 elements make fnLoadTablesAtStartup try table codes 0
        ''' through 25.
        ''' </summary>
        Dim glistDataTablesFromServer(25) As Byte
        Dim inDataRowSize As Integer
        ''' <summary>
        ''' Deadline, in DateTime ticks, for hearing from the server. Each well-framed event pushes
        ''' it forward by lngBeaconWaitTime. fnSendCommandToServer sets it to 0 after a failed
        ''' write, so the polling loop gives up on its next pass.
        ''' </summary>
        Friend lngBeaconTimer As Long
        Friend glistMessageForServer As New List(Of Byte)
        ''' <summary>
        ''' Session key copied from bytes 2–17 of the login reply. Every message after login is
        ''' encrypted and decrypted with it; the login exchange itself uses
        ''' Varijabli.AES_KEY_Predefined.
        ''' </summary>
        Friend AESKey(15) As Byte
        ''' <summary>
        ''' Port of the large-data channel, taken from bytes 18–21 of the login reply. This is why
        ''' fnZapaliKomunikacijaLargeData has to run after fnAuthorizationEventChannel.
        ''' </summary>
        Dim gintPortLargeData As Integer
        Dim strServerVersion As String
        Dim ServerVersion As Version
        ''' <summary>
        ''' Abort flag checked by the startup table loaders between and during reads. subDisconnect
        ''' resets it to False.
        ''' </summary>
        Dim gblnDisconnect As Boolean = False
        ''' <summary>
        ''' When True, subDisconnect returns at once without sending anything or closing sockets.
        ''' </summary>
        Dim gblnKRAJ As Boolean = False
        ''' <summary>
        ''' RedBr of the logged-in operator. subObrabotiOperator reacts only to edits of this row.
        ''' </summary>
        Dim gintLogin As Integer
        ''' <summary>
        ''' Upper bound 50 gives 51 flags. subFillHideLists fills indices 0–49 from the operator's
        ''' Dozvoli bytes, and subDisconnect clears all 51.
        ''' </summary>
        Friend gblnLoginDozvoli(50) As Boolean

        ''' <summary>
        ''' Initializes a new instance of the MELNEZO_Client class.
        ''' </summary>
        ''' <param name="system">Reference to the MELNEZO_System object that is using this client.</param>
        ''' <param name="address">The TCP address to connect to.</param>
        ''' <param name="port">The TCP port to connect to.</param>
        Public Sub New(system As ISystem, address As String, port As Integer)
            ' Only stores the settings; no socket is opened until Connect.
            _system = system
            _address = address
            _port = port
        End Sub

        ''' <summary>
        ''' Stops the event polling thread, logs out and closes both connections.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The stop flag is raised before Join so the polling loop leaves at its next check.
            ' Joining before subDisconnect keeps the thread from touching streams that
            ' subDisconnect sets to Nothing. Join can wait through one polling sleep plus any
            ' partial-frame wait in fnCheckEventsDataIncoming.
            _isStopped = True
            If _eventPollingThread IsNot Nothing Then _eventPollingThread.Join()
            subDisconnect()
        End Sub

        ''' <summary>
        ''' Entry point of the event polling thread. This thread is started when the client
        ''' is connected. It is stopped explicitly by setting _isStopped true, or implicitly when it
        ''' detects that the TCP connection to the event server has failed.
        ''' </summary>
        ''' <param name="state">Unused.</param>
        Private Sub EventPollingThreadFunction(ByVal state As Object)
            ' Connect marked the server offline just before starting this thread, so the server
            ' shows online only once polling actually begins.
            _system.StateManager.SetServerOnline(_system.ConfigurationManager.ServerItem)

            ' Asks for the online state of every portal and controller. The reply comes back as a
            ' Portal message and is applied by subObrabotiPortalsControllersStatus.
            glistMessageForServer.Clear()
            glistMessageForServer.Add(CommandForItem.Portal)
            glistMessageForServer.Add(ClientRequest.Portals_Controllers_Online_Status)
            fnSendCommandToServer()
            ' Re-armed after the status request, so the first window counts from when polling
            ' starts.
            lngBeaconTimer = Now.Ticks + lngBeaconWaitTime '30sec timeout

            While Not _isStopped

                ' No valid frame arrived before the deadline, so the connection is treated as
                ' lost, the ConnectionManager is notified and the thread ends. The sockets stay
                ' open here; subDisconnect or the next Connect closes them.
                If (Now.Ticks > lngBeaconTimer) Then

                    _isStopped = True
                    _isConnected = False
                    _system.StateManager.SetServerOffline(_system.ConfigurationManager.ServerItem)
                    _system.ConnectionManager.subMELNEZO_Client_Disconnected()
                    Exit Sub

                End If

                ' After a processed frame the loop pauses only 1 ms, so a burst of queued events
                ' drains quickly. When nothing was read, it waits the configured polling period
                ' instead.
                If (fnCheckEventsDataIncoming()) Then
                    Threading.Thread.Sleep(1)
                Else
                    Threading.Thread.Sleep(_system.ConfigurationManager.EventPollingPeriodMs)
                End If

            End While

        End Sub

        Private intEvents_Tick As Integer

        Private lngEventTimer As Long
        ''' <summary>
        ''' Inactivity window for a frame in progress, in 100 ns DateTime ticks. A wait for the rest
        ''' of a frame ends only after this long with no new bytes.
        ''' </summary>
        Private lngEventWaitTime As Long = 20000000 '2 sec
        Private ArrivedDataEvents As Integer
        ''' <summary>
        ''' Reads any pending data on the event TCP channel and calls the event handling code.
        ''' </summary>
        ''' <returns>True if an event was read, false if there were no events to read.</returns>
        Private Function fnCheckEventsDataIncoming() As Boolean

            ' Nothing as a Boolean is False. Every path that does not reach Return True therefore
            ' reports that nothing was read: no data, bad framing, a timeout or a swallowed
            ' exception.
            fnCheckEventsDataIncoming = Nothing

            Try

                ' If the event socket is Nothing this throws, and the Catch turns it into False.
                If (tcpclientEvents.Available > 0) Then

                    ' Fall through to the TCP event data retrieval code below.
                    intEvents_Tick = tcpclientEvents.Available + 1
                    If intEvents_Tick > 1 Then
                        ' Scans forward for the start byte, discarding anything before it. The
                        ' counter starts at Available + 1 and is decremented before each read, so
                        ' at most Available bytes are consumed. With 3 bytes available and no
                        ' start byte, three bytes are read and the counter ends at 0. OrElse keeps
                        ' ReadByte from being called once the counter hits 0.
                        Do
                            intEvents_Tick -= 1
                        Loop Until (intEvents_Tick = 0 OrElse streamEvents.ReadByte = gStartByte)

                        ' A counter above 0 means the loop stopped on a start byte rather than
                        ' running out of data.
                        If (intEvents_Tick > 0) Then


                            ' Waits up to one inactivity window for the 4-byte length to arrive
                            ' behind the start byte.
                            lngEventTimer = Now.Ticks + lngEventWaitTime

                            Do

                                System.Threading.Thread.Sleep(1)

                            Loop Until (tcpclientEvents.Available > 3) OrElse (Now.Ticks > lngEventTimer)

                            If (tcpclientEvents.Available > 3) Then 'CELA PORAKA VKL DUZINA

                                ' The length counts only the encrypted body. The end byte follows
                                ' it and is not included, matching how fnCreateMessage builds
                                ' frames.
                                streamEvents.Read(arrMessageLength, 0, 4)
                                intMessageLength = BitConverter.ToInt32(arrMessageLength, 0)

                                If intMessageLength > 0 Then

                                    ' The deadline moves forward whenever Available changes. A
                                    ' long body is therefore waited for as long as bytes keep
                                    ' trickling in, and the wait ends only after a full window
                                    ' with no progress.
                                    lngEventTimer = Now.Ticks + lngEventWaitTime

                                    ArrivedDataEvents = tcpclientEvents.Available
                                    Do

                                        System.Threading.Thread.Sleep(1)

                                        If Not (ArrivedDataEvents = tcpclientEvents.Available) Then

                                            ArrivedDataEvents = tcpclientEvents.Available

                                            lngEventTimer = Now.Ticks + lngEventWaitTime

                                        End If
                                    Loop Until (tcpclientEvents.Available > intMessageLength) OrElse (Now.Ticks > lngEventTimer)

                                    ' Requires more than the body length so the end byte is also
                                    ' present: a 32-byte body needs at least 33 bytes available.
                                    If (tcpclientEvents.Available > intMessageLength) Then

                                        ' Sized exactly to the body so fnDecrypt works on whole
                                        ' cipher blocks.
                                        Array.Resize(arrEventFromServer, intMessageLength)
                                        streamEvents.Read(arrEventFromServer, 0, intMessageLength)

                                        ' A frame whose trailing byte is not EndMessageByte is
                                        ' consumed but ignored. The beacon is not refreshed and
                                        ' the method returns False.
                                        If streamEvents.ReadByte = EndMessageByte Then

                                            ' Any well-framed message counts as proof that the
                                            ' server is alive, whatever its command.
                                            lngBeaconTimer = Now.Ticks + lngBeaconWaitTime '30sec timeout

                                            ' Decrypted with the session key; the result replaces
                                            ' the buffer the handlers read from.
                                            arrEventFromServer = fnDecrypt(arrEventFromServer, AESKey)

                                            ' Byte 0 of the plaintext selects the handler, and
                                            ' byte 1 is that handler's sub-command. Unknown
                                            ' command bytes are ignored, but the method still
                                            ' returns True.
                                            Select Case arrEventFromServer(0)

                                                Case CommandForItem.HardwareEvents
                                                    subObrabotiPodatoci()
                                                Case CommandForItem.Portal
                                                    subObrabotiPortal()
                                                Case CommandForItem.Controller
                                                    subObrabotiControler()
                                                Case CommandForItem.Door
                                                    subObrabotiDoor()
                                                Case CommandForItem.Reader
                                                    subObrabotiReader()
                                                Case CommandForItem.User
                                                    subObrabotiUser()
                                                Case CommandForItem.Operators
                                                    subObrabotiOperator()
                                                Case CommandForItem.HardwareCommunication
                                                    subObrabotiHardwareCommunication()
                                            End Select

                                            Return True

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If
                End If

            Catch oex As Exception

            End Try

        End Function


#Region "EVENT HANDLING"

        ''' <summary>
        ''' Fields of the last hardware event decoded by subObrabotiPodatoci, overwritten on every
        ''' event.
        ''' </summary>
        Private intEventO,
        intControllerO,
        intUserO,
        intDoorO As Integer
        Private uintIDO As UInteger

        Private intReaderO,
        intFIO,
        intFOO As Integer

        Private intPortalO As Integer
        Private gintPortal As Integer

        ''' <summary>
        ''' Decodes one hardware event. Bytes 1–6 hold year minus 2000, month, day, hour, minute and
        ''' second. Then come 7–10 controller, 11–14 user, 15 event code, 16–19 door, 20–23 an
        ''' unsigned id, 24–27 reader, 28–31 input, 32–35 output and 46–49 portal. Each event-code
        ''' group below does its own lookups and hide-list checks before calling the EventManager.
        ''' </summary>
        Private Sub subObrabotiPodatoci()

            Try

                intEventO = arrEventFromServer(15)

                Dim drControler As DataRow

                ' A field outside DateTime's range, such as a month byte of 0, makes the
                ' constructor throw, and the Catch drops the event.
                Dim dtmDataVremeNastan As New DateTime(arrEventFromServer(1) + 2000,
                                                       arrEventFromServer(2),
                                                       arrEventFromServer(3),
                                                       arrEventFromServer(4),
                                                       arrEventFromServer(5),
                                                       arrEventFromServer(6))


                intControllerO = BitConverter.ToInt32(arrEventFromServer, 7)
                intUserO = BitConverter.ToInt32(arrEventFromServer, 11)
                intDoorO = BitConverter.ToInt32(arrEventFromServer, 16)
                uintIDO = BitConverter.ToUInt32(arrEventFromServer, 20)

                intReaderO = BitConverter.ToInt32(arrEventFromServer, 24)
                intFIO = BitConverter.ToInt32(arrEventFromServer, 28)
                intFOO = BitConverter.ToInt32(arrEventFromServer, 32)
                intPortalO = BitConverter.ToInt32(arrEventFromServer, 46) '+1


                ' Events from controllers missing from the loaded table are dropped, whatever the
                ' event code.
                drControler = gdtControlers.Rows.Find(intControllerO)

                If Not (drControler Is Nothing) Then

                    Select Case intEventO
                        ' Access events are forwarded only when both the reader and the door are
                        ' known and the door is not hidden. If the user id is not in gdtUsers,
                        ' user 0 and the unsigned id from bytes 20–23 are passed. Otherwise the
                        ' user id is passed and the unsigned id is sent as 0.
                        Case 30, 40 To 63, 3, 4

                            Dim drUsers As DataRow = gdtUsers.Rows.Find(intUserO)
                            Dim drReader As DataRow = gdtReaders.Rows.Find(intReaderO)

                            If Not (IsNothing(drReader)) Then

                                If Not (glistHideDoors.Contains(intDoorO)) Then

                                    Dim drDoor As DataRow

                                    drDoor = gdtDoors.Rows.Find(intDoorO)

                                    If Not (IsNothing(drDoor)) Then

                                        If (drUsers Is Nothing) Then

                                            _system.EventManager.subCreateAccessEvent(0, intEventO, intReaderO, dtmDataVremeNastan, uintIDO, intDoorO)

                                        Else

                                            _system.EventManager.subCreateAccessEvent(intUserO, intEventO, intReaderO, dtmDataVremeNastan, 0, intDoorO)

                                        End If

                                    End If

                                End If

                            End If

                        ' Door events need a known door that the operator is allowed to see.
                        Case 128 To 133, 136 To 138, 150 To 154

                            If Not (glistHideDoors.Contains(intDoorO)) Then

                                Dim drDoor As DataRow

                                drDoor = gdtDoors.Rows.Find(intDoorO)

                                If Not (IsNothing(drDoor)) Then

                                    _system.EventManager.subCreateDoorEvent(intEventO, intDoorO, dtmDataVremeNastan)

                                End If

                            End If

                        ' Input events pass the input row's Name and FI columns and are filtered
                        ' by the input hide list.
                        Case 134, 135

                            If Not (glistHideInputs.Contains(intFIO)) Then

                                Dim drInput As DataRow

                                drInput = gdtFI.Rows.Find(intFIO)

                                If Not (IsNothing(drInput)) Then

                                    _system.EventManager.subCreateInputEvent(intEventO, intControllerO, dtmDataVremeNastan, drInput.Item("Name").ToString, drInput.Item("FI"))

                                End If

                            End If

                        ' Uses the same input table and hide list as the input events, but reports
                        ' through subCreateFireEvent without the FI column.
                        Case 180, 181

                            If Not (glistHideInputs.Contains(intFIO)) Then

                                Dim drInput As DataRow

                                drInput = gdtFI.Rows.Find(intFIO)

                                If Not (IsNothing(drInput)) Then

                                    _system.EventManager.subCreateFireEvent(intEventO, intControllerO, dtmDataVremeNastan, drInput.Item("Name").ToString)

                                End If

                            End If

                        ' Output events also go through subCreateInputEvent, with the output row's
                        ' Name and FO column, and are filtered by the output hide list.
                        Case 139 To 143

                            If Not (glistHideOutputs.Contains(intFOO)) Then

                                Dim drOutput As DataRow

                                drOutput = gdtFO.Rows.Find(intFOO)

                                If Not (IsNothing(drOutput)) Then

                                    _system.EventManager.subCreateInputEvent(intEventO, intControllerO, dtmDataVremeNastan, drOutput.Item("Name").ToString, drOutput.Item("FO"))

                                End If

                            End If

                        ' For codes 1 and 2, bytes 40–45 carry a second timestamp in the same
                        ' year-minus-2000 layout. Both times go to the EventManager.
                        Case 1, 2
                            Dim dtmDataVremeKontroler As New DateTime(arrEventFromServer(40) + 2000, arrEventFromServer(41), arrEventFromServer(42), arrEventFromServer(43), arrEventFromServer(44), arrEventFromServer(45))
                            _system.EventManager.subCreateControllerTimeChangedEvent(intEventO, intControllerO, dtmDataVremeNastan, dtmDataVremeKontroler)

                        ' Reader events are filtered by the door hide list using the door field,
                        ' and then need a known reader.
                        Case 182, 183, 201, 202

                            If Not (glistHideDoors.Contains(intDoorO)) Then

                                Dim drReader As DataRow

                                drReader = gdtReaders.Rows.Find(intReaderO)

                                If Not (IsNothing(drReader)) Then

                                    _system.EventManager.subCreateReaderEvent(intEventO, intReaderO, dtmDataVremeNastan)

                                End If

                            End If

                        ' Controller events need only the known controller already checked above.
                        Case 184, 185, 209, 210

                            _system.EventManager.subCreateControllerEvent(intEventO, intControllerO, dtmDataVremeNastan)

                    End Select

                End If

            Catch
            End Try

        End Sub

        ''' <summary>
        ''' For Portal_Offline, the portal id is at bytes 2–5. An offline event goes out for every
        ''' controller whose Portal column matches, keyed by that controller's RedBr.
        ''' Portals_Controllers_Status hands the whole body to the status parser.
        ''' </summary>
        Public Sub subObrabotiPortal()

            Try

                Select Case arrEventFromServer(1)
                    Case ServerResponse.Portal_Offline

                        gintPortal = BitConverter.ToInt32(arrEventFromServer, 2)

                        For Each drKontroler As DataRow In gdtControlers.Rows
                            If CInt(drKontroler.Item("Portal")) = gintPortal Then
                                _system.EventManager.subCreateControllerOnlineEvent(ServerResponse.EWS_Offline, drKontroler.Item("RedBr"))
                            End If
                        Next

                    Case ServerResponse.Portals_Controllers_Status
                        subObrabotiPortalsControllersStatus(arrEventFromServer)
                End Select

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Controller changes only raise notifications; gdtControlers itself is not updated. Added
        ''' always signals a configuration change. Edited signals one only when fnHasChangesInEWS
        ''' finds a changed column, and Deleted only when the id is in the table.
        ''' </summary>
        Public Sub subObrabotiControler()

            Try

                Dim i As Integer,
                    intRedBr As Integer

                Select Case arrEventFromServer(1)

                    Case ServerResponse.Added
                        _system.EventManager.subCreateSystemConfigurationChangedEvent()

                    Case ServerResponse.Edited

                        If fnHasChangesInEWS(arrEventFromServer) Then

                            _system.EventManager.subCreateSystemConfigurationChangedEvent()

                        End If

                    Case ServerResponse.Deleted
                        Dim drKontroler As DataRow

                        intRedBr = 0
                        For i = 0 To 4 - 1
                            ' Builds the id from bytes 6–9, least significant byte first.
                            ' Multiplication binds tighter than the shift, so byte i moves left by
                            ' i*8 bits. Bytes 2C 01 00 00 give 44 + 256 = 300.
                            intRedBr = intRedBr + (CInt(arrEventFromServer(i + 6)) << i * 8)
                        Next

                        drKontroler = gdtControlers.Rows.Find(intRedBr)

                        If Not (drKontroler Is Nothing) Then
                            _system.EventManager.subCreateSystemConfigurationChangedEvent()
                        End If


                    Case ServerResponse.EWS_Online, ServerResponse.EWS_Offline 'state change
                        ' Online and offline messages carry the controller id at bytes 2–5. The
                        ' sub-command byte itself is passed on as the new state.
                        intRedBr = BitConverter.ToInt32(arrEventFromServer, 2)
                        Dim drKontroler As DataRow = gdtControlers.Rows.Find(intRedBr)
                        If Not (IsNothing(drKontroler)) Then

                            _system.EventManager.subCreateControllerOnlineEvent(arrEventFromServer(1), intRedBr)

                        End If

                End Select

                gdtControlers.AcceptChanges()

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Door edits change nothing in gdtDoors. They only raise a configuration-changed event,
        ''' and only for a known door whose incoming Name is not null.
        ''' </summary>
        Private Sub subObrabotiDoor()

            Try

                Select Case arrEventFromServer(1)
                    Case ServerResponse.Edited

                        Dim data() As Byte
                        ' Bytes 6–7 hold the payload size, low byte first, and the compressed row
                        ' starts at byte 8. Byte 6 = 16 and byte 7 = 2 give 16 + 512 = 528 bytes,
                        ' copied from offsets 8–535. A shorter body makes ConstrainedCopy throw,
                        ' and the message is dropped.
                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        ReDim data(inDataRowSize - 1)
                        Array.ConstrainedCopy(arrEventFromServer, 8, data, 0, inDataRowSize)

                        Dim drNew As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtDoors)

                        If Not (IsNothing(drNew)) Then

                            Dim drOld As DataRow = gdtDoors.Rows.Find(CInt(drNew.Item("RedBr")))

                            If Not (IsNothing(drOld)) Then

                                If Not (IsDBNull(drNew.Item("Name"))) Then
                                    _system.EventManager.subCreateSystemConfigurationChangedEvent()
                                End If

                            End If

                        End If


                End Select

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Reader edits use the same size-prefixed row layout as door edits. Like door edits, they
        ''' leave gdtReaders unchanged apart from accepting pending changes.
        ''' </summary>
        Public Sub subObrabotiReader()

            Try

                Select Case arrEventFromServer(1)
                    Case ServerResponse.Edited

                        Dim data() As Byte
                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        ReDim data(inDataRowSize - 1)
                        Array.ConstrainedCopy(arrEventFromServer, 8, data, 0, inDataRowSize)

                        Dim drNew As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtReaders)

                        If Not (IsNothing(drNew)) Then

                            Dim drOld As DataRow = gdtReaders.Rows.Find(CInt(drNew.Item("RedBr")))

                            If Not (IsNothing(drOld)) Then

                                If Not (IsDBNull(drNew.Item("Name"))) Then
                                    _system.EventManager.subCreateSystemConfigurationChangedEvent()
                                End If

                            End If

                        End If

                End Select

                gdtReaders.AcceptChanges()

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' User messages update gdtUsers and the CredentialHolderManager. The sub-command byte is
        ''' passed through, so the manager can tell an edit, an add and a delete apart.
        ''' </summary>
        Public Sub subObrabotiUser()
            Try
                Select Case arrEventFromServer(1)

                    Case ServerResponse.Edited

                        Dim data() As Byte
                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        ReDim data(inDataRowSize - 1)
                        Array.ConstrainedCopy(arrEventFromServer, 8, data, 0, inDataRowSize)

                        Dim drNew As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtUsers)

                        If Not (IsNothing(drNew)) Then

                            Dim drOld As DataRow = gdtUsers.Rows.Find(CInt(drNew.Item("RedBr")))

                            If Not (IsNothing(drOld)) Then

                                ' fnHasChangesInUser copies the non-null columns into the existing
                                ' row. The updated existing row is handed on, not the incoming
                                ' one.
                                If fnHasChangesInUser(drOld, drNew) Then
                                    _system.CredentialHolderManager.UpdateCredentialHolder(0, drOld, gdtDepartments, arrEventFromServer(1))
                                End If

                            End If

                        End If

                    Case ServerResponse.Added

                        Dim data() As Byte
                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        ReDim data(inDataRowSize - 1)
                        Array.ConstrainedCopy(arrEventFromServer, 8, data, 0, inDataRowSize)

                        Dim drUser As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtUsers)

                        If Not (IsNothing(drUser)) Then

                            ' Adds the detached row from fnDeSerializeAndDeCompressDATAROW. A
                            ' duplicate primary key makes Add throw, and then the credential
                            ' holder is not updated.
                            gdtUsers.Rows.Add(drUser)

                            _system.CredentialHolderManager.UpdateCredentialHolder(0, drUser, gdtDepartments, arrEventFromServer(1))

                        End If

                    Case ServerResponse.Deleted

                        ' Deletes carry the user id at bytes 6–9 instead of a serialized row.
                        Dim intRedBr As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                        Dim drOld As DataRow = gdtUsers.Rows.Find(intRedBr)

                        If Not (IsNothing(drOld)) Then
                            ' Delete only marks the row. The AcceptChanges at the end of the
                            ' method removes it from the collection.
                            drOld.Delete()

                            _system.CredentialHolderManager.UpdateCredentialHolder(intRedBr, Nothing, Nothing, arrEventFromServer(1))
                        End If

                End Select

                ' Commits all edits, additions and deletions, so no pending row states are left
                ' for the next message.
                gdtUsers.AcceptChanges()

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Only edits to the logged-in operator's own row matter. The changes are merged into the
        ''' stored row, and then the hide lists and permissions are rebuilt from it by name. Any new
        ''' name is therefore already in place for that lookup.
        ''' </summary>
        Public Sub subObrabotiOperator()

            Try

                Dim intRedBr As Integer

                Select Case arrEventFromServer(1)
                    Case ServerResponse.Edited

                        Dim data() As Byte
                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        ReDim data(inDataRowSize - 1)
                        Array.ConstrainedCopy(arrEventFromServer, 8, data, 0, inDataRowSize)

                        Dim drNew As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtOperators)

                        If Not (IsNothing(drNew)) Then

                            intRedBr = drNew.Item("RedBr")

                            If intRedBr = gintLogin Then

                                Dim drOld As DataRow = gdtOperators.Rows.Find(intRedBr)

                                If Not (IsNothing(drOld)) Then
                                    fnHasChangesInDATAROW_GetChanges(drOld, drNew)
                                    subFillHideLists(drOld.Item("Name").ToString)
                                End If

                            End If

                        End If

                End Select

                gdtOperators.AcceptChanges()


            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Start and stop notices for hardware communication are forwarded with the sub-command
        ''' byte as the new state. Other sub-commands are ignored.
        ''' </summary>
        Private Sub subObrabotiHardwareCommunication()

            Try

                Select Case arrEventFromServer(1)
                    Case ClientRequest.HardwareCommunication_START, ClientRequest.HardwareCommunication_STOP
                        _system.EventManager.subCreateSystemHerdwareCommunicationChangedEvent(arrEventFromServer(1))
                End Select

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Applies a status snapshot. Bytes 2–5 hold the portal count P, followed by P 5-byte
        ''' records from byte 6, which are not read here. The controller count C is at 6+5P, with C
        ''' 5-byte records (4-byte id, status byte) from 10+5P. The door count is at 10+5P+5C, and
        ''' 7-byte door records (id, physical state, lock mode, alarm) start at 14+5P+5C. With P = 2
        ''' and C = 3: C is at 16, controllers at 20/25/30, door count at 35, first door at 39.
        ''' </summary>
        Private Sub subObrabotiPortalsControllersStatus(arrDataEventsFromServer() As Byte)

            Try

                Dim intCountPortal As Integer = 0
                Dim intCountControler As Integer = 0
                Dim intDatarRowSize As Integer = 0
                Dim intIndex As Integer = 0
                Dim intRedBr As Integer = 0
                Dim intCount As Integer = 0

                'BROJ NA PORTALI
                intCountPortal = BitConverter.ToInt32(arrDataEventsFromServer, 2)
                ' Nothing is applied when the portal count is 0 or less, even if controllers
                ' follow.
                If (intCountPortal > 0) Then

                    intCountControler = BitConverter.ToInt32(arrDataEventsFromServer, intCountPortal * 5 + 6)
                    If (intCountControler > 0) Then

                        'SOSTO. NA DOVTA

                        intCount = BitConverter.ToInt32(arrDataEventsFromServer, intCountPortal * 5 + intCountControler * 5 + 10)
                        If (intCount > 0) Then

                            intIndex = intCountPortal * 5 + intCountControler * 5 + 14
                            For i As Integer = 0 To intCount - 1

                                ' Host items are looked up by a letter prefix plus the id: "D" for
                                ' doors, "C" for controllers.
                                Dim soDoor As DoorItem = _system.ConfigurationManager.LookupItem(Of DoorItem)("D" & BitConverter.ToInt32(arrDataEventsFromServer, intIndex))
                                If (soDoor IsNot Nothing) Then

                                    ' Physical state byte: 2 is closed, 1 is open, anything else
                                    ' is unknown.
                                    Select Case arrDataEventsFromServer(intIndex + 4)

                                        Case 2
                                            soDoor.State = DoorPhysicalState.Closed
                                        Case 1
                                            soDoor.State = DoorPhysicalState.Open
                                        Case Else
                                            soDoor.State = DoorPhysicalState.Unknown
                                    End Select

                                    Select Case arrDataEventsFromServer(intIndex + 5)

                                        Case eAcsDoorMode.Blocked
                                            soDoor.Mode = DoorLockMode.Blocked
                                        Case eAcsDoorMode.Unlocked
                                            soDoor.Mode = DoorLockMode.Unlocked
                                        Case eAcsDoorMode.Locked
                                            soDoor.Mode = DoorLockMode.Locked
                                        Case Else
                                            soDoor.Mode = DoorLockMode.Unknown
                                    End Select

                                    ' Any alarm value other than the three listed counts as
                                    ' normal.
                                    Select Case arrDataEventsFromServer(intIndex + 6)

                                        Case eAcsAlarmStatus.DoorOpenTooLong
                                            soDoor.AlarmState = DoorAlarmState.DoorOpenTooLong
                                        Case eAcsAlarmStatus.DoorLeftOpen
                                            soDoor.AlarmState = DoorAlarmState.DoorLeftOpen
                                        Case eAcsAlarmStatus.DoorForcedOpen
                                            soDoor.AlarmState = DoorAlarmState.DoorForcedOpen

                                        Case Else
                                            soDoor.AlarmState = DoorAlarmState.Normal
                                    End Select

                                    ' Raised once, after state, mode and alarm are all set, so
                                    ' listeners see a consistent door.
                                    _system.StateManager.DoorStatusChanged(soDoor)
                                End If
                                ' Advances by a full record even when the door is unknown, keeping
                                ' the later records aligned.
                                intIndex += 7

                            Next

                        End If

                    End If


                    ' Walks the controller records from last to first, reusing the count as the
                    ' loop variable. Record c starts at 5P + 5c + 5, so c = 1 sits at 10 + 5P. The
                    ' loop runs zero times when the count is 0 or less.
                    For intCountControler = intCountControler To 1 Step -1

                        intIndex = intCountPortal * 5 + intCountControler * 5 + 5
                        intRedBr = BitConverter.ToInt32(arrDataEventsFromServer, intIndex)
                        Dim drControler As DataRow = gdtControlers.Rows.Find(intRedBr)
                        If Not (IsNothing(drControler)) Then

                            Dim soController As DoorControllerItem = _system.ConfigurationManager.LookupItem(Of DoorControllerItem)("C" & intRedBr.ToString)
                            If (soController IsNot Nothing) Then
                                ' Any status byte other than EWS_Online is taken as offline.
                                Select Case arrDataEventsFromServer(intIndex + 4)
                                    Case ServerResponse.EWS_Online
                                        _system.StateManager.SetDoorControllerOnline(soController)
                                    Case Else
                                        _system.StateManager.SetDoorControllerOffline(soController)
                                End Select
                            End If

                        End If

                    Next

                End If

            Catch ex As Exception
            End Try

        End Sub

#End Region

#Region "CONVERTERS"

        ''' <summary>
        ''' Creates array for network transmision || Adds length and StartEndChar
        ''' </summary>
        Public Function fnCreateMessage(ByRef data As List(Of Byte), ByRef AesKey As Byte()) As List(Of Byte)

            ' Appends the current second (0–59) as one byte before padding. Identical commands
            ' sent in different seconds therefore encrypt differently.
            data.Add(Now.Second)

            ' Zero-fills to a multiple of the 16-byte AES block. A 2-byte command plus the second
            ' byte becomes 16 bytes.
            While (data.Count Mod 16 <> 0)

                data.Add(0)

            End While

            ' data is ByRef, so the caller's variable is replaced with the new list. Callers must
            ' clear that list before building their next message.
            data = fnEncrypt(data.ToArray, AesKey).ToList
            ' The length prefix counts only the ciphertext. In the 16-byte example the frame is
            ' start byte, 4 length bytes, 16 body bytes and end byte: 22 bytes in all.
            data.InsertRange(0, BitConverter.GetBytes(data.Count))
            data.Insert(0, gStartByte)
            data.Add(EndMessageByte)

            Return data

        End Function

        ''' <summary>
        ''' Encrypts array of bytes with AES
        ''' </summary>
        Public Function fnEncrypt(ByVal data As Byte(), ByRef key() As Byte) As Byte()

            Using mstream As New MemoryStream()

                Using aesProvider As New RijndaelManaged()

                    ' CBC with the fixed AES_IV and zero padding. Input from fnCreateMessage is
                    ' already block-aligned, so the padding adds nothing. Both ends must share the
                    ' key, IV and mode.
                    aesProvider.Mode = CipherMode.CBC
                    aesProvider.KeySize = 128
                    aesProvider.BlockSize = 128
                    aesProvider.FeedbackSize = 128
                    aesProvider.Padding = PaddingMode.Zeros

                    Using cryptoStream As New CryptoStream(mstream, aesProvider.CreateEncryptor(key, AES_IV), CryptoStreamMode.Write)
                        cryptoStream.Write(data, 0, data.Length)
                        Return mstream.ToArray
                    End Using

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Decrypts array of bytes with AES
        ''' </summary>
        Public Function fnDecrypt(ByRef data As Byte(), ByRef key() As Byte) As Byte()

            Using aesProvider As New RijndaelManaged()

                ' Same settings as fnEncrypt. Zero padding is not stripped on decryption, so the
                ' plaintext is as long as the ciphertext and keeps the trailing second byte and
                ' zero fill.
                aesProvider.Mode = CipherMode.CBC
                aesProvider.KeySize = 128
                aesProvider.BlockSize = 128
                aesProvider.FeedbackSize = 128
                aesProvider.Padding = PaddingMode.Zeros

                Using mstream As New MemoryStream(data)
                    Using cryptoStream As New CryptoStream(mstream, aesProvider.CreateDecryptor(key, AES_IV), CryptoStreamMode.Read)
                        Using binaryReader As BinaryReader = New BinaryReader(cryptoStream)
                            ' data is ByRef, so the caller's array is replaced as well as
                            ' returned.
                            data = binaryReader.ReadBytes(data.Length)
                        End Using
                    End Using
                End Using

            End Using

            Return data

        End Function

        ''' <summary>
        ''' Lets BinaryFormatter make only the types that a server's DataTable or row item array
        ''' holds. Any other type in the server's data makes Deserialize throw.
        ''' </summary>
        Private Class ServerDataBinder
            Inherits Runtime.Serialization.SerializationBinder

            ''' <summary>
            ''' Type.GetType is used for System.UnitySerializationHolder because that core-library
            ''' type is internal and cannot be named with GetType syntax.
            ''' </summary>
            Private Shared ReadOnly AllowedTypes As Type() = {GetType(DataTable), GetType(SerializationFormat), GetType(MappingType), GetType(DataSetDateTime),
                GetType(PropertyCollection), GetType(Version), GetType(Collections.ArrayList), GetType(Collections.BitArray), GetType(Collections.Hashtable),
                Type.GetType("System.UnitySerializationHolder")}

            Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
                ' Reduces the full assembly display string to its simple name, such as
                ' System.Data. Only the full type name and this simple name are compared, so
                ' version, culture and key token in the stream play no part.
                Dim strAssembly = New Reflection.AssemblyName(assemblyName).Name
                Dim allowed = AllowedTypes.FirstOrDefault(Function(t) t.FullName = typeName AndAlso t.Assembly.GetName().Name = strAssembly)
                ' Throwing here aborts Deserialize, and the callers' Catch then returns Nothing.
                If allowed Is Nothing Then Throw New Runtime.Serialization.SerializationException(typeName)
                Return allowed
            End Function
        End Class

        ''' <summary>
        ''' DeCompress and DeSerialize Binary to DataTable
        ''' </summary>
        ''' <returns>DataTable</returns>
        Public Function fnDeSerializeAndDeCompressDATATABLE(ByRef arrData As Byte()) As DataTable

            ' Decompresses the gzip payload into memory, rewinds, and deserializes it through
            ' ServerDataBinder. Any failure returns Nothing, including bad gzip data and a
            ' rejected type. The GC.Collect in Finally runs on every call.
            Try

                Dim dtTabela As New DataTable


                Using streamDeCompressed As New MemoryStream()
                    Using streamCompressed As New MemoryStream(arrData)
                        ' leaveOpen is False, so closing the GZipStream also closes
                        ' streamCompressed. The Using then disposes an already closed
                        ' MemoryStream, which MemoryStream allows.
                        Dim GZipstream As New GZipStream(streamCompressed, CompressionMode.Decompress, False)
                        GZipstream.CopyTo(streamDeCompressed)
                        GZipstream.Close()
                    End Using

                    Dim bformatter As BinaryFormatter
                    bformatter = New BinaryFormatter()
                    bformatter.Binder = New ServerDataBinder()
                    ' CopyTo left the position at the end. Without rewinding, Deserialize would
                    ' find no data and throw.
                    streamDeCompressed.Position = 0
                    dtTabela = bformatter.Deserialize(streamDeCompressed)

                    bformatter = Nothing
                End Using

                Return dtTabela

            Catch ex As Exception
                Return Nothing
            Finally

                GC.Collect()

            End Try

        End Function

        ''' <summary>
        ''' DeCompress and DeSerialize Binary to DataRow
        ''' </summary>
        ''' <returns>DataRow</returns>
        Friend Function fnDeSerializeAndDeCompressDATAROW(ByRef arrData As Byte(), ByRef dtTabela As DataTable) As DataRow

            ' Builds a detached row with dtTabela's schema and fills it from a deserialized item
            ' array; the row is not added to the table. Values that do not fit the column types
            ' make the ItemArray assignment throw. A Nothing table throws on NewRow. Both cases
            ' return Nothing.
            Try

                Using streamDeCompressed As New MemoryStream()

                    Using streamCompressed As New MemoryStream(arrData)
                        Dim GZipstream As New GZipStream(streamCompressed, CompressionMode.Decompress, False)
                        GZipstream.CopyTo(streamDeCompressed)
                        GZipstream.Close()
                    End Using

                    Dim drTabela As DataRow = dtTabela.NewRow

                    Dim bformatter As BinaryFormatter
                    bformatter = New BinaryFormatter()
                    bformatter.Binder = New ServerDataBinder()
                    streamDeCompressed.Position = 0
                    drTabela.ItemArray = bformatter.Deserialize(streamDeCompressed)

                    bformatter = Nothing

                    Return drTabela
                End Using

            Catch ex As Exception
                Return Nothing
            Finally
                GC.Collect()
            End Try

        End Function

        ''' <summary>
        ''' Merges every non-null column of rowShadow into rowOrginal except the key RedBr, then
        ''' accepts the changes on that row. Columns are matched by name from rowOrginal's table. It
        ''' returns False only when a row is missing or the widths differ, and True otherwise, even
        ''' if nothing was copied.
        ''' </summary>
        Friend Function fnHasChangesInDATAROW_GetChanges(ByRef rowOrginal As DataRow, ByRef rowShadow As DataRow) As Boolean

            Dim strColumnName As String

            If rowOrginal Is Nothing OrElse rowShadow Is Nothing Then
                Return False
            ElseIf Not (rowOrginal.ItemArray.Length = rowShadow.ItemArray.Length) Then
                Return False
            Else

                For Each dc As DataColumn In rowOrginal.Table.Columns

                    strColumnName = dc.ColumnName

                    If Not IsDBNull(rowShadow.Item(strColumnName)) Then
                        If strColumnName <> "RedBr" Then
                            rowOrginal.Item(strColumnName) = rowShadow.Item(strColumnName)
                        End If
                    End If

                Next

                rowOrginal.AcceptChanges()

                Return True

            End If

        End Function

        ''' <summary>
        ''' Any nonzero byte maps to True; used to turn the operator's Dozvoli bytes into permission
        ''' flags.
        ''' </summary>
        Public Function ConvertByteToBoolean(value As Byte) As Boolean

            Return value <> 0

        End Function

        ''' <summary>
        ''' Copies the non-null columns named in Varijabli.arrUserDataColumns, from index 1 on, into
        ''' rowOrginal, skipping index 0. Returns True if at least one was copied. Unlike
        ''' fnHasChangesInDATAROW_GetChanges, it leaves the changes pending for the caller to
        ''' accept.
        ''' </summary>
        Friend Function fnHasChangesInUser(ByRef rowOrginal As DataRow, ByRef rowShadow As DataRow) As Boolean

            Dim blnChanged As Boolean

            If rowOrginal Is Nothing OrElse rowShadow Is Nothing Then
                Return False
            ElseIf Not (rowOrginal.ItemArray.Length = rowShadow.ItemArray.Length) Then
                Return False
            Else

                For i As Integer = 1 To Varijabli.arrUserDataColumns.Length - 1

                    If Not IsDBNull(rowShadow.Item(Varijabli.arrUserDataColumns(i))) Then
                        rowOrginal.Item(Varijabli.arrUserDataColumns(i)) = rowShadow.Item(Varijabli.arrUserDataColumns(i))
                        blnChanged = True
                    End If

                Next

                Return blnChanged

            End If

        End Function

        ''' <summary>
        ''' Parses the same size-prefixed row layout as door and reader edits, against
        ''' gdtControlers. Returns True at the first non-null column among
        ''' Varijabli.arrControllerDataColumns from index 1 on, provided the controller exists. The
        ''' table is not modified, and any failure returns False.
        ''' </summary>
        Private Function fnHasChangesInEWS(ByRef arrData As Byte()) As Boolean

            Try

                Dim intSize As Integer = arrData(6)
                intSize = intSize + (CInt(arrData(7)) << 8)

                Dim data() As Byte
                ReDim data(intSize - 1)
                Array.ConstrainedCopy(arrData, 8, data, 0, intSize)

                Dim drNew As DataRow = fnDeSerializeAndDeCompressDATAROW(data, gdtControlers)

                If Not (IsNothing(drNew)) Then

                    Dim drOld As DataRow = gdtControlers.Rows.Find(CInt(drNew.Item("RedBr")))

                    If Not (IsNothing(drOld)) Then

                        For i As Integer = 1 To Varijabli.arrControllerDataColumns.Length - 1
                            If Not IsDBNull(drNew.Item(Varijabli.arrControllerDataColumns(i))) Then
                                Return True
                            End If
                        Next

                    End If

                End If

            Catch ex As Exception
            End Try

            Return False

        End Function

#End Region

#Region "Login"

        ''' <summary>
        ''' Steps run in order: event channel connect, login for the session key and large-data
        ''' port, large-data connect, table loading, then hide lists, beacon and polling thread. A
        ''' failed connect leaves its socket Nothing, so the next step that uses it fails and
        ''' returns False.
        ''' </summary>
        Public Function Connect(adminUser As String, adminPassword As String) As Boolean

            ' Closes sockets from any previous session first; every error during this cleanup is
            ' ignored.
            On Error Resume Next

            If Not IsNothing(streamEvents) Then
                streamEvents.Close()
                streamEvents.Dispose()
                streamEvents = Nothing
            End If

            If Not IsNothing(tcpclientEvents) Then
                tcpclientEvents.Close()
                tcpclientEvents = Nothing
            End If

            If Not IsNothing(streamLargeData) Then
                streamLargeData.Dispose()
                streamLargeData.Close()
                streamLargeData = Nothing
            End If

            If Not IsNothing(tcpClientLargeData) Then
                tcpClientLargeData.Close()
                tcpClientLargeData = Nothing
            End If

            ' Turns error trapping off again so later failures throw normally; the called
            ' functions catch their own.
            On Error GoTo 0

            fnZapaliKomunikacijaEventi()

            If Not fnAuthorizationEventChannel(adminUser, adminPassword) Then
                Return False
            End If

            fnZapaliKomunikacijaLargeData()

            If fnLoadTablesAtStartup() Then

                ' Looks the operator up by the login name in the freshly loaded gdtOperators.
                subFillHideLists(adminUser)

                lngBeaconTimer = Now.Ticks + lngBeaconWaitTime '30sec timeout

                ' The server stays offline until EventPollingThreadFunction starts and marks it
                ' online.
                _system.StateManager.SetServerOffline(_system.ConfigurationManager.ServerItem)

                _eventPollingThread = New Threading.Thread(AddressOf EventPollingThreadFunction)
                _eventPollingThread.Name = "RenreRo.EventPollingThreadFunction"
                ' A background thread does not keep the process alive if Dispose is never called.
                _eventPollingThread.IsBackground = True
                _eventPollingThread.Start()

                _isConnected = True

                Return True

            End If

            Return False

        End Function

        ''' <summary>
        ''' Rebuilds the hide lists and permission flags from the named operator's row. An unknown
        ''' name leaves all five lists empty, so nothing is hidden. It also leaves gintLogin and the
        ''' permission flags unchanged.
        ''' </summary>
        Public Sub subFillHideLists(strOperator As String)

            glistHideDoors.Clear()
            glistHideInputs.Clear()
            glistHideOutputs.Clear()
            glistNoControlDoors.Clear()
            glistNoControlOutpus.Clear()

            ' DataTable filter expressions quote strings with single quotes, so any quote in the
            ' name is doubled: a'b becomes 'a''b'.
            Dim drOperator As DataRow = gdtOperators.Select("Name = '" & Replace(strOperator, "'", "''") & "'").FirstOrDefault

            If Not IsNothing(drOperator) Then

                gintLogin = CInt(drOperator.Item("RedBr"))

                ' Each nonzero Dozvoli byte becomes True. Resize to 50 truncates a longer array or
                ' pads a shorter one with False before the 50 flags are copied into
                ' gblnLoginDozvoli.
                Dim arrDozvoli() As Boolean = Array.ConvertAll(Of Byte, Boolean)(CType(drOperator.Item("Dozvoli"), Byte()), AddressOf ConvertByteToBoolean)
                Array.Resize(arrDozvoli, 50)
                Array.ConstrainedCopy(arrDozvoli, 0, gblnLoginDozvoli, 0, 50)

                glistHideDoors.Clear()
                glistHideInputs.Clear()
                glistHideOutputs.Clear()
                glistNoControlDoors.Clear()
                glistNoControlOutpus.Clear()

                ' Each column holds a comma-separated id list, so "3,7,12" gives 3, 7 and 12.
                ' Integer.Parse accepts surrounding spaces but throws on an empty item, as in
                ' "3,,7", and that stops the remaining lists from being read. Each field receives
                ' a new List instance.
                If drOperator.Item("HideDoors").ToString <> "" Then glistHideDoors = Split(drOperator.Item("HideDoors").ToString, ",").ToList.ConvertAll(Of Integer)(AddressOf Integer.Parse)
                If drOperator.Item("HideInputs").ToString <> "" Then glistHideInputs = Split(drOperator.Item("HideInputs").ToString, ",").ToList.ConvertAll(Of Integer)(AddressOf Integer.Parse)
                If drOperator.Item("HideOutputs").ToString <> "" Then glistHideOutputs = Split(drOperator.Item("HideOutputs").ToString, ",").ToList.ConvertAll(Of Integer)(AddressOf Integer.Parse)
                If drOperator.Item("NoControlDoors").ToString <> "" Then glistNoControlDoors = Split(drOperator.Item("NoControlDoors").ToString, ",").ToList.ConvertAll(Of Integer)(AddressOf Integer.Parse)
                If drOperator.Item("NoControlOutputs").ToString <> "" Then glistNoControlOutpus = Split(drOperator.Item("NoControlOutputs").ToString, ",").ToList.ConvertAll(Of Integer)(AddressOf Integer.Parse)

            End If

        End Sub

        ''' <summary>
        ''' Connects asynchronously and checks Connected every millisecond for up to 30,000,000
        ''' ticks (3 s). On success the stream gets a 3 s read timeout and a 2 s write timeout. On
        ''' failure or an exception, the fields are left Nothing and False is returned.
        ''' </summary>
        Public Function fnZapaliKomunikacijaEventi() As Boolean

            Try

                tcpclientEvents = New TcpClient
                ' 1 MiB receive buffer for the event channel.
                tcpclientEvents.ReceiveBufferSize = 1048576
                tcpclientEvents.BeginConnect(_address, _port, AddressOf OnConnect, tcpclientEvents)

                Dim lngConnectTimer As Long = Now.Ticks + 30000000

                Do
                    Threading.Thread.Sleep(1)
                Loop Until tcpclientEvents.Connected OrElse Now.Ticks > lngConnectTimer

                If Not tcpclientEvents.Connected Then
                    tcpclientEvents.Close()
                    tcpclientEvents = Nothing
                    Return False
                End If

                streamEvents = tcpclientEvents.GetStream
                streamEvents.ReadTimeout = 3000
                streamEvents.WriteTimeout = 2000

                Return True

            Catch
                tcpclientEvents = Nothing
                streamEvents = Nothing
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Sends the login frame, encrypted with the predefined key, and waits for the reply. The
        ''' body is Connection and ClientCredentials, then length-prefixed UTF-8 user, password and
        ''' computer name, the four assembly version parts, and four zero bytes.
        ''' </summary>
        Public Function fnAuthorizationEventChannel(adminUser As String, adminPassword As String) As Boolean

            Try

                glistMessageForServer.Clear()
                glistMessageForServer.Add(CommandForItem.Connection)
                glistMessageForServer.Add(ClientRequest.ClientCredentials)

                Dim arrUser() As Byte = System.Text.Encoding.UTF8.GetBytes(adminUser)
                ' A value longer than 255 UTF-8 bytes overflows CByte. The exception is caught and
                ' the login fails.
                glistMessageForServer.Add(CByte(arrUser.Length))
                glistMessageForServer.AddRange(arrUser)

                Dim arrPassword() As Byte = System.Text.Encoding.UTF8.GetBytes(adminPassword)
                glistMessageForServer.Add(CByte(arrPassword.Length))
                glistMessageForServer.AddRange(arrPassword)

                Dim arrComputer() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Computer.Name)
                glistMessageForServer.Add(CByte(arrComputer.Length))
                glistMessageForServer.AddRange(arrComputer)

                glistMessageForServer.Add(CByte(Me.GetType().Assembly.GetName().Version.Major))
                glistMessageForServer.Add(CByte(Me.GetType().Assembly.GetName().Version.Minor))
                glistMessageForServer.Add(CByte(Me.GetType().Assembly.GetName().Version.Build))
                glistMessageForServer.Add(CByte(Me.GetType().Assembly.GetName().Version.Revision))
                glistMessageForServer.AddRange(BitConverter.GetBytes(0))

                glistMessageForServer = fnCreateMessage(glistMessageForServer, Varijabli.AES_KEY_Predefined)

                streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)

                ' Waits up to 100,000,000 ticks (10 s) for at least the start byte and the length.
                Dim lngAuthorizationTimer As Long = Now.Ticks + 100000000

                Do
                    Threading.Thread.Sleep(1)
                Loop Until tcpclientEvents.Available > 4 OrElse Now.Ticks > lngAuthorizationTimer

                If tcpclientEvents.Available < 5 Then
                    Return False
                End If

                ' No scan is done here, unlike the polling loop: the very first byte must be the
                ' start byte.
                If streamEvents.ReadByte = gStartByte Then

                    streamEvents.Read(arrMessageLength, 0, 4)
                    intMessageLength = BitConverter.ToInt32(arrMessageLength, 0)

                    If intMessageLength > 0 Then

                        ' Allows one 100 ms grace period for the rest of the body and the end byte
                        ' to arrive.
                        If tcpclientEvents.Available < intMessageLength + 1 Then Threading.Thread.Sleep(100)

                        If tcpclientEvents.Available > intMessageLength Then

                            Array.Resize(arrEventFromServer, intMessageLength)
                            streamEvents.Read(arrEventFromServer, 0, intMessageLength)

                            If streamEvents.ReadByte = EndMessageByte Then

                                arrEventFromServer = fnDecrypt(arrEventFromServer, Varijabli.AES_KEY_Predefined)

                                If arrEventFromServer(0) = CommandForItem.Connection Then

                                    Select Case arrEventFromServer(1)
                                        Case ServerResponse.IncorectOperatorNameOrPassword
                                            Return False
                                        Case ServerResponse.AlreadyConnectedToServer
                                            Return False
                                        Case ServerResponse.ConnectedToServer
                                            ' On success, bytes 2–17 become the session key and
                                            ' bytes 18–21 the large-data port. Every other reply
                                            ' code fails the login.
                                            Array.ConstrainedCopy(arrEventFromServer, 2, AESKey, 0, 16)
                                            gintPortLargeData = BitConverter.ToInt32(arrEventFromServer, 18)
                                        Case ServerResponse.VersionMismatch
                                            Return False
                                        Case 14
                                            Return False
                                        Case Else
                                            Return False
                                    End Select

                                Else
                                    Return False
                                End If

                            Else
                                Return False
                            End If

                        Else
                            Return False
                        End If

                    Else
                        Return False
                    End If

                Else
                    Return False
                End If

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Same connect pattern as fnZapaliKomunikacijaEventi, but on the port from the login
        ''' reply. It uses a 104,857,600-byte (100 MiB) receive buffer so whole tables can queue.
        ''' </summary>
        Public Function fnZapaliKomunikacijaLargeData() As Boolean

            Try

                tcpClientLargeData = New TcpClient
                tcpClientLargeData.ReceiveBufferSize = 104857600
                tcpClientLargeData.BeginConnect(_address, gintPortLargeData, AddressOf OnConnect, tcpClientLargeData)

                Dim lngConnectTimer As Long = Now.Ticks + 30000000

                Do
                    Threading.Thread.Sleep(1)
                Loop Until tcpClientLargeData.Connected OrElse Now.Ticks > lngConnectTimer

                If Not tcpClientLargeData.Connected Then
                    tcpClientLargeData.Close()
                    tcpClientLargeData = Nothing
                    Return False
                End If

                streamLargeData = tcpClientLargeData.GetStream
                streamLargeData.ReadTimeout = 3000
                streamLargeData.WriteTimeout = 2000

                Return True

            Catch
                tcpClientLargeData = Nothing
                streamLargeData = Nothing
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Requests the tables one at a time. Each request goes out on the event channel, and its
        ''' reply is read from the large-data channel before the next request is sent. Codes 0–25
        ''' are tried, and only the eight ClientRequest table codes are requested. Any failed read
        ''' returns False at once.
        ''' </summary>
        Public Function fnLoadTablesAtStartup() As Boolean

            Try

                For intTable As Integer = 0 To glistDataTablesFromServer.Count - 1

                    Select Case intTable

                        Case ClientRequest.dtControllers, ClientRequest.dtDepartment, ClientRequest.dtDoors, ClientRequest.dtFI, ClientRequest.dtFO, ClientRequest.dtOperators, ClientRequest.dtReaders, ClientRequest.dtUsers

                            ' The list still holds the previous framed message, so it is cleared
                            ' before each request.
                            glistMessageForServer.Clear()
                            glistMessageForServer.Add(CommandForItem.Datatable)
                            glistMessageForServer.Add(CByte(intTable))

                            ' The users request carries four extra zero bytes after the table
                            ' code.
                            If intTable = ClientRequest.dtUsers Then
                                glistMessageForServer.AddRange(BitConverter.GetBytes(0))
                            End If

                            glistMessageForServer = fnCreateMessage(glistMessageForServer, AESKey)

                            streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)

                            If Not fnReadLargeDataAtStartup() Then
                                Return False
                            End If

                            Threading.Thread.Sleep(1)

                            If gblnDisconnect Then
                                Exit For
                            End If

                    End Select

                Next

                ' A disconnect requested during loading makes the whole load fail.
                Return Not gblnDisconnect

            Catch ex As Exception
                Debug.Print("subLoadTablesAtStartup" & ex.Message)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Reads one table reply. It waits up to 300,000,000 ticks (30 s) for the header. The body
        ''' then gets a 10 s inactivity window that restarts whenever more bytes arrive, so a large
        ''' table keeps loading while data flows. Only Datatable replies are accepted; anything else
        ''' returns False.
        ''' </summary>
        Private Function fnReadLargeDataAtStartup() As Boolean

            Try

                Dim lngLargeDataTimer As Long = Now.Ticks + 300000000

                Do
                    Threading.Thread.Sleep(1)
                Loop Until tcpClientLargeData.Available > 4 OrElse Now.Ticks > lngLargeDataTimer

                If tcpClientLargeData.Available < 5 Then
                    Return False
                End If

                ' The first byte must be the start byte; this channel does no resynchronizing
                ' scan.
                If streamLargeData.ReadByte = gStartByte Then

                    streamLargeData.Read(arrMessageLengthLargeData, 0, 4)
                    intMessageLengthLargeData = BitConverter.ToInt32(arrMessageLengthLargeData, 0)

                    If intMessageLengthLargeData > 0 Then

                        lngLargeDataTimer = Now.Ticks + 100000000

                        Dim intArrivedData As Integer = tcpClientLargeData.Available

                        Do
                            Threading.Thread.Sleep(1)

                            If Not (intArrivedData = tcpClientLargeData.Available) Then
                                intArrivedData = tcpClientLargeData.Available
                                lngLargeDataTimer = Now.Ticks + 100000000
                            End If

                        Loop Until (tcpClientLargeData.Available > intMessageLengthLargeData) OrElse (Now.Ticks > lngLargeDataTimer) OrElse gblnDisconnect

                        If gblnDisconnect Then
                            Return False
                        End If

                        ' Needs the body plus the end byte, as on the event channel.
                        If tcpClientLargeData.Available > intMessageLengthLargeData Then

                            Array.Resize(arrEventFromServerLargeData, intMessageLengthLargeData)
                            streamLargeData.Read(arrEventFromServerLargeData, 0, intMessageLengthLargeData)

                            If streamLargeData.ReadByte = EndMessageByte Then

                                arrEventFromServerLargeData = fnDecrypt(arrEventFromServerLargeData, AESKey)

                                Select Case arrEventFromServerLargeData(0)
                                    Case CommandForItem.Datatable
                                        Return fnObrabotiDatatableRecieved()
                                End Select

                            End If

                        End If

                    End If

                End If

                Return False

            Catch ex As Exception
                Debug.Print(Now.ToString & " frmKomunikacija/fnReadLargeDataAtStartup/Exception " & ex.Message & ", arrEventFromServer(0) = " & arrEventFromServerLargeData(0).ToString & ", arrEventFromServer(1) = " & arrEventFromServerLargeData(1).ToString)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Byte 1 is the table code, bytes 2–5 the compressed size, and the compressed table starts
        ''' at byte 6. The deserialized table replaces the matching gdt field. Unknown codes are
        ''' accepted and discarded with True, and a table that fails to deserialize returns False.
        ''' </summary>
        Public Function fnObrabotiDatatableRecieved() As Boolean

            Dim dtTable As New DataTable

            Try

                Dim intTable As Integer = arrEventFromServerLargeData(1)
                ' A VB array declared with upper bound N has N+1 elements, and that many bytes are
                ' copied from offset 6.
                Dim arrData(BitConverter.ToInt32(arrEventFromServerLargeData, 2)) As Byte

                Array.ConstrainedCopy(arrEventFromServerLargeData, 6, arrData, 0, arrData.Length)

                dtTable = fnDeSerializeAndDeCompressDATATABLE(arrData)

                If Not IsNothing(dtTable) Then

                    Select Case intTable
                        Case ClientRequest.dtControllers
                            gdtControlers = dtTable
                        Case ClientRequest.dtDepartment
                            gdtDepartments = dtTable
                        Case ClientRequest.dtDoors
                            gdtDoors = dtTable
                        Case ClientRequest.dtFI
                            gdtFI = dtTable
                        Case ClientRequest.dtFO
                            gdtFO = dtTable
                        Case ClientRequest.dtOperators
                            gdtOperators = dtTable
                        Case ClientRequest.dtReaders
                            gdtReaders = dtTable
                        Case ClientRequest.dtUsers
                            gdtUsers = dtTable
                        Case Else
                            dtTable = Nothing
                            Return True
                    End Select

                    arrData = Nothing
                    dtTable.Dispose()
                    dtTable = Nothing

                    Return True

                End If

                dtTable = Nothing

                Return False

            Catch ex As Exception
                dtTable = Nothing
                Debug.Print(Now.ToString & " frmKomunikacija/fnObrabotiDatatableRecieved/Exception: " & ex.Message & ", arrEventFromServerLargeData(1) = " & arrEventFromServerLargeData(1).ToString)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Callback for BeginConnect on either channel. It finishes the connect only when the
        ''' socket reports connected. It skips a client whose Client is already Nothing because it
        ''' was closed after a timeout.
        ''' </summary>
        Private Sub OnConnect(AR As IAsyncResult)

            Dim tcpClientConnecting As TcpClient = TryCast(AR.AsyncState, TcpClient)

            If Not IsNothing(tcpClientConnecting.Client) Then
                If tcpClientConnecting.Connected Then tcpClientConnecting.EndConnect(AR)
            End If

        End Sub

        ''' <summary>
        ''' Sends DisconnectFromServer and waits 100 ms for it to go out. Then it closes both
        ''' channels and clears the login state. Under On Error Resume Next, any failing step is
        ''' skipped, such as a send on a closed socket.
        ''' </summary>
        Friend Sub subDisconnect()

            On Error Resume Next

            If gblnKRAJ Then
                Exit Sub
            End If

            glistMessageForServer.Clear()
            glistMessageForServer.Add(CommandForItem.Connection)
            glistMessageForServer.Add(ClientRequest.DisconnectFromServer)
            fnSendCommandToServer()

            Threading.Thread.Sleep(100)

            If Not IsNothing(streamEvents) Then
                streamEvents.Close()
                streamEvents = Nothing
            End If

            If Not IsNothing(tcpclientEvents) Then
                tcpclientEvents.Close()
                tcpclientEvents = Nothing
            End If

            If Not IsNothing(streamLargeData) Then
                streamLargeData.Close()
                streamLargeData.Dispose()
                streamLargeData = Nothing
            End If

            If Not IsNothing(tcpClientLargeData) Then
                tcpClientLargeData.Close()
                tcpClientLargeData = Nothing
            End If

            ' Resets the abort flag so the next Connect can load tables.
            gblnDisconnect = False

            ' Covers all 51 flags, including index 50, which subFillHideLists never sets.
            For i As Integer = 0 To 50
                gblnLoginDozvoli(i) = False
            Next

            gintLogin = 0

            ' Only these four tables are dropped. A handler that reaches one of them before the
            ' next Connect throws, and its Catch discards the message.
            gdtUsers = Nothing
            gdtReaders = Nothing
            gdtDoors = Nothing
            gdtControlers = Nothing

            GC.Collect()

        End Sub

        ''' <summary>
        ''' Frames the command already built in glistMessageForServer with the session key and
        ''' writes it to the event channel. The list is left holding the framed bytes, so callers
        ''' clear it and add the command and request bytes just before calling.
        ''' </summary>
        Public Function fnSendCommandToServer() As Boolean

            Try

                glistMessageForServer = fnCreateMessage(glistMessageForServer, AESKey)

                streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)

                Return True

            Catch ex As Exception
                ' A failed write zeroes the beacon deadline, so the polling loop treats the server
                ' as lost on its next pass.
                lngBeaconTimer = 0
                Return False
            End Try

        End Function

#End Region

    End Class
End Namespace
