Namespace Plugin

    ''' <summary>
    ''' Leaf of the tree under a door. It adds nothing to ConfigurationItem and its child type is
    ''' Object.
    ''' </summary>
    Friend Class AccessPointItem
        Inherits ConfigurationItem(Of DoorItem, Object)

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="AccessPointItem"/> instance with the specified id, name and parent.
        ''' </summary>
        ''' <param name="id">The item id.</param>
        ''' <param name="name">The item name.</param>
        ''' <param name="parent">The parent item.</param>
        Friend Sub New(ByVal id As String, ByVal name As String, ByVal parent As DoorItem)
            MyBase.New(id, name, parent)
        End Sub

#End Region

    End Class

End Namespace
