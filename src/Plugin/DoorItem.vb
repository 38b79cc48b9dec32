' Models a door under a DoorControllerItem, with AccessPointItem children, and keeps four
' independently settable status fields: lock mode, physical state, alarm state and a warning flag.
' Status reads them on each call and translates them through three shared mappers into state type
' id strings matching the DoorStatusId constants, and through GetDoorStateIconKey into one
' built-in icon. ResetStatus returns the fields to unknown mode and state with no alarm or
' warning.
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Plugin

    Friend Class DoorItem
        Inherits ConfigurationItem(Of DoorControllerItem, AccessPointItem)

#Region "Fields"

        ''' <summary>
        ''' Set only through the properties below, whose setters store the value as given without
        ''' checks.
        ''' </summary>
        Private m_Mode As DoorLockMode
        Private m_State As DoorPhysicalState
        Private m_AlarmState As DoorAlarmState
        Private m_Warning As Boolean

#End Region

#Region "Properties"

        Friend Property Mode() As DoorLockMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As DoorLockMode)
                
                m_Mode = value
                
                
            End Set
        End Property

        Friend Property State() As DoorPhysicalState
            Get
                Return m_State
            End Get
            Set(ByVal value As DoorPhysicalState)
                
                m_State = value
                
            End Set
        End Property

        Friend Property AlarmState() As DoorAlarmState
            Get
                Return m_AlarmState
            End Get
            Set(ByVal value As DoorAlarmState)
                
                m_AlarmState = value
                
            End Set
        End Property

        Friend Property Warning() As Boolean
            Get
                Return m_Warning
            End Get
            Set(ByVal value As Boolean)
                
                m_Warning = value
                
            End Set
        End Property

        Friend Overrides ReadOnly Property Status() As VideoOS.Platform.AccessControl.Plugin.ACState
            Get
                ' The list always holds the mode entry and then the physical state entry, in that
                ' order, followed by at most one alarm entry; for example Locked, Closed and
                ' DoorForcedOpen give DoorLocked, DoorClosed, DoorForcedOpen.
                Dim states As List(Of String) = New List(Of String)()
                states.Add(GetDoorMode(Mode))
                states.Add(GetDoorPhysicalState(State))

                ' Only a non-Normal alarm adds an entry, whether Warning is set or not; Warning
                ' can outlast its alarm when the status answer clears AlarmState alone.
                If Warning AndAlso AlarmState <> DoorAlarmState.Normal Then
                    states.Add(GetDoorAlarmState(AlarmState))
                Else
                    If AlarmState <> DoorAlarmState.Normal Then
                        states.Add(GetDoorAlarmState(AlarmState))
                    End If
                End If

                ' The icon comes from the combined physical state and mode, and the properties
                ' argument is Nothing, so door states carry no extra values.
                Return New VideoOS.Platform.AccessControl.Plugin.ACState(Me.Id, states, GetDoorStateIconKey(Mode, State, AlarmState), Nothing)

            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="DoorItem"/> instance with the specified id, name and parent.
        ''' </summary>
        ''' <param name="id">The item id.</param>
        ''' <param name="name">The item name.</param>
        ''' <param name="parent">The parent item.</param>
        Friend Sub New(ByVal id As String, ByVal name As String, ByVal parent As DoorControllerItem)
            MyBase.New(id, name, parent)

        End Sub

#End Region

#Region "Methods"


        ''' <summary>
        ''' After this, the next Status read gives DoorLockStateUnknown and Unknown with the
        ''' DoorUnknown icon and no alarm entry.
        ''' </summary>
        Friend Sub ResetStatus()
            
            Mode = DoorLockMode.Unknown
            State = DoorPhysicalState.Unknown
            AlarmState = DoorAlarmState.Normal
            Warning = False
            
        End Sub


        ''' <summary>
        ''' Chooses the icon by physical state first, then by lock mode; for example Open with
        ''' Unlocked gives DoorOpenUnlocked, while Closed with Blocked falls to Case Else and gives
        ''' DoorUnknown, since Blocked has no icon of its own.
        ''' </summary>
        Private Shared Function GetDoorStateIconKey(ByVal mode As DoorLockMode, ByVal state As DoorPhysicalState, ByVal alarm As DoorAlarmState) As String
            Select Case state
                Case DoorPhysicalState.Open
                    Select Case mode
                        Case DoorLockMode.Locked
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorOpenLocked
                        Case DoorLockMode.Unlocked
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorOpenUnlocked
                        Case DoorLockMode.Unknown
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorOpen
                        Case Else
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorUnknown
                    End Select
                Case DoorPhysicalState.Closed
                    Select Case mode
                        Case DoorLockMode.Locked
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorClosedLocked
                        Case DoorLockMode.Unlocked
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorClosedUnlocked
                        Case DoorLockMode.Unknown
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorClosed
                        Case Else
                            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorUnknown
                    End Select
                ' A fault ignores the mode and always shows the error icon.
                Case DoorPhysicalState.Fault
                    Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorError
                Case DoorPhysicalState.Unknown
                    Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorUnknown
            End Select

            ' Reached only for physical state values outside the four cases above.
            Return VideoOS.Platform.AccessControl.ACBuiltInIconKeys.DoorUnknown
        End Function

        Private Shared Function GetDoorMode(ByVal mode As DoorLockMode) As String
            Select Case mode
                ' Blocked reports the same state id as Locked, so the two differ only in the icon,
                ' where Blocked yields DoorUnknown.
                Case DoorLockMode.Locked, DoorLockMode.Blocked
                    Return "DoorLocked"
                Case DoorLockMode.Unlocked
                    Return "DoorUnlocked"
                Case Else
                    'Unknown
                    Return "DoorLockStateUnknown"
            End Select
        End Function

        Private Shared Function GetDoorPhysicalState(ByVal state As DoorPhysicalState) As String
            Select Case state
                Case DoorPhysicalState.Open
                    Return "DoorOpen"
                Case DoorPhysicalState.Closed
                    Return "DoorClosed"
                ' Fault has no state id of its own and reports the same Unknown string as an
                ' unknown state, so the fault shows only through the DoorError icon.
                Case DoorPhysicalState.Fault
                    Return "Unknown"
                Case Else
                    'Unknown
                    Return "Unknown"
            End Select
        End Function

        Private Shared Function GetDoorAlarmState(ByVal state As DoorAlarmState) As String
            Select Case state
                Case DoorAlarmState.DoorForcedOpen
                    Return "DoorForcedOpen"
                Case DoorAlarmState.DoorLeftOpen
                    Return "DoorLeftOpen"
                Case DoorAlarmState.DoorOpenTooLong
                    Return "DoorOpenTooLong"
                ' Normal and any other unlisted value return an empty string; Status calls this
                ' only when AlarmState is not Normal.
                Case Else
                    'DoorAlarmState.Normal
                    Return String.Empty
            End Select
        End Function

#End Region

    End Class

End Namespace
