' Lists door lock modes; an unset value reads as Unknown, the zero member.
Namespace Plugin
    Friend Enum DoorLockMode
        Unknown
        Locked
        Unlocked
        Blocked
    End Enum
End Namespace
