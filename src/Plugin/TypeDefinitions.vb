' Defines the command, event and state types for servers, door controllers, doors and access
' points, each exposed as a shared read-only property. Every type pairs a string id with a display
' name from Resources, an icon key from the built-in set, a property list, and one or no category
' string. None of the properties keeps state. Each getter builds new objects on every call, so
' callers can read them in any order and get separate instances each time. Some ids are made by
' joining "Event" with an integer, and for access points that same string is also the resource key
' for the name.
Imports VideoOS.Platform.AccessControl
Imports VideoOS.Platform.AccessControl.Elements
Imports VideoOS.Platform.AccessControl.Plugin
Imports VideoOS.Platform.AccessControl.TypeCategories

Namespace Plugin

    ''' <summary>
    ''' Helper class that contains the definitions of all AC types handled by this plugin
    ''' </summary>
    Friend Class TypeDefinitions
#Region "Access control commands"
        ''' <summary>
        ''' Two door-controller commands that differ only in their id, their resource name and their
        ''' final integer argument. Both take the generic command icon and have no properties or
        ''' categories. A new array is built on each read.
        ''' </summary>
        Friend Shared ReadOnly Property DoorControllerCommands As ACCommandType()
            Get
                Return {
                    New ACCommandType("Activate Output 1", Resources.ActivateOutput1, ACBuiltInIconKeys.Command, Properties.Empty, Categories.Empty, 1),
                    New ACCommandType("Activate Output 2", Resources.ActivateOutput2, ACBuiltInIconKeys.Command, Properties.Empty, Categories.Empty, 2)}
            End Get
        End Property

        ''' <summary>
        ''' The only door command: a single entry with the generic command icon, empty properties
        ''' and categories, and 1 as its final argument.
        ''' </summary>
        Friend Shared ReadOnly Property DoorCommands As ACCommandType()
            Get
                Return {
                    New ACCommandType("Command12", Resources.Command12, ACBuiltInIconKeys.Command, Properties.Empty, Categories.Empty, 1)}
            End Get
        End Property
#End Region

#Region "Access control events"
        ''' <summary>
        ''' Events raised for the server connection and for hardware communication. It returns a
        ''' List typed as IEnumerable, so callers only see enumeration, and each read makes a new
        ''' list.
        ''' </summary>
        Friend Shared ReadOnly Property ServerEventTypes As IEnumerable(Of ACEventType)
            Get
                ' The list keeps entries in the order they are added, so callers that enumerate
                ' see connecting, connected and disconnected first, then the configuration and
                ' hardware events.
                Dim eventTypes As New List(Of ACEventType)()
                eventTypes.Add(New ACEventType("MELNEZO_SystemConnecting", Resources.Event_ServerConnecting, "", Properties.Empty, Categories.Empty))
                eventTypes.Add(New ACEventType("MELNEZO_SystemConnected", Resources.Event_ServerConnected, "", Properties.Empty, Categories.Empty))
                eventTypes.Add(New ACEventType("MELNEZO_SystemDisconnected", Resources.Event_ServerDisconnected, "", Properties.Empty, Categories.Empty))
                eventTypes.Add(New ACEventType("SystemConfigurationChanged", Resources.SystemConfigurationChanged, "", Properties.Empty, Categories.Empty))
                ' HardwareCommunicationStopped is the only server event with a category (Warning).
                ' The other five pass Categories.Empty, including its counterpart
                ' HardwareCommunicationStarted.
                eventTypes.Add(New ACEventType("HardwareCommunicationStopped", Resources.HardwareCommunicationStopped, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}))
                eventTypes.Add(New ACEventType("HardwareCommunicationStarted", Resources.HardwareCommunicationStarted, "", Properties.Empty, Categories.Empty))

                ' The list is returned directly rather than copied. Because the getter builds a
                ' fresh list each time, a caller that casts it back and changes it does not affect
                ' later reads.
                Return eventTypes
            End Get
        End Property

        ''' <summary>
        ''' The 24 door-controller event types are returned as an array typed as IEnumerable.
        ''' Event180 and Event185 are Alarm, Event41001 is Warning, and every other entry is Ignore.
        ''' Only the last four (184, 185, 209, 210) carry the controller icon key.
        ''' </summary>
        Friend Shared ReadOnly Property DoorControllerEventTypes As IEnumerable(Of ACEventType)
            Get
                ' Ids here are written out as literal strings with strongly typed resource names.
                ' If an id changes, its Resources property has to change with it, because nothing
                ' ties the two together.
                Return New ACEventType() {
                    New ACEventType("Event41001", Resources.Event41001, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}),
                    New ACEventType("Event41002", Resources.Event41002, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1341", Resources.Event1341, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1351", Resources.Event1351, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1342", Resources.Event1342, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1352", Resources.Event1352, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event180", Resources.Event180, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}),
                    New ACEventType("Event181", Resources.Event181, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1391", Resources.Event1391, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1401", Resources.Event1401, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1411", Resources.Event1411, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1421", Resources.Event1421, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1431", Resources.Event1431, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1392", Resources.Event1392, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1402", Resources.Event1402, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1412", Resources.Event1412, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1422", Resources.Event1422, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1432", Resources.Event1432, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event1", Resources.Event1, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event2", Resources.Event2, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event184", Resources.Event184, ACBuiltInIconKeys.Controller, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event185", Resources.Event185, ACBuiltInIconKeys.Controller, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}),
                    New ACEventType("Event209", Resources.Event209, ACBuiltInIconKeys.Controller, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event210", Resources.Event210, ACBuiltInIconKeys.Controller, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore})
                    }
            End Get
        End Property

        ''' <summary>
        ''' The 14 door event types are built with a List and then copied into an array, unlike the
        ''' neighbouring properties, which use array literals. Each id is "Event" joined with an
        ''' integer; for example, "Event" &amp; 128 gives "Event128".
        ''' </summary>
        Friend Shared ReadOnly Property DoorEventTypes As ACEventType()
            Get
                ' The icon and category vary by entry. For example, 129 and 131 use DoorOpenLocked
                ' with Alarm, 130 uses DoorOpenLocked with Warning, and 151 pairs
                ' DoorClosedUnlocked with Alarm.
                Dim eventTypes As New List(Of ACEventType)()
                ' VB's & operator turns the integer into its decimal text before joining, so this
                ' id equals the literal "Event128", and the name still comes from the strongly
                ' typed Resources.Event128.
                eventTypes.Add(New ACEventType("Event" & 128, Resources.Event128, ACBuiltInIconKeys.DoorOpen, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                eventTypes.Add(New ACEventType("Event" & 129, Resources.Event129, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}))
                eventTypes.Add(New ACEventType("Event" & 130, Resources.Event130, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}))
                eventTypes.Add(New ACEventType("Event" & 131, Resources.Event131, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}))
                eventTypes.Add(New ACEventType("Event" & 133, Resources.Event133, ACBuiltInIconKeys.DoorClosed, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                eventTypes.Add(New ACEventType("Event" & 136, Resources.Event136, ACBuiltInIconKeys.Door, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                eventTypes.Add(New ACEventType("Event" & 137, Resources.Event137, ACBuiltInIconKeys.DoorClosedLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}))
                eventTypes.Add(New ACEventType("Event" & 138, Resources.Event138, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}))
                ' Event132 is added after 137 and 138 rather than in numeric order. ToArray keeps
                ' insertion order, so it sits at index 8 of the result, which matters to any
                ' caller that relies on position.
                eventTypes.Add(New ACEventType("Event" & 132, Resources.Event132, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                eventTypes.Add(New ACEventType("Event" & 150, Resources.Event150, ACBuiltInIconKeys.DoorClosedLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                eventTypes.Add(New ACEventType("Event" & 151, Resources.Event151, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}))
                eventTypes.Add(New ACEventType("Event" & 152, Resources.Event152, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}))
                eventTypes.Add(New ACEventType("Event" & 153, Resources.Event153, ACBuiltInIconKeys.DoorClosedLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Alarm}))
                eventTypes.Add(New ACEventType("Event" & 154, Resources.Event154, ACBuiltInIconKeys.DoorClosedLocked, Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}))
                ' ToArray copies the list into a new array sized to the 14 entries, and the
                ' temporary list is then discarded.
                Return eventTypes.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The 29 access-point event types are grouped by outcome. Event30 is Ignore, ids 40 to 50
        ''' (without 44 and 49) are CredentialHolderAccessGranted, and ids 51 to 63 are
        ''' CredentialHolderAccessDenied except Event57, which is Ignore. The last six (3, 4, 182,
        ''' 183, 201, 202) are Ignore or Warning.
        ''' </summary>
        Friend Shared ReadOnly Property AccessPointEventTypes As ACEventType()
            Get
                ' For the numbered entries, the display name is looked up at run time through
                ' ResourceManager.GetString using the same "Event" & n string as the id, so id and
                ' resource key cannot drift apart. A missing resource is not caught when building;
                ' GetString returns Nothing in that case instead of throwing.
                Return {
                    New ACEventType("Event" & 30, Resources.ResourceManager.GetString("Event" & 30), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event" & 40, Resources.ResourceManager.GetString("Event" & 40), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 41, Resources.ResourceManager.GetString("Event" & 41), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 42, Resources.ResourceManager.GetString("Event" & 42), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 43, Resources.ResourceManager.GetString("Event" & 43), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 45, Resources.ResourceManager.GetString("Event" & 45), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 46, Resources.ResourceManager.GetString("Event" & 46), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 47, Resources.ResourceManager.GetString("Event" & 47), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 48, Resources.ResourceManager.GetString("Event" & 48), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 50, Resources.ResourceManager.GetString("Event" & 50), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessGranted}),
                    New ACEventType("Event" & 51, Resources.ResourceManager.GetString("Event" & 51), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 52, Resources.ResourceManager.GetString("Event" & 52), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 53, Resources.ResourceManager.GetString("Event" & 53), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 54, Resources.ResourceManager.GetString("Event" & 54), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 55, Resources.ResourceManager.GetString("Event" & 55), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 56, Resources.ResourceManager.GetString("Event" & 56), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 57, Resources.ResourceManager.GetString("Event" & 57), "", New ACProperty() {New ACProperty(Resources.Property_CardNr, String.Empty), New ACProperty(Resources.Property_Card, String.Empty)}, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event" & 58, Resources.ResourceManager.GetString("Event" & 58), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 59, Resources.ResourceManager.GetString("Event" & 59), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 60, Resources.ResourceManager.GetString("Event" & 60), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 61, Resources.ResourceManager.GetString("Event" & 61), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 62, Resources.ResourceManager.GetString("Event" & 62), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event" & 63, Resources.ResourceManager.GetString("Event" & 63), "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.CredentialHolderAccessDenied}),
                    New ACEventType("Event3", Resources.Event3, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event4", Resources.Event4, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event182", Resources.Event182, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}),
                    New ACEventType("Event183", Resources.Event183, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Ignore}),
                    New ACEventType("Event201", Resources.Event201, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning}),
                    New ACEventType("Event202", Resources.Event202, "", Properties.Empty, New String() {ACBuiltInEventTypeCategories.Warning})
                    }
            End Get
        End Property
#End Region

#Region "Access control states"
        ''' <summary>
        ''' Three server connection states, which can be told apart only by their id and name.
        ''' ServerConnecting and ServerConnectionFailed both map to
        ''' ServerStatusConnectionNotConnected with the disconnected icon, and only ServerConnected
        ''' maps to the connected category and icon.
        ''' </summary>
        Friend Shared ReadOnly Property ServerStateTypes As ACStateType()
            Get
                ' The array literal is typed by the property's return type, so each read yields a
                ' new ACStateType array in the order listed.
                Return {
                    New ACStateType("ServerConnecting", Resources.State_ServerConnecting, ACBuiltInIconKeys.ServerDisconnected, Properties.Empty, New String() {ACBuiltInStateTypeCategories.ServerStatusConnectionNotConnected}),
                    New ACStateType("ServerConnected", Resources.State_ServerConnected, ACBuiltInIconKeys.ServerConnected, Properties.Empty, New String() {ACBuiltInStateTypeCategories.ServerStatusConnectionConnected}),
                    New ACStateType("ServerConnectionFailed", Resources.State_ServerNotConnected, ACBuiltInIconKeys.ServerDisconnected, Properties.Empty, New String() {ACBuiltInStateTypeCategories.ServerStatusConnectionNotConnected})
                }
            End Get
        End Property

        ''' <summary>
        ''' Connected and connection-failed states for a door controller. They have the matching
        ''' connected and disconnected controller icons but no categories, unlike the server states,
        ''' which each carry a connection category.
        ''' </summary>
        Friend Shared ReadOnly Property DoorControllerStateTypes As ACStateType()
            Get
                Return {
                    New ACStateType("DoorControllerConnected", Resources.State_DoorControllerConnected, ACBuiltInIconKeys.ControllerConnected, Properties.Empty, Categories.Empty),
                    New ACStateType("DoorControllerConnectionFailed", Resources.State_DoorControllerNotConnected, ACBuiltInIconKeys.ControllerDisconnected, Properties.Empty, Categories.Empty)
                }
            End Get
        End Property

        ''' <summary>
        ''' The nine door states cover three groups: physical position (open, closed, unknown), lock
        ''' mode (locked, unlocked, unknown), and alarm conditions (forced open, left open, open too
        ''' long).
        ''' </summary>
        Friend Shared ReadOnly Property DoorStateTypes As ACStateType()
            Get
                ' The unknown states share a category with a known one. Unknown position maps to
                ' DoorStateClosed with the closed icon, and unknown lock mode maps to
                ' DoorStateUnlocked with the closed-unlocked icon. All three alarm states use
                ' DoorStateOpen with the open-locked icon, so only their ids and names tell them
                ' apart.
                Return {
                        New ACStateType("DoorOpen", Resources.State_DoorPhysicalStateOpen, ACBuiltInIconKeys.DoorOpen, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateOpen}),
                        New ACStateType("DoorClosed", Resources.State_DoorPhysicalStateClosed, ACBuiltInIconKeys.DoorClosed, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateClosed}),
                        New ACStateType("Unknown", Resources.State_DoorPhysicalStateUnknown, ACBuiltInIconKeys.DoorClosed, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateClosed}),
                        New ACStateType("DoorLocked", Resources.State_DoorModeLocked, ACBuiltInIconKeys.DoorClosedLocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateLocked}),
                        New ACStateType("DoorUnlocked", Resources.State_DoorModeUnlocked, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateUnlocked}),
                        New ACStateType("DoorLockStateUnknown", Resources.State_DoorLockModeUnknown, ACBuiltInIconKeys.DoorClosedUnlocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateUnlocked}),
                        New ACStateType("DoorForcedOpen", Resources.State_DoorAlarmStateForcedOpen, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateOpen}),
                        New ACStateType("DoorLeftOpen", Resources.State_DoorAlarmStateLeftOpen, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateOpen}),
                        New ACStateType("DoorOpenTooLong", Resources.State_DoorAlarmStateOpenTooLong, ACBuiltInIconKeys.DoorOpenLocked, Properties.Empty, New String() {ACBuiltInStateTypeCategories.DoorStateOpen})
                       }
            End Get
        End Property

#End Region
    End Class
End Namespace
