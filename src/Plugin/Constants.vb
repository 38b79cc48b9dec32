Namespace Plugin

    ''' <summary>
    ''' The log location constant class.  contains location constants used for logging.
    ''' </summary>
    Friend NotInheritable Class LogLocation

#Region "Constants"


        ''' <summary>
        ''' Represents configaration manager
        ''' </summary>
        Public Const ConfigurationManager As String = "RenreRoConfigurationManager"


        ''' <summary>
        ''' Represents Event manager
        ''' </summary>
        Public Const EventManager As String = "RenreRoEventManager"


        ''' <summary>
        ''' Represents State manager
        ''' </summary>
        Public Const StateManager As String = "RenreRoStateManager"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="LogLocation"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' A private constructor on a NotInheritable class means no instance can be made, so
            ' the constants are read through the type name. Every constant class in this file
            ' follows the same pattern.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The type id constant class.  Contains integration plugin specific type id's.
    ''' </summary>
    Friend NotInheritable Class TypeId

#Region "Constants"

        ''' <summary>
        ''' Represents server's id 
        ''' </summary>
        Friend Const Server As String = "Server"
        ''' <summary>
        ''' Represents Door Controller's id
        ''' </summary>
        Friend Const DoorController As String = "DoorController"
        ''' <summary>
        ''' Represents Door's id 
        ''' </summary>
        Friend Const Door As String = "Door"
        ''' <summary>
        ''' Represents AccessPoint's id
        ''' </summary>
        Friend Const AccessPoint As String = "AccessPoint"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="TypeId"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' One name for each item level: server, door controller, door and access point.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The server status type id constants class.  Contains integration plugin specific server status id's.
    ''' </summary>
    Friend NotInheritable Class ServerStatusId

#Region "Constants"

        ''' <summary>
        ''' Represents the server is connecting
        ''' </summary>
        Friend Const Connecting As String = "ServerConnecting"
        ''' <summary>
        ''' Represents the connected status
        ''' </summary>
        Friend Const Connected As String = "ServerConnected"
        ''' <summary>
        ''' Represents the disconnected status.
        ''' </summary>
        Friend Const ConnectionFailed As String = "ServerConnectionFailed"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="ServerStatusId"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' Connected and ConnectionFailed equal the literals that ServerItem.Status passes to
            ' ACState. Changing one without the other makes the reported state ids disagree with
            ' these constants.
            MyBase.New()
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The door controller status type id constants class.  Contains integration plugin specific door controller status id's.
    ''' </summary>
    Friend NotInheritable Class DoorControllerStatusId

#Region "Constants"

        ''' <summary>
        ''' Represents the connected status
        ''' </summary>
        Friend Const Connected As String = "DoorControllerConnected"
        ''' <summary>
        ''' Represents the disconnected status.
        ''' </summary>
        Friend Const ConnectionFailed As String = "DoorControllerConnectionFailed"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="DoorControllerStatusId"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' Both values equal the literals in DoorControllerItem.Status, so keep them in step
            ' when renaming.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The door status type id constants class.  Contains integration plugin specific door status id's.
    ''' </summary>
    Friend NotInheritable Class DoorStatusId

#Region "Constants"

        ''' <summary>
        ''' Represents the physical state Open
        ''' </summary>
        Friend Const PhysicalStateOpen As String = "DoorOpen"
        ''' <summary>
        ''' Represents the physical state Closed 
        ''' </summary>
        Friend Const PhysicalStateClosed As String = "DoorClosed"
        ''' <summary>
        ''' Represents the unknown physical state
        ''' </summary>
        Friend Const PhysicalStateUnknown As String = "Unknown"
        ''' <summary>
        ''' Represents the lock mode Locked
        ''' </summary>
        Friend Const ModeLocked As String = "DoorLocked"
        ''' <summary>
        ''' Represents the lock mode unLocked
        ''' </summary>
        Friend Const ModeUnlocked As String = "DoorUnlocked"
        ''' <summary>
        ''' Represents the lock mode Door is Normal
        ''' </summary>
        Friend Const ModeNormal As String = "DoorNormal"
        ''' <summary>
        ''' Represents the unknown lock mode
        ''' </summary>
        Friend Const ModeUnknown As String = "DoorLockStateUnknown"
        ''' <summary>
        ''' Represents the alarm state Forced Open
        ''' </summary>
        Friend Const AlarmStateForcedOpen As String = "DoorForcedOpen"
        ''' <summary>
        ''' Represents the alarm state LeftOpen 
        ''' </summary>
        Friend Const AlarmStateLeftOpen As String = "DoorLeftOpen"
        ''' <summary>
        ''' Represents the alarm state Open too long
        ''' </summary>
        Friend Const AlarmStateOpenTooLong As String = "DoorOpenTooLong"
        ''' <summary>
        ''' Represents the warning state Open for too long
        ''' </summary>
        Friend Const WarningStateOpenTooLong As String = "DoorOpenTooLongWarn"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="DoorStatusId"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' The open, closed and unknown physical ids, the locked, unlocked and unknown mode
            ' ids, and the three alarm ids equal the strings returned by the Get functions in
            ' DoorItem. A change here needs the matching change there.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The event type id constants class.  Contains integration plugin specific event type id's.
    ''' </summary>
    Friend NotInheritable Class EventTypeId

#Region "Constants"

        ''' <summary>
        ''' Represents the extension event Connecting
        ''' </summary>
        Friend Const ServerConnecting As String = "MELNEZO_SystemConnecting"
        ''' <summary>
        ''' Represents the extension event connected
        ''' </summary>
        Friend Const ServerConnected As String = "MELNEZO_SystemConnected"
        ''' <summary>
        ''' Represents the extension event Disconnected
        ''' </summary>
        Friend Const ServerDisconnected As String = "MELNEZO_SystemDisconnected"
        ''' <summary>
        ''' Represents the building event ConnectionLost because of the offline 
        ''' </summary>
        Friend Const ControllerConnectionLost As String = "ControllerConnectionLost"
        ''' <summary>
        ''' Represents the building event connection Established because of the online
        ''' </summary>
        Friend Const ControllerConnectionEstablished As String = "ControllerConnectionEstablished"
        ''' <summary>
        ''' Represents the building event alarm Raised 
        ''' </summary>
        Friend Const DoorStateAlarm As String = "Door.State.DoorAlarm"
        ''' <summary>
        ''' Represents the building event changed on Door State like Open and Closed
        ''' </summary>
        Friend Const DoorStatePhysical As String = "Door.State.DoorPhysicalState"
        ''' <summary>
        ''' Represents the building event changed on Door Mode State like Locked and unlocked
        ''' </summary>
        Friend Const DoorStateMode As String = "Door.State.DoorMode"
        ''' <summary>
        ''' Represents the access point enabled state event
        ''' </summary>
        Friend Const AccessPointStateEnabled As String = "AccessPoint.State.Enabled"
        ''' <summary>
        ''' Represents access denied event
        ''' </summary>
        Friend Const AccessControlDeniedCredential As String = "AccessControl.Denied.Credential"
        ''' <summary>
        ''' Represents access denied event
        ''' </summary>
        Friend Const AccessControlDeniedCredentialNotFound As String = "AccessControl.Denied.CredentialNotFound"
        ''' <summary>
        ''' Represents access granted event
        ''' </summary>
        Friend Const AccessControlAccessGrantedCredential As String = "AccessControl.AccessGranted.Credential"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="EventTypeId"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' The two denied ids are separate events, one per credential outcome, and each must be
            ' matched by its full string.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The icon key constant class.  Contains integration plugin specific icon keys.
    ''' </summary>
    Friend NotInheritable Class IconKey

#Region "Constants"

        ''' <summary>
        ''' Represents a missing icon key as an empty string
        ''' </summary>
        Public Const Missing As String = ""

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="IconKey"/> class from being created.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The parent id constant class.  Contains integration plugin specific parent id's.
    ''' </summary>
    Friend NotInheritable Class ParentId

#Region "Constants"

        ''' <summary>
        ''' Represents Empty parent ids for server items
        ''' </summary>
        Friend Const Empty As String = ""

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="ParentId"/> class from being created.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The properties constant class.  Contains definitions for empty properties.
    ''' </summary>
    Friend NotInheritable Class Properties

#Region "Constants"

        ''' <summary>
        ''' Returns empty properties.
        ''' </summary>
        Public Shared Empty As IEnumerable(Of VideoOS.Platform.AccessControl.Plugin.ACProperty) = New VideoOS.Platform.AccessControl.Plugin.ACProperty(-1) {}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="Properties"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' ACProperty(-1) {} declares an array whose upper bound is -1, so its length is 0.
            ' Callers get an empty sequence rather than Nothing, and every caller shares this one
            ' array.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The Categories constant class.  Contains definitions for empty Categories.
    ''' </summary>
    Friend NotInheritable Class Categories

#Region "Constants"

        ''' <summary>
        ''' Returns empty objects of type string.
        ''' </summary>
        Public Shared Empty As IEnumerable(Of String) = New String(-1) {}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="Categories"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' String(-1) {} has upper bound -1 and length 0, giving an empty sequence shared by
            ' every caller.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The StateTypeIds constant class.  Contains definitions for empty StateTypeIds.
    ''' </summary>
    Friend NotInheritable Class StateTypeIds

#Region "Constants"

        ''' <summary>
        ''' Returns empty objects of type string.
        ''' </summary>
        Public Shared Empty As IEnumerable(Of String) = New String(-1) {}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="StateTypeIds"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' Same zero-length shared array as Categories.Empty.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The EventTypeIds constant class.  Contains definitions for empty EventTypeIds.
    ''' </summary>
    Friend NotInheritable Class EventTypeIds

#Region "Constants"

        ''' <summary>
        ''' Returns empty objects of type string.
        ''' </summary>
        Public Shared Empty As IEnumerable(Of String) = New String(-1) {}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="EventTypeIds"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' Same zero-length shared array as Categories.Empty.
            MyBase.New()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The CommandTypeIds constant class.  Contains definitions for empty CommandTypeIds.
    ''' </summary>
    Friend NotInheritable Class CommandTypeIds

#Region "Constants"

        ''' <summary>
        ''' Returns empty objects of type string.
        ''' </summary>
        Public Shared Empty As IEnumerable(Of String) = New String(-1) {}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prevents a default instance of the <see cref="CommandTypeIds"/> class from being created.
        ''' </summary>
        Private Sub New()
            ' Same zero-length shared array as Categories.Empty.
            MyBase.New()
        End Sub

#End Region

    End Class

End Namespace
