Imports VideoOS.Platform.AccessControl.Elements
Imports RenreRo.Plugin

''' <summary>Loading the plug-in, checking and applying its settings, and the stored configuration reaching items and states; no server.</summary>
Public Class PluginTests

    <Fact>
    Public Sub Init_registers_one_plugin_and_Close_clears_it()
        ' A bare definition is used instead of HostSide so that Init and Close can be tested
        ' directly.
        Dim definition As New RenreRoDefinition()
        definition.Init()
        Dim plugin = definition.ACPlugins.Single()
        Assert.Equal(New Guid("EFEA5AA8-5073-41FE-A747-6A0600471834"), plugin.Id)
        Assert.Equal("MELNEZO Access Control System", plugin.Name)
        Assert.Equal(GetType(RenreRoDefinition).Assembly.GetName().Version, plugin.Version)
        Assert.Equal({"ACAddress", "ACPort", "ACUser", "ACPassword", "ACEventPollingPeriod"}, plugin.GetPropertyDefinitions().Select(Function(d) d.Key))

        ' Close empties ACPlugins, and a later Init registers the plug-in again.
        definition.Close()
        Assert.Empty(definition.ACPlugins)
        definition.Init()
        Assert.Single(definition.ACPlugins)
    End Sub

    <Fact>
    Public Sub ValidateProperties_names_the_first_failing_setting()
        Assert.True(Validate("ACAddress", "host", "ACUser", "admin", "ACPassword", "secret", "ACEventPollingPeriod", "10").IsValid)
        ' Only settings that are present are checked. ACPort "x" and the unknown key pass, and
        ' 1000 is the top of the accepted period range.
        Assert.True(Validate("ACEventPollingPeriod", "1000", "ACPort", "x", "Other", "").IsValid)

        ' Both the user and the password are bad here, but the result names ACUser, the earlier of
        ' the two in the input.
        Dim emptyUser = Validate("ACAddress", "host", "ACUser", "  ", "ACPassword", "")
        Assert.False(emptyUser.IsValid)
        Assert.Equal("ACUser", emptyUser.Key)
        Assert.Equal(Resources.OperatorMELNEZO & Resources.EmptyUserNameMessage, emptyUser.Message)
        Assert.Equal("ACAddress", Validate("ACAddress", "").Key)
        Assert.Equal("ACPassword", Validate("ACPassword", "").Key)

        ' 9 and 1001 fall just outside 10 to 1000, and the other two values are not integers.
        For Each period In {"9", "1001", "10.5", "x"}
            Dim result = Validate("ACEventPollingPeriod", period)
            Assert.Equal("ACEventPollingPeriod", result.Key)
            ' EndsWith is used because the message has a prefix before WrongPullingPeriodMessage.
            Assert.EndsWith(Resources.WrongPullingPeriodMessage, result.Message)
        Next
    End Sub

    Private Shared ReadOnly Plugin As ACPlugin = New HostSide().Plugin

    Private Shared Function Validate(ParamArray pairs As String()) As ACPropertyValidationResult
        ' The arguments are split into key/value pairs. For example, six strings give pairs (0,1),
        ' (2,3) and (4,5), and an odd last string is dropped.
        Return Plugin.ValidateProperties(Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) New ACProperty(pairs(2 * i), pairs(2 * i + 1))))
    End Function

    <Fact>
    Public Sub SetProperties_applies_the_five_settings()
        Dim host As New HostSide()
        ' The unknown "Other" property is ignored, and the five known settings are applied.
        host.System.SetProperties({New ACProperty("ACAddress", "melnezo.local"), New ACProperty("ACPort", "6000"), New ACProperty("ACUser", "admin"),
                                   New ACProperty("ACPassword", "admin123"), New ACProperty("ACEventPollingPeriod", "250"), New ACProperty("Other", "x")})
        Dim settings = host.Configuration
        Assert.Equal("melnezo.local", settings.Address)
        Assert.Equal(6000, settings.Port)
        Assert.Equal("admin", settings.AdminUser)
        Assert.Equal("admin123", settings.AdminPassword)
        Assert.Equal(250, settings.EventPollingPeriodMs)
        Assert.Equal(host.Plugin.Id, CType(host.System, MELNEZO_AccessControlSystem).PluginId)
    End Sub

    <Fact>
    Public Sub Stored_configuration_reaches_LookupItem_and_GetStates()
        Dim element = Function(id As String, typeId As String, parentId As String) New ACElement(id, id & " name", typeId, parentId, "", {}, {}, {})
        ' D9's controller C9 is not in the stored configuration.
        Dim stored As New ACConfiguration({}, {
            element("R1", TypeId.AccessPoint, "D1"), element("D1", TypeId.Door, "C1"), element("C1", TypeId.DoorController, "S"),
            element("D9", TypeId.Door, "C9")})
        Dim host As New HostSide(stored)
        Dim items = host.Configuration

        Dim door = items.LookupItem(Of DoorItem)("D1")
        Assert.Same(items.LookupItem(Of DoorControllerItem)("C1"), door.Parent)
        Assert.Same(items.ServerItem, door.Parent.Parent)
        Assert.Same(door, items.LookupItem(Of AccessPointItem)("R1").Parent)
        ' A lookup with the wrong item type gives Nothing.
        Assert.Null(items.LookupItem(Of DoorItem)("C1"))
        ' D9 gives Nothing because its controller C9 is not in the configuration.
        Assert.Null(items.LookupItem(Of DoorItem)("D9"))

        Dim states = host.System.StateManager.GetStates({"S", "C1", "D1", "X"}).ToArray()
        ' The unknown "X" is skipped, and the states come back in the requested order.
        Assert.Equal({"S", "C1", "D1"}, states.Select(Function(s) s.Id))
        Assert.Equal({"ServerConnectionFailed"}, states(0).StateTypeIds)
        Assert.Equal({"DoorControllerConnectionFailed"}, states(1).StateTypeIds)
        Assert.Equal({"DoorLockStateUnknown", "Unknown"}, states(2).StateTypeIds)
        door.State = DoorPhysicalState.Fault
        ' Setting the door's physical state to Fault does not change the state types it reports.
        Assert.Equal({"DoorLockStateUnknown", "Unknown"}, host.System.StateManager.GetStates({"D1"}).Single().StateTypeIds)

        host.System.Close()
        ' Close drops the items, so after it GetStates returns only the server's state.
        Assert.Null(items.LookupItem(Of DoorItem)("D1"))
        Assert.Single(host.System.StateManager.GetStates({"S", "D1"}))
    End Sub

    <Fact>
    Public Sub GetConfiguration_without_a_connection_fails_with_its_message()
        Dim host As New HostSide()
        ' This host never called Connect, so GetConfiguration fails with
        ' UnableToEstablishConnection.
        Dim failure = Assert.Throws(Of InvalidOperationException)(Sub() host.System.ConfigurationManager.GetConfiguration())
        Assert.Equal(Resources.UnableToEstablishConnection, failure.Message)
    End Sub

End Class
