Imports System.Collections.Generic
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Plugin
    ''' <summary>
    ''' Represent a simple config item.
    ''' </summary>
    Friend MustInherit Class ConfigurationItem

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ConfigurationItem"/> class.
        ''' </summary>
        ''' <param name="id">The item Id.</param>
        ''' <param name="name">The item display name.</param>
        Friend Sub New(id As String, name As String)
            ' Id and Name can only be set here, so they stay fixed for the item's lifetime.
            Me.Id = id
            Me.Name = name
        End Sub

        ''' <summary>
        ''' Gets the operation id of this item. This is a globally unique id for the object in the Plugin
        ''' and can be used from the client configuration.
        ''' </summary>
        Friend Property Id As String
            Get
                Return m_Id
            End Get
            Private Set
                m_Id = Value
            End Set
        End Property
        Private m_Id As String

        ''' <summary>
        ''' Gets the display name of the item.
        ''' </summary>
        ''' <value>
        ''' The name.
        ''' </value>
        Friend Property Name As String
            Get
                Return m_Name
            End Get
            Private Set
                m_Name = Value
            End Set
        End Property
        Private m_Name As String

        ''' <summary>
        ''' Gets the unique <see cref="ACState"/> of this item in the Access Control system.
        ''' </summary>
        ''' <value>
        ''' <c>null</c> is not allowed.
        ''' </value>
        Friend Overridable ReadOnly Property Status() As ACState
            Get
                ' The default state carries no state names and no properties, and each call builds
                ' a new ACState. The property is Overridable so derived items can report real
                ' states.
                Return New ACState(Me.Id, New String() {}, "", Nothing)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Represent a simple config item with children and parent.
    ''' </summary>
    Friend MustInherit Class ConfigurationItem(Of TParent, TChild)
        Inherits ConfigurationItem

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ConfigurationItem(Of TParent, TChild)"/> class.
        ''' </summary>
        ''' <param name="id">The item Id.</param>
        ''' <param name="name">The item display name.</param>
        ''' <param name="parent">The parent item or null if root item.</param>
        Friend Sub New(id As String, name As String, parent As TParent)
            MyBase.New(id, name)
            ' Parent is fixed after construction, so moving an item in the hierarchy needs a new
            ' item.
            Me.Parent = parent
            ' Children starts empty and never becomes Nothing. The list reference is fixed, but
            ' its contents can be changed through the getter.
            Me.Children = New List(Of TChild)()
        End Sub

        ''' <summary>
        ''' Gets the parent item.
        ''' </summary>
        ''' <value>
        ''' The parent.
        ''' </value>
        Friend Property Parent() As TParent
            Get
                Return m_Parent
            End Get
            Private Set
                m_Parent = Value
            End Set
        End Property
        Private m_Parent As TParent

        ''' <summary>
        ''' Gets all children items.
        ''' </summary>
        ''' <value>
        ''' The children.
        ''' </value>
        Friend Property Children() As List(Of TChild)
            Get
                Return m_Children
            End Get
            Private Set
                m_Children = Value
            End Set
        End Property
        Private m_Children As List(Of TChild)

    End Class

End Namespace
