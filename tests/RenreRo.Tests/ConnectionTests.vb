''' <summary>Connecting, reconnecting and disconnecting, and the operator's command permissions and lists, each through its own connection.</summary>
Public Class ConnectionTests

    <Fact>
    Public Sub Connects_reports_the_state_and_Disconnect_logs_out()
        ' Connecting has already called Connect, so the test only waits for the connected event
        ' from the server element "S" before it checks anything.
        Using server As New StandInServer(), host = HostSide.Connecting(server.Server.Port, "admin", "admin123")
            host.WaitForEvent("MELNEZO_SystemConnected", "S")
            ' The array keeps the order in which the host received the events, so this checks that
            ' exactly these two ACEvents arrived, in this order.
            Dim connectionEvents = host.Reports(Of ACEvent)().Select(Function(e) e.EventTypeId).ToArray()
            Assert.Equal({"MELNEZO_SystemConnecting", "MELNEZO_SystemConnected"}, connectionEvents)
            Assert.Equal({"ServerConnected"}, host.System.StateManager.GetStates({"S"}).Single().StateTypeIds)

            host.System.ConnectionManager.Disconnect()
            server.WaitForOutput("logout admin")
            ' After Disconnect, a command gives a result with the ClientInstanceIsNull message
            ' instead of throwing.
            Assert.Equal(Resources.ClientInstanceIsNull, host.System.CommandManager.ExecuteCommand("D1", "Command12").Message)

            ' Disconnect while the worker is logging in ends the worker and its client too.
            Dim connecting As New Threading.ManualResetEventSlim()
            ' The handler is added before Connect so the connecting event cannot be missed. Events
            ' come in batches, so it tests each batch with Any.
            AddHandler host.System.EventManager.EventsOccurred, Sub(sender, events) If events.Any(Function(e) e.EventTypeId = "MELNEZO_SystemConnecting") Then connecting.Set()
            host.System.ConnectionManager.Connect()
            Assert.True(connecting.Wait(10000))
            ' Disconnect runs on a pool thread so that a hang shows up as a failed 20-second wait
            ' instead of a test that blocks forever.
            Assert.True(Threading.Tasks.Task.Run(AddressOf host.System.ConnectionManager.Disconnect).Wait(20000), "Disconnect did not return")
            Assert.Equal(Resources.ClientInstanceIsNull, host.System.CommandManager.ExecuteCommand("D1", "Command12").Message)
        End Using
    End Sub

    <Fact>
    Public Sub A_wrong_password_gives_no_connection()
        Using server As New StandInServer(), host = HostSide.Connecting(server.Server.Port, "admin", "wrong1")
            server.WaitForOutput("login refused for admin")
            ' A refused login leaves the system waiting, so GetConfiguration fails with
            ' WaitingForConnectionToBeEstablished. When Connect was never called, PluginTests
            ' shows the message is UnableToEstablishConnection.
            Dim failure = Assert.Throws(Of InvalidOperationException)(Sub() host.System.ConfigurationManager.GetConfiguration())
            Assert.Equal(Resources.WaitingForConnectionToBeEstablished, failure.Message)
            Assert.DoesNotContain(host.Reports(Of ACEvent)(), Function(e) e.EventTypeId = "MELNEZO_SystemConnected")
        End Using
    End Sub

    <Fact>
    Public Sub A_failed_login_closes_its_connection()
        ' Port 0 lets the operating system pick a free loopback port, and the test reads that port
        ' back from LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' The client's Connect fails on an answer that is no frame, and the worker drops the client.
        Using host = HostSide.Connecting(CType(listener.LocalEndpoint, Net.IPEndPoint).Port, "admin", "admin123"), accepted = listener.AcceptTcpClient()
            ' Only one connection is accepted; the listener stops right after it.
            listener.Stop()
            ' With a 10-second receive timeout, a client that never closes makes Read throw, which
            ' fails the test instead of hanging it.
            accepted.ReceiveTimeout = 10000
            Dim stream = accepted.GetStream()
            Dim buffer(4095) As Byte
            stream.Read(buffer, 0, buffer.Length)
            ' Five zero bytes are written back as the answer to the client's first message. That
            ' message is read but never checked.
            stream.Write(New Byte(4) {}, 0, 5)
            ' Read returns 0 only once the client has closed its end, so the test passes only if
            ' the failed login closes the socket.
            While stream.Read(buffer, 0, buffer.Length) > 0
            End While
        End Using
    End Sub

    <Fact>
    Public Sub Reconnects_when_the_server_goes_silent()
        ' The first server is not in a Using block because the test disposes it in the middle.
        Dim first As New StandInServer()
        Dim port = first.Server.Port
        Using host = HostSide.Connecting(port, "admin", "admin123")
            host.WaitForEvent("MELNEZO_SystemConnected", "S")
            first.Dispose()
            Using second As New StandInServer(port)
                ' Old reports are cleared so the waits below only see what happens after the first
                ' server stopped.
                host.Clear()
                ' The host gets up to 45 seconds to notice the silent server and start connecting
                ' again.
                host.WaitFor(Of ACEvent)(Function(e) e.EventTypeId = "MELNEZO_SystemConnecting", 45)
                host.WaitForState("S", "ServerConnectionFailed")
                host.WaitFor(Of ACEvent)(Function(e) e.EventTypeId = "MELNEZO_SystemConnected", 15)
                second.WaitForOutput("login admin")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Operator_lists_refuse_and_hide_until_the_server_changes_the_operator()
        Using server As New StandInServer(), host = HostSide.Connecting(server.Server.Port, "guard", "guard123")
            host.WaitForEvent("MELNEZO_SystemConnected", "S")
            host.System.ConfigurationManager.GetConfiguration()
            Dim commands = host.System.CommandManager

            ' A refusal message ends with the element's name. This is why the configuration is
            ' fetched first.
            Assert.Equal(Resources.OperatorNoPermissionDoor & "Side door", commands.ExecuteCommand("D2", "Command12").Message)
            Assert.Equal(Resources.OperatorNoPermissionOutput & "Gate", commands.ExecuteCommand("C1", "Activate Output 2").Message)
            server.Send("event 129 2 3")
            server.Send("event 129 1 1")
            ' The D1 event is sent after the other one. Once it arrives, the earlier event has had
            ' its chance, so its absence shows it was hidden.
            host.WaitForEvent("Event129", "D1")
            Assert.DoesNotContain(host.Reports(Of ACEvent)(), Function(e) e.SourceId = "D3")

            ' Clearing both lists reaches the plug-in asynchronously, so the command below is
            ' retried until it succeeds.
            server.Send("operator guard NoControlDoors= HideDoors=")
            Assert.True(HostSide.Eventually(Function() commands.ExecuteCommand("D2", "Command12").Success, 10))
            server.WaitForOutput("door 2 command 12")
            server.Send("event 129 2 3")
            host.WaitForEvent("Event129", "D3")

            ' An empty Dozvoli list makes every command fail with OperatorNoPermissionSystem,
            ' whether it is for a door or for an output.
            server.Send("operator guard Dozvoli=")
            Assert.True(HostSide.Eventually(Function() commands.ExecuteCommand("D1", "Command12").Message = Resources.OperatorNoPermissionSystem, 10))
            Assert.Equal(Resources.OperatorNoPermissionSystem, commands.ExecuteCommand("C2", "Activate Output 1").Message)
        End Using
    End Sub

End Class
