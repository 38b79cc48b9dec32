' Declares one access point to six read-only managers from RenreRo.Managers. Code given an ISystem
' reaches commands, configuration, connections, credential holders, events and state through it.
Imports RenreRo.Managers

Namespace Plugin

    Friend Interface ISystem

        ReadOnly Property CommandManager As CommandManager


        ReadOnly Property ConfigurationManager As ConfigurationManager

        ReadOnly Property ConnectionManager As ConnectionManager


        ReadOnly Property CredentialHolderManager As CredentialHolderManager

        ReadOnly Property EventManager As EventManager

        ReadOnly Property StateManager As StateManager

    End Interface
End Namespace
