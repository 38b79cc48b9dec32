' Translates door, access, input, fire, controller, reader and server notifications into ACEvent
' objects and raises each one through FireEventsOccurred, inherited from ACEventManager. Items are
' found by building a key from a letter prefix and a number ("D" for doors, "C" for controllers,
' "R" for readers) and looking it up in the shared ISystem's ConfigurationManager. Door and
' controller methods return silently when that lookup finds nothing. Event names are "Event" plus
' the numeric code, and the readable text comes from the resource entry of the same name. Methods
' that change door, controller or server state call StateManager before raising the event, except
' the access path, which raises first and may then unlock a door.
Namespace Managers

    Public Class EventManager
        Inherits VideoOS.Platform.AccessControl.Plugin.ACEventManager

        ''' <summary>
        ''' Shared system handle. Every lookup goes through its ConfigurationManager and every state
        ''' change through its StateManager, so every method here depends on the value given to the
        ''' constructor.
        ''' </summary>
        Private _system As Plugin.ISystem

        Friend Sub New(ByVal system As Plugin.ISystem)
            _system = system
        End Sub

        Public Sub OnServerConnectionStateChanged()
            Dim eventName = ""
            Dim state = ""
            ' The event source is the server item's Id, and the event is stamped with
            ' DateTime.UtcNow rather than a controller-supplied time.
            Dim message = _system.ConfigurationManager.ServerItem.Id

            ' Connecting and Reconnecting only raise an event. Connected also sets the server
            ' online. Disconnected, Disconnecting and Shutdown all set it offline and share one
            ' event name. In each case the state change is fired before the event below.
            Select Case _system.ConnectionManager.CurrentConnectionState
                Case ConnectionManager.ConnectionState.Connecting, ConnectionManager.ConnectionState.Reconnecting
                    eventName = "MELNEZO_SystemConnecting"
                    state = Resources.Event_ServerConnecting
                Case ConnectionManager.ConnectionState.Connected
                    eventName = "MELNEZO_SystemConnected"
                    state = Resources.Event_ServerConnected
                    _system.StateManager.SetServerOnline(_system.ConfigurationManager.ServerItem)
                Case ConnectionManager.ConnectionState.Disconnected
                    eventName = "MELNEZO_SystemDisconnected"
                    state = Resources.Event_ServerDisconnected
                    _system.StateManager.SetServerOffline(_system.ConfigurationManager.ServerItem)
                Case ConnectionManager.ConnectionState.Disconnecting, ConnectionManager.ConnectionState.Shutdown
                    eventName = "MELNEZO_SystemDisconnected"
                    state = Resources.Event_ServerDisconnected
                    _system.StateManager.SetServerOffline(_system.ConfigurationManager.ServerItem)
            End Select

            ' Each call gets a fresh Guid as its event id, so repeated identical transitions still
            ' produce distinct events.
            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, DateTime.UtcNow, state, String.Empty, Nothing, Nothing, Nothing)
            VideoOS.Platform.AccessControl.Plugin.ACUtil.Log(False, "RenreRoEventManager",
                       String.Format(Globalization.CultureInfo.InvariantCulture, "Event triggered: {0} ", eventName))
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            ' FireEventsOccurred receives a one-element list, the same pattern every method below
            ' follows.
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' Applies a door event code to the door's tracked physical state, alarm state, warning
        ''' flag and lock mode, then raises the event. Codes not listed leave the door untouched and
        ''' raise nothing. The door key is "D" plus DoorID, so DoorID 7 gives "D7", and that key is
        ''' also the event source.
        ''' </summary>
        Public Sub subCreateDoorEvent(ByVal EventID As Integer, ByVal DoorID As Integer, ByVal Vreme As Date)
            Dim message As String = Nothing
            Dim requestData As String = Nothing
            Dim state As String
            Dim trenutnoStr As String
            Dim trenutnoDor As String
            Dim trenutnoAlarmInd As String
            Dim trenutnoWar As Boolean
            Dim IstiIn As Boolean

            message = "D" & DoorID.ToString
            Dim d = _system.ConfigurationManager.LookupItem(Of Plugin.DoorItem)(message)
            If d Is Nothing Then Return

            ' Snapshot the four fields as strings before the Select changes them. The comparison
            ' after it decides whether StateManager has to report a state change.
            trenutnoStr = d.State.ToString
            trenutnoDor = d.Mode.ToString
            trenutnoAlarmInd = d.AlarmState.ToString
            trenutnoWar = d.Warning

            ' Some codes set all four fields, 136 sets alarm, warning and mode, and the rest set
            ' only the lock mode. Any field a code does not touch keeps its previous value.
            Select Case EventID
                Case 128 '0x80 doors unlocked and opened
                    d.State = Plugin.DoorPhysicalState.Open
                    d.AlarmState = Plugin.DoorAlarmState.Normal
                    d.Warning = False
                    d.Mode = Plugin.DoorLockMode.Unlocked
                Case 133 ' 0x85        Lock All Doors       
                    d.State = Plugin.DoorPhysicalState.Closed
                    d.AlarmState = Plugin.DoorAlarmState.Normal
                    d.Warning = False
                    d.Mode = Plugin.DoorLockMode.Locked
                Case 129 ' 0x81        A Door has been Forced Open
                    d.State = Plugin.DoorPhysicalState.Open
                    d.AlarmState = Plugin.DoorAlarmState.DoorForcedOpen
                    d.Warning = True
                    d.Mode = Plugin.DoorLockMode.Locked
                Case 130 ' 0x82        A Door has been left-open too long 
                    d.State = Plugin.DoorPhysicalState.Open
                    d.AlarmState = Plugin.DoorAlarmState.DoorLeftOpen
                    d.Warning = True
                    d.Mode = Plugin.DoorLockMode.Locked
                Case 131 ' 0x83        Open Too Long 
                    d.State = Plugin.DoorPhysicalState.Open
                    d.AlarmState = Plugin.DoorAlarmState.DoorOpenTooLong
                    d.Warning = True
                    d.Mode = Plugin.DoorLockMode.Locked
                Case 136 ' 0x88        Alarm Acknowledged       
                    d.AlarmState = Plugin.DoorAlarmState.Normal
                    d.Warning = False
                    d.Mode = Plugin.DoorLockMode.Unlocked

                Case 137 ' 0x89
                    d.Mode = Plugin.DoorLockMode.Blocked

                Case 138 ' 0x8A
                    d.Mode = Plugin.DoorLockMode.Locked

                Case 132  ' 0x84        Door Open from Push Exit of Door Open Command 
                    d.Mode = Plugin.DoorLockMode.Unlocked

                Case 150 ' 0x96  Return to Schedule Unlocks  / zakljucava vrata
                    d.Mode = Plugin.DoorLockMode.Locked

                Case 151 ' 0x97         Schedule Locks Doors Until Next Entry  / otkljucava vrata
                    d.Mode = Plugin.DoorLockMode.Unlocked

                Case 152 ' 0x98      Schedule Locks Doors Until Next Schedule Unlock / otkljucava vrata
                    d.Mode = Plugin.DoorLockMode.Unlocked

                Case 153 ' 0x99        Schedule Locks Doors Until Next Schedule Lock  /zakljucava vrata)
                    d.Mode = Plugin.DoorLockMode.Locked

                Case 154 ' 0x9A        Schedule Disable Door Schedule  / blokacde vrata
                    d.Mode = Plugin.DoorLockMode.Blocked
                Case Else
                    Return    'sve sto nije obradjeno se ne prijavljuje
            End Select
            ' The text comes from the resource named Event plus the code, for example Event129.
            ' ResourceManager.GetString returns Nothing when that entry is missing.
            state = Resources.ResourceManager.GetString("Event" & EventID.ToString)
            ' Worked case: a door that is already Closed, Normal, without warning and Locked
            ' receives code 133. It ends with identical values, so IstiIn is True and no state
            ' change is fired, but the event below is still raised.
            IstiIn = (trenutnoStr = d.State.ToString) AndAlso (trenutnoAlarmInd = d.AlarmState.ToString) _
                AndAlso (trenutnoDor = d.Mode.ToString) AndAlso (trenutnoWar = d.Warning)

            If Not IstiIn Then _system.StateManager.DoorStatusChanged(d)

            ' Vreme is passed through as the event time, unlike the server-level events, which use
            ' UtcNow.
            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), "Event" & EventID.ToString, message, Vreme, state, requestData, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)

        End Sub

        ''' <summary>
        ''' Raises an access event whose source is the reader key "R" plus Reader, without checking
        ''' that the reader exists. A non-zero User becomes the trigger "U" plus User. A non-zero
        ''' CardID adds the card-number property and an empty card property. A zero value for either
        ''' leaves that part out, and Sources is passed empty.
        ''' </summary>
        Public Sub subCreateAccessEvent(ByVal User As Integer, ByVal EventID As Integer, ByVal Reader As Integer, ByVal Vreme As Date, ByVal CardID As UInt32, ByVal DoorID As Integer)
            Dim message As String
            Dim eventName As String
            Dim state As String
            Dim requestData As String = Nothing
            Dim Triggeri As New List(Of String)
            Dim Sources As New List(Of String)
            Dim EventProperty As New List(Of VideoOS.Platform.AccessControl.Plugin.ACProperty)
            Dim ev As VideoOS.Platform.AccessControl.Plugin.ACEvent
            Dim evList As List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)

            Dim CredentialHolderID As String

            If Not User = 0 Then
                CredentialHolderID = "U" & User.ToString
                Triggeri.Add(CredentialHolderID)
            End If

            If Not CardID = 0 Then
                EventProperty.AddRange(New VideoOS.Platform.AccessControl.Plugin.ACProperty() _
            {
                New VideoOS.Platform.AccessControl.Plugin.ACProperty(Resources.Property_CardNr, CardID.ToString()),
                New VideoOS.Platform.AccessControl.Plugin.ACProperty(Resources.Property_Card, String.Empty)
            })
            End If

            state = Resources.ResourceManager.GetString("Event" & EventID.ToString)
            eventName = "Event" & EventID.ToString()
            message = "R" & Reader.ToString
            ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, requestData, Triggeri, Sources, EventProperty)
            evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
            'ako je uspesno onda broji kao da je otključao vrata
            Select Case EventID
                ' The range is inclusive, so 40 and 50 both count. This runs only after the event
                ' has been raised. It changes door "D" plus DoorID only when that door exists and
                ' is not already Unlocked, so repeated grants fire DoorStatusChanged just once.
                Case 40 To 50
                    'ako je broj od 40 do 50 onda posalji signal za otkljucavanje vrata
                    message = "D" & DoorID.ToString
                    Dim d = _system.ConfigurationManager.LookupItem(Of Plugin.DoorItem)(message)
                    If d IsNot Nothing AndAlso d.Mode <> Plugin.DoorLockMode.Unlocked Then
                        d.Mode = Plugin.DoorLockMode.Unlocked
                        _system.StateManager.DoorStatusChanged(d)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' The source is the controller key "C" plus ControllerID, and nothing is raised when that
        ''' controller is unknown.
        ''' </summary>
        Public Sub subCreateInputEvent(ByVal EventID As Integer, ByVal ControllerID As Integer, ByVal Vreme As Date, ByVal InputName As String, ByVal InputNumber As Integer)
            Dim message As String = Nothing
            Dim state As String

            message = "C" & ControllerID.ToString

            Dim cont = _system.ConfigurationManager.LookupItem(Of Plugin.DoorControllerItem)(message)
            If cont Is Nothing Then Return

            ' The input number is appended directly after the code, so EventID 60 with InputNumber
            ' 3 gives "Event603". That string is both the event name and the resource key. The
            ' state text appends " - " and InputName to the resource text.
            Dim eventName As String = "Event" & EventID.ToString() & InputNumber.ToString()
            state = Resources.ResourceManager.GetString(eventName) & " - " & InputName

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        Public Sub subCreateFireEvent(ByVal EventID As Integer, ByVal ControllerID As Integer, ByVal Vreme As Date, ByVal InputName As String)
            Dim message As String = Nothing
            Dim state As String

            message = "C" & ControllerID.ToString

            Dim cont = _system.ConfigurationManager.LookupItem(Of Plugin.DoorControllerItem)(message)
            If cont Is Nothing Then Return

            ' After the lookup, the source becomes the controller item's own Id instead of the "C"
            ' key used to find it. The other controller events keep the key itself.
            message = cont.Id

            Dim eventName As String = "Event" & EventID.ToString()
            state = Resources.ResourceManager.GetString(eventName)

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' Vreme is the event time, and the only check made is that the controller exists.
        ''' </summary>
        Public Sub subCreateControllerTimeChangedEvent(ByVal EventID As Integer, ByVal ControllerID As Integer, ByVal Vreme As Date, ByVal OldVreme As Date)
            Dim message As String = Nothing
            Dim state As String

            message = "C" & ControllerID.ToString

            Dim cont = _system.ConfigurationManager.LookupItem(Of Plugin.DoorControllerItem)(message)
            If cont Is Nothing Then Return

            Dim eventName As String = "Event" & EventID.ToString()
            state = Resources.ResourceManager.GetString(eventName)

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' Unlike the door and controller methods, this performs no lookup, so an event is raised
        ''' even for a reader number that has no configuration item.
        ''' </summary>
        Public Sub subCreateReaderEvent(ByVal EventID As Integer, ByVal Reader As Integer, ByVal Vreme As Date)
            Dim message As String
            Dim eventName As String
            Dim state As String

            state = Resources.ResourceManager.GetString("Event" & EventID.ToString)
            eventName = "Event" & EventID.ToString()
            message = "R" & Reader.ToString

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' Generic controller event, raised only when "C" plus ControllerID is configured, with its
        ''' text taken from the resource Event plus EventID.
        ''' </summary>
        Public Sub subCreateControllerEvent(ByVal EventID As Integer, ByVal ControllerID As Integer, ByVal Vreme As Date)
            Dim message As String = Nothing
            Dim state As String

            message = "C" & ControllerID.ToString

            Dim cont = _system.ConfigurationManager.LookupItem(Of Plugin.DoorControllerItem)(message)
            If cont Is Nothing Then Return

            Dim eventName As String = "Event" & EventID.ToString()
            state = Resources.ResourceManager.GetString(eventName)

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), eventName, message, Vreme, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' Reports a configuration change against the server item, using UtcNow as its time and a
        ''' fixed event name rather than a numeric code.
        ''' </summary>
        Public Sub subCreateSystemConfigurationChangedEvent()
            Dim message = _system.ConfigurationManager.ServerItem.Id
            Dim state As String

            state = Resources.SystemConfigurationChanged

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), "SystemConfigurationChanged", message, DateTime.UtcNow, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

        ''' <summary>
        ''' EWS_Offline (31) takes the controller offline and raises Event41001. EWS_Online (30)
        ''' brings it online and raises Event41002. Other codes do nothing. The state is updated
        ''' before the event is raised, and the event is stamped with local UTC time.
        ''' </summary>
        Public Sub subCreateControllerOnlineEvent(ByVal EventID As Byte, ByVal ControlerID As Integer)
            Dim message As String
            Dim state As String
            Dim evName As String

            ' The same "C" key serves for the lookup and as the event source.
            message = "C" & ControlerID.ToString

            Dim cont = _system.ConfigurationManager.LookupItem(Of Plugin.DoorControllerItem)(message)
            ' An unknown controller returns before any state change or event.
            If cont Is Nothing Then Return

            Select Case EventID
                Case ServerResponse.EWS_Offline ' veza sa door controllerom prekinuta
                    ' Going offline also resets every door under this controller and fires their
                    ' states. Going online, below, leaves door states as they are.
                    _system.StateManager.SetDoorControllerOffline(cont)
                    state = Resources.Event41001
                    evName = "Event41001"

                Case ServerResponse.EWS_Online ' veza sa door controllerom uspostavljena
                    _system.StateManager.SetDoorControllerOnline(cont)
                    state = Resources.Event41002
                    evName = "Event41002"
                Case Else
                    Return
            End Select

            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), evName, message, DateTime.UtcNow, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)

        End Sub

        ''' <summary>
        ''' Only HardwareCommunication_START counts as started. Every other byte is treated as
        ''' stopped, which also takes all controllers and their doors offline.
        ''' </summary>
        Public Sub subCreateSystemHerdwareCommunicationChangedEvent(ByVal EventID As Byte)
            Dim evName As String
            ' The server item's Id is the source for both outcomes.
            Dim message = _system.ConfigurationManager.ServerItem.Id
            Dim state As String

            Select Case EventID
                Case ClientRequest.HardwareCommunication_START ' sve pali

                    evName = "HardwareCommunicationStarted"
                    state = Resources.HardwareCommunicationStarted
                    _system.StateManager.SetServerOnline(_system.ConfigurationManager.ServerItem)

                Case Else 'sve ugasi

                    evName = "HardwareCommunicationStopped"
                    state = Resources.HardwareCommunicationStopped
                    _system.StateManager.SetServerOffline(_system.ConfigurationManager.ServerItem)
            End Select
            Dim ev = New VideoOS.Platform.AccessControl.Plugin.ACEvent(Guid.NewGuid().ToString(), evName, message, DateTime.UtcNow, state, Nothing, Nothing, Nothing, Plugin.Properties.Empty)
            Dim evList = New List(Of VideoOS.Platform.AccessControl.Plugin.ACEvent)
            evList.Add(ev)
            FireEventsOccurred(evList)
        End Sub

    End Class

End Namespace
