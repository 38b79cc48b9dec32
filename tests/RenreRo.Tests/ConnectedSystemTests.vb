Imports RenreRo.Plugin

''' <summary>Configuration, states, events, commands and credential holders through one system connected to the stand-in as admin.</summary>
Public Class ConnectedSystemTests
    Implements IClassFixture(Of ConnectedSystem)

    Private ReadOnly _server As ConnectedSystem
    Private ReadOnly _host As HostSide

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test but hands each one the same
    ''' fixture, so the connection and the host side persist from test to test, and Clear runs again
    ''' before each test.
    ''' </summary>
    Public Sub New(fixture As ConnectedSystem)
        _server = fixture
        _host = fixture.Host
        _host.Clear()
    End Sub

    <Fact>
    Public Sub Configuration_comes_from_the_server_tables()
        Dim configuration = _host.System.ConfigurationManager.GetConfiguration()
        ' Maps each element id to its parent id, so the whole tree is checked at once: the root S
        ' has an empty parent, controllers C1 and C2 sit under S, doors under their controller (D1
        ' and D2 under C1, D3 under C2), and readers under their door.
        Dim parents = configuration.Elements.ToDictionary(Function(e) e.Id, Function(e) e.ParentId)
        Assert.Equal(New Dictionary(Of String, String) From {
            {"S", ""}, {"C1", "S"}, {"C2", "S"}, {"D1", "C1"}, {"D2", "C1"}, {"D3", "C2"}, {"R1", "D1"}, {"R2", "D1"}, {"R3", "D2"}, {"R4", "D3"}}, parents)
        Assert.Equal("Warehouse door", configuration.Elements.Single(Function(e) e.Id = "D3").Name)

        Dim types = configuration.ElementTypes.ToDictionary(Function(t) t.Id)
        Assert.Equal({"Command12"}, types(TypeId.Door).CommandTypes.Select(Function(c) c.Id))
        Assert.Contains(types(TypeId.Door).StateTypes, Function(s) s.Id = "DoorForcedOpen")
        Assert.Equal({"Activate Output 1", "Activate Output 2"}, types(TypeId.DoorController).CommandTypes.Select(Function(c) c.Id))
        Assert.Contains(types(TypeId.AccessPoint).EventTypes, Function(e) e.Id = "Event50")
        Assert.Contains(types(TypeId.Server).StateTypes, Function(s) s.Id = "ServerConnected")

        ' The host-side configuration links items both ways, so D3 reaches its parent C2 upward
        ' and its single reader R4 downward.
        Dim door = _host.Configuration.LookupItem(Of DoorItem)("D3")
        Assert.Equal("C2", door.Parent.Id)
        Assert.Equal("R4", door.Children.Single().Id)

        ' A table or row message that holds another type is not deserialized.
        Dim client As New MELNEZO_Client(Nothing, "", 0)
        Assert.Null(client.fnDeSerializeAndDeCompressDATATABLE(Zipped(New DeserializedProbe())))
        Assert.Null(client.fnDeSerializeAndDeCompressDATAROW(Zipped(New Object() {1, New DeserializedProbe()}), New DataTable()))
        Assert.False(DeserializedProbe.Made)
    End Sub

    Private Shared Function Zipped(graph As Object) As Byte()
        ' The inner Using must close the GZipStream before ToArray, so that its buffered data and
        ' gzip footer reach the memory stream. ToArray still works after the outer stream is
        ' closed.
        Using data As New IO.MemoryStream()
            Using zip As New IO.Compression.GZipStream(data, IO.Compression.CompressionMode.Compress)
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(zip, graph)
            End Using
            Return data.ToArray()
        End Using
    End Function

    <Serializable>
    Public Class DeserializedProbe
        ''' <summary>
        ''' Shared, so it survives the instance that the formatter would build. Only the
        ''' OnDeserialized callback sets it, and the formatter calls that callback only after it has
        ''' rebuilt a probe.
        ''' </summary>
        Friend Shared Made As Boolean

        <Runtime.Serialization.OnDeserialized>
        Private Sub Deserialized(context As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    <Fact>
    Public Sub GetStates_gives_the_states_of_the_status_answer()
        _server.Send("status")
        ' Waiting for one state of the answer shows that the status line has been processed before
        ' GetStates reads the states.
        _host.WaitForState("C1", "DoorControllerConnected")
        Dim states = _host.System.StateManager.GetStates({"S", "C2", "D1", "D3"}).ToDictionary(Function(s) s.Id, Function(s) s.StateTypeIds.ToArray())
        Assert.Equal({"ServerConnected"}, states("S"))
        Assert.Equal({"DoorControllerConnected"}, states("C2"))
        ' Door states list the lock state before the open state, and this order is asserted as it
        ' stands.
        Assert.Equal({"DoorLocked", "DoorClosed"}, states("D1"))
        Assert.Equal({"DoorUnlocked", "DoorOpen"}, states("D3"))
    End Sub

    <Fact>
    Public Sub Door_event_raises_its_event_and_changes_the_door_state()
        ' Event129 lands on D1 and adds DoorForcedOpen to D1's lock and open states, which stay in
        ' force. The message is the resource text alone, and the time must fall within a minute of
        ' the clock here.
        _server.Send("event 129 1 1")
        Dim ev = _host.WaitForEvent("Event129", "D1")
        Assert.Equal(Resources.Event129, ev.Message)
        Assert.Equal(DateTime.Now, ev.Time, TimeSpan.FromMinutes(1))
        Assert.Equal({"DoorLocked", "DoorOpen", "DoorForcedOpen"}, _host.WaitForState("D1", "DoorForcedOpen").StateTypeIds)
    End Sub

    <Fact>
    Public Sub Access_events_name_the_holder_or_the_card_and_granted_access_unlocks_the_door()
        _server.Send("event 50 1 2 1 0 3")
        ' The holder is named in TriggerIds by its id with a U prefix. The granted access also
        ' turns D2, the door of reader R3, to DoorUnlocked.
        Assert.Equal({"U1"}, _host.WaitForEvent("Event50", "R3").TriggerIds)
        _host.WaitForState("D2", "DoorUnlocked")

        ' The same line shape with card number 12345 in place of a holder gives an event with no
        ' trigger, and the card number appears only as a property.
        _server.Send("event 57 1 2 0 12345 3")
        Dim unknownCard = _host.WaitForEvent("Event57", "R3")
        Assert.Empty(unknownCard.TriggerIds)
        Assert.Contains(unknownCard.Properties, Function(p) p.Key = Resources.Property_CardNr AndAlso p.Value = "12345")
    End Sub

    <Fact>
    Public Sub Input_output_fire_reader_and_controller_events_reach_the_host()
        ' All lines are sent before any wait, so each wait below must find its event whatever
        ' order the reports arrive in.
        For Each line In {"event 134 1 0 0 0 0 1 0", "event 139 1 0 0 0 0 0 2", "event 180 2 0 0 0 0 2 0", "event 182 2 3 0 0 4", "event 184 2", "event 1 1"}
            _server.Send(line)
        Next
        ' The expected ids join the event number with a digit of the line, 134 with 1 giving
        ' Event1341 and 139 with 2 giving Event1392. The message appends the name after " - ".
        Assert.Equal(Resources.Event1341 & " - Exit button", _host.WaitForEvent("Event1341", "C1").Message)
        Assert.Equal(Resources.Event1392 & " - Gate", _host.WaitForEvent("Event1392", "C1").Message)
        Assert.Equal(Resources.Event180, _host.WaitForEvent("Event180", "C2").Message)
        _host.WaitForEvent("Event182", "R4")
        _host.WaitForEvent("Event184", "C2")
        _host.WaitForEvent("Event1", "C1")
    End Sub

    <Fact>
    Public Sub Controllers_go_offline_and_online()
        ' Taking controller 2 offline raises Event41001 on C2, marks C2 as failed, and sets its
        ' door D3 to an unknown lock state. Bringing it back online raises Event41002 and restores
        ' the connected state.
        _server.Send("controller 2 offline")
        Assert.Equal(Resources.Event41001, _host.WaitForEvent("Event41001", "C2").Message)
        _host.WaitForState("C2", "DoorControllerConnectionFailed")
        _host.WaitForState("D3", "DoorLockStateUnknown")
        _server.Send("controller 2 online")
        _host.WaitForEvent("Event41002", "C2")
        _host.WaitForState("C2", "DoorControllerConnected")

        _server.Send("portal 1 offline")
        _host.WaitForEvent("Event41001", "C1")

        ' A door that the plug-in does not know leaves the controllers of the status answer in force.
        _host.Clear()
        ' A configuration with no element types and every element but D2 is loaded. The status
        ' answer still holds a row for D2, and C1 must still be marked connected.
        Dim withoutD2 = New ACConfiguration({}, _host.System.ConfigurationManager.GetConfiguration().Elements.Where(Function(e) e.Id <> "D2").ToArray())
        _host.Configuration.LoadConfiguration(withoutD2)
        _server.Send("status")
        _host.WaitForState("C1", "DoorControllerConnected")
        ' No assertion follows. The call only has to return without throwing after the reduced
        ' configuration was loaded.
        _host.System.ConfigurationManager.GetConfiguration()
    End Sub

    <Fact>
    Public Sub Hardware_communication_stops_and_starts()
        _server.Send("hardware stop")
        Assert.Equal(Resources.HardwareCommunicationStopped, _host.WaitForEvent("HardwareCommunicationStopped", "S").Message)
        _host.WaitForState("S", "ServerConnectionFailed")
        _server.Send("hardware start")
        _host.WaitForEvent("HardwareCommunicationStarted", "S")
        _host.WaitForState("S", "ServerConnected")
    End Sub

    <Fact>
    Public Sub Controller_door_and_reader_changes_report_a_configuration_change()
        For Each line In {"changed controller 1", "changed door 2 Back door", "changed reader 3"}
            _server.Send(line)
        Next
        ' Polls until exactly three SystemConfigurationChanged events have been reported, one for
        ' each changed line.
        Assert.True(HostSide.Eventually(Function() _host.Reports(Of ACEvent)().Count(Function(e) e.EventTypeId = "SystemConfigurationChanged") = 3, 10))
    End Sub

    <Fact>
    Public Sub Door_commands_reach_the_server()
        ' Door D1 and type Command12 reach the server as door 1 and command 12. A command type
        ' that the plug-in does not know fails with the resource text followed by the type id.
        Assert.True(_host.System.CommandManager.ExecuteCommand("D1", "Command12").Success)
        _server.WaitForOutput("door 1 command 12")
        Assert.True(_host.System.CommandManager.ExecuteCommand("D3", "Command14").Success)
        _server.WaitForOutput("door 3 command 14")

        Dim unknown = _host.System.CommandManager.ExecuteCommand("D1", "Command99")
        Assert.False(unknown.Success)
        Assert.Equal(Resources.ErrorSendingCommand & "Command99", unknown.Message)
    End Sub

    <Fact>
    Public Sub Output_commands_reach_the_server_by_the_output_row()
        Dim commands = _host.System.CommandManager
        ' Output commands are addressed by output row, not by the output number in the command
        ' name. Enable Output 1 on C2 goes to output 3, and Enable Output 2 on C2 fails with
        ' "2/2", giving the controller and then the output number.
        Assert.True(commands.ExecuteCommand("C1", "Activate Output 2").Success)
        _server.WaitForOutput("output 2 command 15")
        Assert.True(commands.ExecuteCommand("C2", "Enable Output 1").Success)
        _server.WaitForOutput("output 3 command 16")
        Assert.True(commands.ExecuteCommand("C1", "Disable Output 1").Success)
        _server.WaitForOutput("output 1 command 17")

        Dim missing = commands.ExecuteCommand("C2", "Enable Output 2")
        Assert.False(missing.Success)
        Assert.Equal(Resources.OutputNotFound & "2/2", missing.Message)
    End Sub

    <Fact>
    Public Sub Credential_holders_are_found_by_id_and_by_name()
        Dim holders = _host.System.CredentialHolderManager
        ' Holders are loaded after the connection is made, so the test polls until U1 is there
        ' before it reads the holder's fields.
        Assert.True(HostSide.Eventually(Function() holders.GetCredentialHolder("U1") IsNot Nothing, 5))
        Dim ana = holders.GetCredentialHolder("U1")
        Assert.Equal("Ana Petrovic", ana.Name)
        Assert.Equal({"Guard"}, ana.CredentialHolderRoles)
        Assert.Equal(4, ana.Image.Width)
        Assert.Contains(ana.Properties, Function(p) p.Key = Resources.Property_CardNr AndAlso p.Value = "1001")
        Assert.Contains(ana.Properties, Function(p) p.Key = Resources.Department AndAlso p.Value = "Security")
        Assert.Null(holders.GetCredentialHolder("U99"))

        ' Words in reverse order and in another case still match U2. An empty search matches every
        ' holder, so a limit of 2 returns two holders with more matches left, and a limit of 3
        ' leaves none.
        Assert.Equal({"U2"}, holders.SearchCredentialHolders("jovanovic MARKO", 10).Results.Select(Function(r) r.Id))
        Dim firstTwo = holders.SearchCredentialHolders("", 2)
        Assert.Equal(2, firstTwo.Results.Length)
        Assert.True(firstTwo.HasMoreMatches)
        Assert.False(holders.SearchCredentialHolders("", 3).HasMoreMatches)
    End Sub

    <Fact>
    Public Sub Credential_holders_added_changed_and_removed_reach_the_host()
        _server.Send("user add 10 1010 Petar Nikolic")
        ' Add, change and remove each reach the host as a report. A removal is reported by its id
        ' as a string, and afterwards GetCredentialHolder gives Nothing for U10.
        Assert.Equal("Petar Nikolic", _host.WaitFor(Of ACCredentialHolder)(Function(h) h.Id = "U10").Name)
        _server.Send("user change 10 Petar Nikolic Jr")
        _host.WaitFor(Of ACCredentialHolder)(Function(h) h.Name = "Petar Nikolic Jr")
        Assert.Equal("Petar Nikolic Jr", _host.System.CredentialHolderManager.GetCredentialHolder("U10").Name)
        _server.Send("user remove 10")
        _host.WaitFor(Of String)(Function(id) id = "U10")
        Assert.Null(_host.System.CredentialHolderManager.GetCredentialHolder("U10"))
    End Sub

End Class
