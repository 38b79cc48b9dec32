' Keeps one client connection to the access control server alive on a background worker thread and
' sends door and output commands through that client. Connect starts the worker, which reads the
' shared state once a second and moves through Connecting, Connected, Reconnecting, Disconnecting
' and Shutdown, creating or disposing the client as it goes. ChangeState and the worker share the
' state under one lock. GetClientInstance reads the client reference under a second lock, and
' InternalDisconnect releases it under that lock. While connected, each pass reloads the
' credential holder cache from the client's tables. Disconnect sets Shutdown, waits for the worker
' to end and then empties that cache.
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Managers
Public Class ConnectionManager
    Inherits ACConnectionManager

    ''' <summary>
    ''' Shutdown is left only through Connecting (see ChangeState), and the worker never stays in
    ''' Disconnected, turning it into Reconnecting on its next pass.
    ''' </summary>
    Public Enum ConnectionState
        Disconnected
        Disconnecting
        Connecting
        Connected
        Reconnecting
        Shutdown
    End Enum

    ''' <summary>
    ''' Nothing until ConnectToServer succeeds, and Nothing again after InternalDisconnect.
    ''' </summary>
    Private _MELNEZO_Client As Plugin.MELNEZO_Client    'main object for server comunication
    Private _system As Plugin.ISystem
    Private _connectionState As ConnectionState = ConnectionState.Disconnected
    ''' <summary>
    ''' _stateLock orders state changes against the worker's read of the state, and _clientLock
    ''' covers reading and disposing the client.
    ''' </summary>
    Private _stateLock As New Object
    Private _clientLock As New Object

    Friend Sub New(accessControlSystem As Plugin.ISystem)
        _system = accessControlSystem
    End Sub

    Friend Sub Close()
        Disconnect()
    End Sub

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return _connectionState = ConnectionState.Connected
        End Get
    End Property

    Public ReadOnly Property CurrentConnectionState() As ConnectionState
        Get
            Return _connectionState
        End Get
    End Property

    Private _connectionThread As System.Threading.Thread

    Public Overrides Sub Connect()
        ' A call while a worker exists changes nothing; only Disconnect clears the thread field,
        ' so Connect then Disconnect then Connect starts a fresh worker.
        If _connectionThread IsNot Nothing Then
            Return
        End If
        ' The state is set before the thread starts, which also lifts an earlier Shutdown, so the
        ' worker's first pass tries to connect.
        ChangeState(ConnectionState.Connecting)
        _connectionThread = New System.Threading.Thread(AddressOf ConnectionThreadFunction)
        _connectionThread.Name = "MELNEZO ConnectionManager"
        ' A background thread doesn't keep the process alive on exit.
        _connectionThread.IsBackground = True
        _connectionThread.Start()
    End Sub

    Public Overrides Sub Disconnect()
        ' With Shutdown set, the worker's next pass disposes the client and returns, so Join may
        ' wait about one sleep interval plus any connect attempt in progress.
        ChangeState(ConnectionState.Shutdown)
        If _connectionThread IsNot Nothing Then
            _connectionThread.Join()
            _connectionThread = Nothing
        End If

        ' This runs only after the worker has ended, so no Connected pass can refill the cache
        ' afterwards.
        _system.CredentialHolderManager.Stop()
    End Sub

    Friend Function GetClientInstance() As Plugin.MELNEZO_Client
        SyncLock _clientLock
            Return _MELNEZO_Client
        End SyncLock
    End Function
    Private Sub ChangeState(newState As ConnectionState)
        SyncLock _stateLock
            ' Only Connect leaves Shutdown, so a worker or client that read an earlier state can't
            ' undo a Disconnect that is waiting for the worker to end.
            If _connectionState = ConnectionState.Shutdown AndAlso newState <> ConnectionState.Connecting Then Return
            Debug.WriteLine("MELNEZO ConnectionManager state change " + _connectionState.ToString() + " -> " + newState.ToString())

            _connectionState = newState

        End SyncLock
    End Sub

    ''' <summary>
    ''' Each pass acts on one snapshot of the state; a change made meanwhile by ChangeState is
    ''' handled on the next pass, one second later.
    ''' </summary>
    Private Sub ConnectionThreadFunction()

        ' Starting from Disconnected means the first pass in any other state notifies the event
        ' manager.
        Dim previousLoopState As ConnectionState = ConnectionState.Disconnected
        While True

            Dim currentState As ConnectionState

            SyncLock _stateLock
                currentState = _connectionState
            End SyncLock
            Try
                ' Listeners are told only when the state differs from the previous pass, and never
                ' for Shutdown; passes in Connecting, Connecting, Connected notify on the first
                ' and third.
                If Not currentState = ConnectionState.Shutdown AndAlso currentState <> previousLoopState Then
                    _system.EventManager.OnServerConnectionStateChanged()
                End If
                Select Case currentState
                    Case ConnectionState.Connecting
                        If (ConnectToServer()) Then
                            ChangeState(ConnectionState.Connected)
                        Else
                            'try again in one second
                        End If
                    Case ConnectionState.Connected

                        ' Start clears and refills the cache, so while Connected it is rebuilt
                        ' from the client's tables once a second until the state changes.
                        _system.CredentialHolderManager.Start(_MELNEZO_Client.gdtUsers, _MELNEZO_Client.gdtDepartments)
                    Case ConnectionState.Disconnected
                        ChangeState(ConnectionState.Reconnecting)

                    Case ConnectionState.Disconnecting
                        ' Disposes the client; the Disconnected state set next becomes
                        ' Reconnecting on the following pass.
                        InternalDisconnect()

                        ChangeState(ConnectionState.Disconnected)
                    Case ConnectionState.Reconnecting
                        ' The old client is disposed before ConnectToServer creates a new one.
                        InternalDisconnect()
                        If (ConnectToServer()) Then
                            ChangeState(ConnectionState.Connected)
                        Else
                            'try again in one second
                        End If
                    Case ConnectionState.Shutdown
                        InternalDisconnect()
                        ' Ending the thread here is what lets Disconnect's Join return.
                        Return
                End Select
            Catch exception As Exception
                ' Any exception is logged and the state is left as it was, so the same step runs
                ' again on the next pass.
                Debug.WriteLine("MELNEZO ConnectionThread exception, newState=" + currentState.ToString() + " currentState=" + previousLoopState.ToString() + " exception=" + exception.Message)
                'just ignore and retry
            End Try
            ' Updated even after an exception, so a state that keeps failing notifies listeners
            ' only once.
            previousLoopState = currentState

            System.Threading.Thread.Sleep(1000)
        End While
    End Sub

    Private Sub InternalDisconnect()
        SyncLock _clientLock
            If _MELNEZO_Client IsNot Nothing Then
                _MELNEZO_Client.Dispose()
                _MELNEZO_Client = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Connects with the configured admin user and password. On success the client becomes the
    ''' current one, otherwise it is disposed. If CreateClient returns Nothing, the call on it
    ''' throws into the same catch and the result is False.
    ''' </summary>
    Private Function ConnectToServer() As Boolean
        Try
            Dim client As Plugin.MELNEZO_Client
            client = CreateClient()
            If client.Connect(_system.ConfigurationManager.AdminUser, _system.ConfigurationManager.AdminPassword) Then
                _MELNEZO_Client = client
                Return True
            End If
            client.Dispose()
        Catch exception As Exception
            ACUtil.Log(True, "RenreRo", exception.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Logs the constructor's failure and returns Nothing instead of throwing.
    ''' </summary>
    Private Function CreateClient() As Plugin.MELNEZO_Client
        Try
            Return New Plugin.MELNEZO_Client(_system, _system.ConfigurationManager.Address, _system.ConfigurationManager.Port)
        Catch ex As Exception
            ACUtil.Log(True, "RenreRo", "MELNEZO_Client failure " + ex.Message)
        End Try
        Return Nothing
    End Function

    Friend Sub subMELNEZO_Client_Disconnected()
        ' ChangeState ignores this once Disconnect has set Shutdown.
        ChangeState(ConnectionState.Reconnecting)

        Debug.WriteLine("MELNEZO_Client disconnected")
    End Sub

    ''' <summary>
    ''' Checks in order that a client exists, that the login permission at index 8 is granted and
    ''' that the door isn't in the client's no-control list, then sends a six-byte message: item
    ''' code, command byte, four bytes of door number.
    ''' </summary>
    Friend Function ExecuteDoorCommand(doorId As String, command As String) As ACCommandResult
        Try

            Dim client = GetClientInstance()
            If client Is Nothing Then
                Return New ACCommandResult(False, Resources.ClientInstanceIsNull)
            End If
            If client.gblnLoginDozvoli(8) = False Then
                Return New ACCommandResult(False, Resources.OperatorNoPermissionSystem)
            End If

            ' Drops the first character of the id, so "X12" gives 12.
            Dim intDoorId = CInt(Right(doorId, Len(doorId) - 1))
            If client.glistNoControlDoors.Contains(intDoorId) Then
                Dim strDoorName = Resources.UnknownDoor
                Dim door = _system.ConfigurationManager.LookupItem(Of Plugin.DoorItem)(doorId)
                If door IsNot Nothing Then
                    strDoorName = door.Name
                End If
                Return New ACCommandResult(False, Resources.OperatorNoPermissionDoor + strDoorName)
            End If

            ' Both command methods build their message in this buffer on the client, so it is
            ' emptied first.
            client.glistMessageForServer.Clear()
            client.glistMessageForServer.Add(CommandForItem.Door)
            ' Characters 8 and 9 of the command are parsed as a byte; if they are "05" the byte is
            ' 5.
            client.glistMessageForServer.Add(CByte(Mid(command, 8, 2)))
            ' Four bytes in BitConverter's native byte order.
            client.glistMessageForServer.AddRange(System.BitConverter.GetBytes(intDoorId))
            If Not client.fnSendCommandToServer Then
                Return New ACCommandResult(False, Resources.ErrorSendingDoorCommand)
            End If


            Return New ACCommandResult(True)
        Catch ex As Exception
            ACUtil.Log(True, "RenreRo", "Door command exception=" + ex.Message)
            Return New ACCommandResult(False, Resources.ExecuteDoorCommandException + ex.Message)
        End Try
    End Function

    Friend Function ExecuteOutputCommand(ControllerId As String, command As String) As ACCommandResult
        Try
            Dim client = GetClientInstance()
            If client Is Nothing Then
                Return New ACCommandResult(False, Resources.ClientInstanceIsNull)
            End If
            If client.gblnLoginDozvoli(8) = False Then
                Return New ACCommandResult(False, Resources.OperatorNoPermissionSystem)
            End If

            ' Only the last character is kept, so "Enable Output 3" gives "3"; the Like patterns
            ' below also accept a single digit only.
            Dim intFo = Right(command, 1)
            ' Drops the first character, so "X7" gives "7".
            Dim intCo = Right(ControllerId, ControllerId.Length - 1)

            ' The filter text becomes, for example, "Controller = 7 AND FO = 3"; FirstOrDefault
            ' gives Nothing when no row matches.
            Dim rowFO = client.gdtFO.Select("Controller = " + intCo + " AND FO = " + intFo).FirstOrDefault
            If IsNothing(rowFO) Then
                Return New ACCommandResult(False, Resources.OutputNotFound + intCo + "/" + intFo)
            End If

            ' The message carries RedBr, not the output number, and the no-control list is checked
            ' against it too.
            Dim intRedBr = CInt(rowFO("RedBr"))
            If client.glistNoControlOutpus.Contains(intRedBr) Then
                Return New ACCommandResult(False, Resources.OperatorNoPermissionOutput + rowFO("Name").ToString)
            End If

            client.glistMessageForServer.Clear()
            client.glistMessageForServer.Add(CommandForItem.Output)
            ' The command name is checked only after the permission checks. An unknown command
            ' returns with the output code already in the buffer, which the next command clears.
            If command Like "Enable Output #" Then
                client.glistMessageForServer.Add(ClientRequest.OutputEnable)
            ElseIf command Like "Disable Output #" Then
                client.glistMessageForServer.Add(ClientRequest.OutputDisable)
            ElseIf command Like "Activate Output #" Then
                client.glistMessageForServer.Add(ClientRequest.OutputActivate)
            Else
                Return New ACCommandResult(False, Resources.UnknownCommand + command)
            End If
            ' The message ends up as item code, action code, then RedBr's four bytes.
            client.glistMessageForServer.AddRange(System.BitConverter.GetBytes(intRedBr))
            If Not client.fnSendCommandToServer Then
                Return New ACCommandResult(False, "Error sending output command")
            End If

            Return New ACCommandResult(True)
        Catch ex As Exception
            ACUtil.Log(True, "RenreRo", "Output command exception=" + ex.Message)
            Return New ACCommandResult(False, Resources.ExecuteOutputCommandException + ex.Message)
        End Try
    End Function

End Class
End Namespace
