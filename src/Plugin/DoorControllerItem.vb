' Models a door controller as a configuration node whose parent is a ServerItem and whose children
' are DoorItem objects, and turns its single connection flag into the state the access control
' platform reads. Setting Connected changes only the stored flag, and Status builds a fresh
' ACState from it on every read.
Namespace Plugin

    Friend Class DoorControllerItem
        Inherits ConfigurationItem(Of ServerItem, DoorItem)

#Region "Fields"
        Private m_Connected As Boolean
#End Region

#Region "Properties"


        ''' <summary>
        ''' Plain stored flag with no side effects; a caller sets it and then reads Status again to
        ''' see the change, since nothing here raises a notification.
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
                ' Each state carries exactly one state type id, spelled the same as
                ' DoorControllerStatusId.Connected or ConnectionFailed, plus the matching built-in
                ' controller icon and no properties.
                If Connected Then
                    Return New VideoOS.Platform.AccessControl.Plugin.ACState(Me.Id, New String() {"DoorControllerConnected"}, VideoOS.Platform.AccessControl.ACBuiltInIconKeys.ControllerConnected, Nothing)
                Else
                    Return New VideoOS.Platform.AccessControl.Plugin.ACState(Me.Id, New String() {"DoorControllerConnectionFailed"}, VideoOS.Platform.AccessControl.ACBuiltInIconKeys.ControllerDisconnected, Nothing)
                   
                End If

            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="DoorControllerItem"/> instance with the specified id, name and parent.
        ''' </summary>
        ''' <param name="id">The item id.</param>
        ''' <param name="name">The item name.</param>
        ''' <param name="parent">The parent item.</param>
        Friend Sub New(ByVal id As String, ByVal name As String, ByVal parent As ServerItem)
            MyBase.New(id, name, parent)
            ' New controllers start disconnected, so Status reports DoorControllerConnectionFailed
            ' until a caller sets Connected to True.
            Connected = False
        End Sub

#End Region

    End Class

End Namespace
