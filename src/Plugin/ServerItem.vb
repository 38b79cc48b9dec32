' Models the root server node, with no parent and DoorControllerItem children, and exposes its
' connection as platform state. The Connected flag is stored as given, and Status rebuilds an
' ACState from it on every read, pairing one state type id and one built-in icon with a
' connection-message property whose text comes from the resources.
Namespace Plugin

    Friend Class ServerItem
        Inherits ConfigurationItem(Of Object, DoorControllerItem)

#Region "Fields"

        Private m_Connected As Boolean

#End Region

#Region "Properties"
        
        ''' <summary>
        ''' Plain stored flag with no side effects; the new value shows up only when Status is read
        ''' again.
        ''' </summary>
        Friend Property Connected() As Boolean
            Get
                
                Return m_Connected
            End Get
            Set(ByVal value As Boolean)
                
                m_Connected = value
                
            End Set
        End Property


        Friend Overrides ReadOnly Property Status() As VideoOS.Platform.AccessControl.Plugin.ACState
            Get
                ' A new list is built per read, so each returned state has its own property
                ' collection, and it always holds exactly one ServerStatusConnectionMessage entry.
                Dim properties As List(Of VideoOS.Platform.AccessControl.Plugin.ACProperty) = New List(Of VideoOS.Platform.AccessControl.Plugin.ACProperty)()
                If Connected Then
                    properties.Add(New VideoOS.Platform.AccessControl.Plugin.ACProperty(VideoOS.Platform.AccessControl.TypeCategories.ACBuiltInStateProperties.ServerStatusConnectionMessage, Resources.Property_ConnectedMsg))
                    Return New VideoOS.Platform.AccessControl.Plugin.ACState(Me.Id, New String() {"ServerConnected"}, VideoOS.Platform.AccessControl.ACBuiltInIconKeys.ServerConnected, properties)
                Else
                    properties.Add(New VideoOS.Platform.AccessControl.Plugin.ACProperty(VideoOS.Platform.AccessControl.TypeCategories.ACBuiltInStateProperties.ServerStatusConnectionMessage, Resources.Property_NotConnectedMsg))
                    Return New VideoOS.Platform.AccessControl.Plugin.ACState(Me.Id, New String() {"ServerConnectionFailed"}, VideoOS.Platform.AccessControl.ACBuiltInIconKeys.ServerDisconnected, properties)
                End If
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="ServerItem"/> instance with the specified id and name.
        ''' </summary>
        ''' <param name="id">The item id.</param>
        ''' <param name="name">The item name.</param>
        Friend Sub New(ByVal id As String, ByVal name As String)
            ' Nothing as parent makes this a top-level item; Connected starts at the Boolean
            ' default False, so Status reports ServerConnectionFailed until a caller sets it.
            MyBase.New(id, name, Nothing)
        End Sub

#End Region

    End Class

End Namespace
