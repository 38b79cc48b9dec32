Imports VideoOS.Platform.AccessControl
Imports VideoOS.Platform.AccessControl.Elements
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Managers

    ''' <summary>
    ''' Holds the connection settings and the item tree: the server, its door controllers ("C" +
    ''' RedBr), their doors ("D" + RedBr) and the doors' access points ("R" + RedBr). The tree comes
    ''' from the configuration the host stored, or from the connected server's tables when the host
    ''' asks for the configuration.
    ''' </summary>
    Public Class ConfigurationManager
        Inherits ACConfigurationManager

        ''' <summary>
        ''' The server item keeps this id for the system's whole life, so events sent before any
        ''' configuration is loaded already name it.
        ''' </summary>
        Private Const ServerItemId As String = "S"

        Private _system As Plugin.ISystem
        Private ReadOnly _itemsLock As New Object
        Private ReadOnly _items As New Dictionary(Of String, Plugin.ConfigurationItem)
        Private ReadOnly _serverItem As Plugin.ServerItem

        ' Defaults are those of the plug-in's property definitions.
        Friend Property Address As String = "localhost"
        Friend Property Port As Integer = 54321
        Friend Property AdminUser As String = ""
        Friend Property AdminPassword As String = ""
        Friend Property EventPollingPeriodMs As Integer = 10

        Friend Sub New(system As Plugin.ISystem, configuration As ACConfiguration)
            _system = system
            _serverItem = New Plugin.ServerItem(ServerItemId, Resources.Type_Server)
            LoadConfiguration(configuration)
        End Sub

        Friend ReadOnly Property ServerItem As Plugin.ServerItem
            Get
                Return _serverItem
            End Get
        End Property

        ''' <summary>
        ''' The item with this id as T, or Nothing when there is none or it is no T.
        ''' </summary>
        Friend Function LookupItem(Of T As Class)(id As String) As T
            Dim item As Plugin.ConfigurationItem = Nothing
            SyncLock _itemsLock
                If id Is Nothing OrElse Not _items.TryGetValue(id, item) Then Return Nothing
            End SyncLock
            Return TryCast(item, T)
        End Function

        ''' <summary>
        ''' Builds the configuration from the connected client's tables, and loads it so that
        ''' events, states and commands find its items.
        ''' </summary>
        Public Overrides Function GetConfiguration() As ACConfiguration
            Dim client = _system.ConnectionManager.GetClientInstance()
            If client Is Nothing Then
                Select Case _system.ConnectionManager.CurrentConnectionState
                    Case ConnectionManager.ConnectionState.Connecting, ConnectionManager.ConnectionState.Reconnecting
                        Throw New InvalidOperationException(Resources.WaitingForConnectionToBeEstablished)
                    Case Else
                        Throw New InvalidOperationException(Resources.UnableToEstablishConnection)
                End Select
            End If

            Dim elements As New List(Of ACElement) From {
                New ACElement(_serverItem.Id, _serverItem.Name, Plugin.TypeId.Server, Plugin.ParentId.Empty, Plugin.IconKey.Missing, Plugin.EventTypeIds.Empty, Plugin.StateTypeIds.Empty, Plugin.CommandTypeIds.Empty)}
            For Each row As DataRow In client.gdtControlers.Rows
                elements.Add(NewElement(row, GUID_Controllers, Plugin.TypeId.DoorController, _serverItem.Id))
            Next
            For Each row As DataRow In client.gdtDoors.Rows
                elements.Add(NewElement(row, GUID_Doors, Plugin.TypeId.Door, GUID_Controllers & row("Controller").ToString))
            Next
            For Each row As DataRow In client.gdtReaders.Rows
                elements.Add(NewElement(row, GUID_Readers, Plugin.TypeId.AccessPoint, GUID_Doors & row("Door").ToString))
            Next

            Dim elementTypes As New List(Of ACElementType) From {
                New ACElementType(Plugin.TypeId.Server, Resources.Type_Server, Plugin.IconKey.Missing, Plugin.TypeDefinitions.ServerEventTypes, Plugin.TypeDefinitions.ServerStateTypes, New ACCommandType() {}),
                New ACElementType(Plugin.TypeId.DoorController, Resources.Type_DoorController, ACBuiltInIconKeys.Controller, Plugin.TypeDefinitions.DoorControllerEventTypes, Plugin.TypeDefinitions.DoorControllerStateTypes, Plugin.TypeDefinitions.DoorControllerCommands),
                New ACElementType(Plugin.TypeId.Door, Resources.Type_Door, ACBuiltInIconKeys.Door, Plugin.TypeDefinitions.DoorEventTypes, Plugin.TypeDefinitions.DoorStateTypes, Plugin.TypeDefinitions.DoorCommands),
                New ACElementType(Plugin.TypeId.AccessPoint, Resources.Type_AccessPoint, Plugin.IconKey.Missing, Plugin.TypeDefinitions.AccessPointEventTypes, New ACStateType() {}, New ACCommandType() {})}

            Dim configuration As New ACConfiguration(elementTypes, elements)
            LoadConfiguration(configuration)
            ACUtil.Log(False, Plugin.LogLocation.ConfigurationManager, String.Format(Globalization.CultureInfo.InvariantCulture, "Configuration built with {0} elements.", elements.Count))
            Return configuration
        End Function

        Private Shared Function NewElement(row As DataRow, prefix As String, typeId As String, parentId As String) As ACElement
            Return New ACElement(prefix & row("RedBr").ToString, row("Name").ToString, typeId, parentId, Plugin.IconKey.Missing, Plugin.EventTypeIds.Empty, Plugin.StateTypeIds.Empty, Plugin.CommandTypeIds.Empty)
        End Function

        ''' <summary>
        ''' Replaces the item tree under the server with the configuration's elements. Nothing, or
        ''' a configuration without elements, leaves the server alone.
        ''' </summary>
        Friend Sub LoadConfiguration(configuration As ACConfiguration)
            SyncLock _itemsLock
                UnloadConfiguration()
                If configuration Is Nothing OrElse configuration.Elements Is Nothing Then Return

                ' Parents first, so each item finds its parent among those already loaded.
                For Each element In configuration.Elements.Where(Function(e) e.ElementTypeId = Plugin.TypeId.DoorController)
                    Dim controller As New Plugin.DoorControllerItem(element.Id, element.Name, _serverItem)
                    _serverItem.Children.Add(controller)
                    _items(controller.Id) = controller
                Next
                For Each element In configuration.Elements.Where(Function(e) e.ElementTypeId = Plugin.TypeId.Door)
                    Dim controller = LookupItem(Of Plugin.DoorControllerItem)(element.ParentId)
                    If controller Is Nothing Then Continue For
                    Dim door As New Plugin.DoorItem(element.Id, element.Name, controller)
                    controller.Children.Add(door)
                    _items(door.Id) = door
                Next
                For Each element In configuration.Elements.Where(Function(e) e.ElementTypeId = Plugin.TypeId.AccessPoint)
                    Dim door = LookupItem(Of Plugin.DoorItem)(element.ParentId)
                    If door Is Nothing Then Continue For
                    Dim accessPoint As New Plugin.AccessPointItem(element.Id, element.Name, door)
                    door.Children.Add(accessPoint)
                    _items(accessPoint.Id) = accessPoint
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Drops every item but the server.
        ''' </summary>
        Friend Sub UnloadConfiguration()
            SyncLock _itemsLock
                _items.Clear()
                _serverItem.Children.Clear()
                _items(_serverItem.Id) = _serverItem
            End SyncLock
        End Sub

    End Class

End Namespace
