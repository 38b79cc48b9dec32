' Keeps the Access Control view of server, controller and door states in step and pushes changes
' through FireStatesChanged, inherited from ACStateManager. GetStates answers queries by looking
' up each id. The Set methods and DoorStatusChanged, called from EventManager, first change
' connection flags or reset door statuses and then fire the resulting Status snapshots. Taking a
' server offline cascades to each controller among its children and from there to their doors.
' Bringing a server online reports only the server, and bringing a controller online reports the
' controller and its parent.
Imports VideoOS.Platform.AccessControl

Namespace Managers

    Public Class StateManager
        Inherits VideoOS.Platform.AccessControl.Plugin.ACStateManager

        Private _system As Plugin.ISystem

        Friend Sub New(ByVal system As Plugin.ISystem)
            _system = system
        End Sub

        ''' <summary>
        ''' Ids with no configuration item are dropped, so the result can be shorter than the input
        ''' and contains no Nothing entries. ToArray runs the lookups once, at call time.
        ''' </summary>
        Public Overrides Function GetStates(ByVal operationableInstanceIds As IEnumerable(Of String)) As IEnumerable(Of VideoOS.Platform.AccessControl.Plugin.ACState)
            Return operationableInstanceIds.Select(Function(id) _system.ConfigurationManager.LookupItem(Of Plugin.ConfigurationItem)(id)).Where(Function(item) item IsNot Nothing).Select(Function(item) item.Status).ToArray()
        End Function

        Friend Sub DoorStatusChanged(ByVal Door As Plugin.DoorItem)
            FireStatesChanged(New VideoOS.Platform.AccessControl.Plugin.ACState() {Door.Status})
        End Sub

        Friend Sub SetServerOffline(ByVal serverItem As Plugin.ServerItem)
            Try

                If IsNothing(serverItem) Then
                    Return
                End If
                serverItem.Connected = False
                Dim states = New List(Of VideoOS.Platform.AccessControl.Plugin.ACState) From {serverItem.Status}
                FireStatesChanged(states)

                ' Children are enumerated as DoorControllerItem, so each controller is taken
                ' offline, along with its doors, after the server state has been fired.
                For Each controller As Plugin.DoorControllerItem In serverItem.Children
                    SetDoorControllerOffline(controller)
                Next
            Catch
                'ne radi nista ako greska
            End Try
        End Sub

        Friend Sub SetServerOnline(ByVal serverItem As Plugin.ServerItem)
            Try
                If IsNothing(serverItem) Then
                    Return
                End If

                serverItem.Connected = True
                Dim states = New List(Of VideoOS.Platform.AccessControl.Plugin.ACState) From {serverItem.Status}
                FireStatesChanged(states)


            Catch
                'ne radi nista ako greska
            End Try
        End Sub

        Friend Sub SetDoorControllerOffline(ByVal doorController As Plugin.DoorControllerItem)
            doorController.Connected = False

            ' Doors are reset before their Status is read below, so the fired states carry the
            ' reset values. The parent server's status comes first in the list.
            For Each door In doorController.Children
                door.ResetStatus()
            Next

            Dim states As New List(Of VideoOS.Platform.AccessControl.Plugin.ACState) From {
                doorController.Parent.Status,
                doorController.Status
            }

            states.AddRange(doorController.Children.Select(Function(door) door.Status))
            FireStatesChanged(states)

            VideoOS.Platform.AccessControl.Plugin.ACUtil.Log(False, "RenreRoStateManager",
                       String.Format(Globalization.CultureInfo.InvariantCulture, "Controller {0} offline.", doorController.Name))

        End Sub

        Friend Sub SetDoorControllerOnline(ByVal doorController As Plugin.DoorControllerItem)
            doorController.Connected = True
            Dim states As New List(Of VideoOS.Platform.AccessControl.Plugin.ACState) From {
                doorController.Parent.Status,
                doorController.Status
            }

            FireStatesChanged(states)
            VideoOS.Platform.AccessControl.Plugin.ACUtil.Log(False, "RenreRoStateManager",
                       String.Format(Globalization.CultureInfo.InvariantCulture, "Controller {0} online.", doorController.Name))

        End Sub

        Private Class ServerState
        End Class

    End Class

End Namespace
