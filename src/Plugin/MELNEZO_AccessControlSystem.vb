' Acts as one access control system instance for the host platform. It owns six manager objects
' and exposes each of them twice: through the ACSystem overrides, and again under its concrete
' type through ISystem. It also feeds host-supplied settings into the configuration manager. Init
' must run before Close or SetProperties, because both of those use the configuration manager that
' Init creates. Each manager receives this instance when it is constructed, so the managers can
' reach one another through the ISystem properties.
Imports RenreRo.Managers
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Plugin
	Public Class MELNEZO_AccessControlSystem
        Inherits ACSystem
        Implements ISystem
        ''' <summary>
        ''' All six manager fields stay Nothing until Init runs, so every manager property below
        ''' returns Nothing before then.
        ''' </summary>
        Private _connectionManager As ConnectionManager
        Private _configurationManager As ConfigurationManager
        Private _credentialHolderManager As CredentialHolderManager
        Private _commandManager As CommandManager
        Private _stateManager As StateManager
        Private _eventManager As EventManager
        Private _externalCommands As New List(Of ACExternalCommand)()
        Private _pluginId As Guid

        ''' <summary>
        ''' Gets the Connection Manager
        ''' </summary>
        Public Overrides ReadOnly Property ConnectionManager As ACConnectionManager
            Get
                Return _connectionManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the Configuration Manager
        ''' </summary>
        Public Overrides ReadOnly Property ConfigurationManager As ACConfigurationManager
            Get
                Return _configurationManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the Credential Holder Manager
        ''' </summary>
        Public Overrides ReadOnly Property CredentialHolderManager As ACCredentialHolderManager
            Get
                Return _credentialHolderManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the Command Manager
        ''' </summary>
        Public Overrides ReadOnly Property CommandManager As ACCommandManager
            Get
                Return _commandManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the State Manager
        ''' </summary>
        Public Overrides ReadOnly Property StateManager As ACStateManager
            Get
                Return _stateManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the Event Manager
        ''' </summary>
        Public Overrides ReadOnly Property EventManager As ACEventManager
            Get
                Return _eventManager
            End Get
        End Property

        Public Overrides ReadOnly Property ExternalCommands As IEnumerable(Of ACExternalCommand)
            Get
                Return _externalCommands
            End Get
        End Property

        ''' <summary>
        ''' These explicit ISystem implementations return the same objects as the ACSystem overrides
        ''' above, but typed as the concrete manager classes, so callers holding an ISystem get
        ''' those types without casting.
        ''' </summary>
        Private ReadOnly Property ISystem_ConnectionManager As ConnectionManager Implements ISystem.ConnectionManager
            Get
                Return _connectionManager
            End Get
        End Property

        Private ReadOnly Property ISystem_ConfigurationManager As ConfigurationManager Implements ISystem.ConfigurationManager
            Get
                Return _configurationManager
            End Get
        End Property

        Private ReadOnly Property ISystem_CredentialHolderManager As CredentialHolderManager Implements ISystem.CredentialHolderManager
            Get
                Return _credentialHolderManager
            End Get
        End Property

        Private ReadOnly Property ISystem_CommandManager As CommandManager Implements ISystem.CommandManager
            Get
                Return _commandManager
            End Get
        End Property

        Private ReadOnly Property ISystem_StateManager As StateManager Implements ISystem.StateManager
            Get
                Return _stateManager
            End Get
        End Property

        Private ReadOnly Property ISystem_EventManager As EventManager Implements ISystem.EventManager
            Get
                Return _eventManager
            End Get
        End Property

        ''' <summary>
        ''' The id is only stored here; no manager is created until Init.
        ''' </summary>
        Public sub New(pluginId As Guid)
            _pluginId = pluginId
        End Sub

		Public ReadOnly Property PluginId As Guid
			Get
				Return _pluginId
			End Get
		End Property
		''' <summary>
		''' Builds every manager with a reference to this system, and only the configuration manager
		''' also receives the host configuration. Calling Init again replaces all six instances.
		''' </summary>
		Public Overrides Sub Init(configuration As ACConfiguration)
            _connectionManager = New ConnectionManager(Me)
            _configurationManager = New ConfigurationManager(Me, configuration)
            _credentialHolderManager = New CredentialHolderManager(Me)
            _commandManager = New CommandManager(Me)
            _stateManager = New StateManager(Me)
            _eventManager = New EventManager(Me)
        End Sub

        ''' <summary>
        ''' Only the configuration is unloaded; the other managers are left as they are. This throws
        ''' if Init has not run, since the configuration manager is still Nothing.
        ''' </summary>
        Public Overrides Sub Close()
            _configurationManager.UnloadConfiguration()
        End Sub
		''' <summary>
		''' Applies each setting by key to the configuration manager. Keys not listed are ignored,
		''' and because settings are applied in order, a later duplicate key overwrites an earlier
		''' one.
		''' </summary>
		Public Overrides Sub SetProperties(properties As IEnumerable(Of ACProperty))
			For Each setting In properties
				Select Case setting.Key
                    Case "ACAddress"
                        _configurationManager.Address = setting.Value
                    Case "ACPort"
                        ' TryParse writes 0 into prt when parsing fails, so the current port is
                        ' restored afterwards. For example, a value of abc leaves Port unchanged
                        ' instead of setting it to 0.
                        Dim prt As Integer = _configurationManager.Port
                        If Not Int32.TryParse(setting.Value, prt) Then prt = _configurationManager.Port
                        _configurationManager.Port = prt
                    Case "ACUser"
                        _configurationManager.AdminUser = setting.Value 
                    Case "ACPassword"
                        _configurationManager.AdminPassword = setting.Value
                    Case "ACEventPollingPeriod"
                        ' Uses the same fallback as the port, so an unparsable value keeps the
                        ' current polling period. Range checks live in the plug-in's
                        ' ValidateProperties, not here.
                        Dim per As Integer = _configurationManager.EventPollingPeriodMs
                        If Not Int32.TryParse(setting.Value, per) Then per = _configurationManager.EventPollingPeriodMs
                        _configurationManager.EventPollingPeriodMs = per
                End Select
			Next
		End Sub
	End Class
End Namespace
