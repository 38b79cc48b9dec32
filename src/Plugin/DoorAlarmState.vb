' Names a door's alarm condition; Normal is zero, the enum default.
Namespace Plugin
    Friend Enum DoorAlarmState
        Normal
        DoorForcedOpen
        DoorLeftOpen
        DoorOpenTooLong
    End Enum
End Namespace
