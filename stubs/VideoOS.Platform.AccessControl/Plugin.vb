' Stand-in for the host's access-control plug-in SDK: the classes that a plug-in inherits. The host
' (the video-management event server) loads a plug-in definition, takes its plug-ins, makes a system
' and calls its managers; the managers report back through the events below.
Imports System.Drawing

Namespace Plugin
    Public MustInherit Class ACPluginDefinition
        Public MustOverride ReadOnly Property Id As Guid
        Public MustOverride ReadOnly Property Name As String
        Public MustOverride ReadOnly Property Manufacturer As String
        Public MustOverride ReadOnly Property VersionString As String
        Public MustOverride ReadOnly Property ACPlugins As List(Of ACPlugin)
        Public MustOverride Sub Init()
        Public MustOverride Sub Close()
    End Class

    Public MustInherit Class ACPlugin
        Public MustOverride ReadOnly Property Id As Guid
        Public MustOverride ReadOnly Property Name As String
        Public MustOverride ReadOnly Property Icon As Image
        Public MustOverride ReadOnly Property Version As Version
        Public MustOverride ReadOnly Property VersionText As String
        Public MustOverride Sub Init()
        Public MustOverride Sub Close()
        Public MustOverride Function GetIcons() As IEnumerable(Of ACIconInfo)
        Public MustOverride Function GetCategories() As IEnumerable(Of ACCategoryInfo)
        Public MustOverride Function GenerateAccessControlSystem() As ACSystem
        Public MustOverride Function GetPropertyDefinitions() As IEnumerable(Of ACPropertyDefinition)
        Public MustOverride Function ValidateProperties(properties As IEnumerable(Of ACProperty)) As ACPropertyValidationResult
    End Class

    Public MustInherit Class ACSystem
        Public MustOverride ReadOnly Property ConnectionManager As ACConnectionManager
        Public MustOverride ReadOnly Property ConfigurationManager As ACConfigurationManager
        Public MustOverride ReadOnly Property CredentialHolderManager As ACCredentialHolderManager
        Public MustOverride ReadOnly Property CommandManager As ACCommandManager
        Public MustOverride ReadOnly Property StateManager As ACStateManager
        Public MustOverride ReadOnly Property EventManager As ACEventManager
        Public MustOverride ReadOnly Property ExternalCommands As IEnumerable(Of ACExternalCommand)
        Public MustOverride Sub Init(configuration As ACConfiguration)
        Public MustOverride Sub Close()
        Public MustOverride Sub SetProperties(properties As IEnumerable(Of ACProperty))
    End Class

    Public MustInherit Class ACConnectionManager
        Public MustOverride Sub Connect()
        Public MustOverride Sub Disconnect()
    End Class

    Public MustInherit Class ACConfigurationManager
        ''' <summary>The host asks for the item tree; it stores the answer and hands it to Init later.</summary>
        Public MustOverride Function GetConfiguration() As ACConfiguration
    End Class

    Public MustInherit Class ACCommandManager
        Public MustOverride Function ExecuteCommand(operationableInstanceId As String, commandTypeId As String) As ACCommandResult
    End Class

    Public MustInherit Class ACStateManager
        Public Event StatesChanged(sender As Object, states As IEnumerable(Of ACState))

        Public MustOverride Function GetStates(operationableInstanceIds As IEnumerable(Of String)) As IEnumerable(Of ACState)

        Protected Sub FireStatesChanged(states As IEnumerable(Of ACState))
            RaiseEvent StatesChanged(Me, states)
        End Sub
    End Class

    Public MustInherit Class ACEventManager
        Public Event EventsOccurred(sender As Object, events As IEnumerable(Of ACEvent))

        Protected Sub FireEventsOccurred(events As IEnumerable(Of ACEvent))
            RaiseEvent EventsOccurred(Me, events)
        End Sub
    End Class

    Public MustInherit Class ACCredentialHolderManager
        Public Event CredentialHoldersChanged(sender As Object, credentialHolders As IEnumerable(Of ACCredentialHolder))
        Public Event CredentialHoldersInvalidated(sender As Object, credentialHolderIds As IEnumerable(Of String))

        Public MustOverride ReadOnly Property CredentialHolderSearchSupported As Boolean
        Public MustOverride ReadOnly Property CredentialHolderImageOverrideEnabled As Boolean
        Public MustOverride Function GetCredentialHolder(credentialHolderId As String) As ACCredentialHolder
        Public MustOverride Function SearchCredentialHolders(searchString As String, searchLimit As Integer) As ACCredentialHolderSearchResults

        Protected Sub FireCredentialHoldersChanged(credentialHolders As IEnumerable(Of ACCredentialHolder))
            RaiseEvent CredentialHoldersChanged(Me, credentialHolders)
        End Sub

        Protected Sub FireCredentialHoldersInvalidated(credentialHolderIds As IEnumerable(Of String))
            RaiseEvent CredentialHoldersInvalidated(Me, credentialHolderIds)
        End Sub
    End Class
End Namespace
