Imports VideoOS.Platform.AccessControl.Plugin

Namespace Managers
    Public Class CommandManager
        Inherits ACCommandManager
        Private _system As Plugin.ISystem

        Friend Sub New(system As Plugin.ISystem)
            _system = system
        End Sub
        'Commands that are not relevant for your integration may be removed.
        Public Overrides Function ExecuteCommand(operationableInstanceId As String, commandTypeId As String) As ACCommandResult
            'Pass the message on to the connection part. Remember to switch case if using generic commands.
            Select Case commandTypeId
                ' Door command ids must match what ExecuteDoorCommand expects; any id not listed
                ' in either case reaches the error branch.
                Case "Command12", "Command13", "Command14"
                    Return _system.ConnectionManager.ExecuteDoorCommand(operationableInstanceId, commandTypeId)
                Case "Enable Output 1", "Disable Output 1", "Activate Output 1",
                    "Enable Output 2", "Disable Output 2", "Activate Output 2"
                    Return _system.ConnectionManager.ExecuteOutputCommand(operationableInstanceId, commandTypeId)
                Case Else
                    ' Unknown ids return a failed result instead of throwing; the message is the
                    ' resource text with the id appended.
                    Return New ACCommandResult(False, Resources.ErrorSendingCommand & commandTypeId)
            End Select
        End Function
    End Class
End Namespace
