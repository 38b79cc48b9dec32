' Stand-in for the host's access-control plug-in SDK: the built-in icon keys, categories, state
' properties and door enumerations that the plug-in names. The host gives the keys their meaning.

Public NotInheritable Class ACBuiltInIconKeys
    Public Const Command As String = "Command"
    Public Const Controller As String = "Controller"
    Public Const ControllerConnected As String = "ControllerConnected"
    Public Const ControllerDisconnected As String = "ControllerDisconnected"
    Public Const Door As String = "Door"
    Public Const DoorClosed As String = "DoorClosed"
    Public Const DoorClosedLocked As String = "DoorClosedLocked"
    Public Const DoorClosedUnlocked As String = "DoorClosedUnlocked"
    Public Const DoorError As String = "DoorError"
    Public Const DoorOpen As String = "DoorOpen"
    Public Const DoorOpenLocked As String = "DoorOpenLocked"
    Public Const DoorOpenUnlocked As String = "DoorOpenUnlocked"
    Public Const DoorUnknown As String = "DoorUnknown"
    Public Const ServerConnected As String = "ServerConnected"
    Public Const ServerDisconnected As String = "ServerDisconnected"
End Class

Namespace TypeCategories
    Public NotInheritable Class ACBuiltInEventTypeCategories
        Public Const Alarm As String = "Alarm"
        Public Const Warning As String = "Warning"
        Public Const Ignore As String = "Ignore"
        Public Const CredentialHolderAccessGranted As String = "CredentialHolderAccessGranted"
        Public Const CredentialHolderAccessDenied As String = "CredentialHolderAccessDenied"
    End Class

    Public NotInheritable Class ACBuiltInStateTypeCategories
        Public Const ServerStatusConnectionConnected As String = "ServerStatusConnectionConnected"
        Public Const ServerStatusConnectionNotConnected As String = "ServerStatusConnectionNotConnected"
        Public Const DoorStateOpen As String = "DoorStateOpen"
        Public Const DoorStateClosed As String = "DoorStateClosed"
        Public Const DoorStateLocked As String = "DoorStateLocked"
        Public Const DoorStateUnlocked As String = "DoorStateUnlocked"
    End Class

    Public NotInheritable Class ACBuiltInStateProperties
        Public Const ServerStatusConnectionMessage As String = "ServerStatusConnectionMessage"
    End Class
End Namespace

Namespace Controls
    ''' <summary>Door lock modes as a byte of the server's status answer carries them.</summary>
    Public Enum eAcsDoorMode As Byte
        Unknown = 0
        Locked = 1
        Unlocked = 2
        Blocked = 3
    End Enum

    ''' <summary>Door alarms as a byte of the server's status answer carries them.</summary>
    Public Enum eAcsAlarmStatus As Byte
        Normal = 0
        DoorForcedOpen = 1
        DoorLeftOpen = 2
        DoorOpenTooLong = 3
    End Enum
End Namespace
