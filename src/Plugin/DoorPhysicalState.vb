Namespace Plugin
    ''' <summary>
    ''' Unknown is 0, the default value, so an unset state never reads as Open or Closed.
    ''' </summary>
    Friend Enum DoorPhysicalState
        Unknown                 ' Unknown state
        Open                    ' Open
        Closed                  ' Closed
        Fault                   ' Problem detected
    End Enum
End Namespace
