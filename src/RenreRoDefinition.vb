' Identifies the access control plugin package to the host and holds the plugin instances it
' exposes; Init adds one RenreRo instance to the list and Close empties it.
Imports VideoOS.Platform.AccessControl.Plugin

Class RenreRoDefinition
	Inherits ACPluginDefinition

       ''' <summary>
       ''' ACPlugins hands out this same list object, so Init and Close change what earlier callers
       ''' see.
       ''' </summary>
       Private ReadOnly _accessControlPlugins As List(Of ACPlugin) = new List(Of ACPlugin)

       Public Overrides ReadOnly Property Id As Guid
           Get
               Return New Guid("D9BC60E7-F8BF-430C-AF49-026FB63AB31D")
           End Get
       End Property

       Public Overrides ReadOnly Property Name As String
		Get
			Return "MELNEZO Access Control Plugin"
		End Get
	End Property

	Public Overrides ReadOnly Property Manufacturer As String
		Get
			Return "LANNEZO"
		End Get
	End Property

	Public Overrides ReadOnly Property VersionString As String
		Get
			' Read from assembly metadata, so it follows the build.
			Return Me.GetType().Assembly.GetName().Version.ToString
		End Get
	End Property

	Public Overrides ReadOnly Property ACPlugins As List(Of ACPlugin)
		Get
               Return _accessControlPlugins
           End Get
	End Property

	Public Overrides Sub Init()
           _accessControlPlugins.Add(New RenreRo.Plugin.RenreRo(New Guid("EFEA5AA8-5073-41FE-A747-6A0600471834"), "MELNEZO Access Control System"))
       End Sub

	Public Overrides Sub Close()
           _accessControlPlugins.Clear()
       End Sub
End Class
