' Stand-in for the host's access-control plug-in SDK: the values that pass between the host and a
' plug-in. Each keeps, of what its constructor is given, what a caller reads; the host would use
' the rest (icons, categories, tool tips and the like) for its own display.
Imports System.Drawing

Namespace Plugin
    Public Class ACProperty
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As String

        Public Sub New(key As String, value As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

    ''' <summary>One connection setting that the host shows and stores for a plug-in.</summary>
    Public Class ACPropertyDefinition
        Public ReadOnly Property Key As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property DefaultValue As String

        Public Sub New(key As String, displayName As String, defaultValue As String, group As Integer, isReadOnly As Boolean, toolTip As String, typeName As String, typeProperties As IEnumerable(Of ACProperty))
            Me.Key = key
            Me.DisplayName = displayName
            Me.DefaultValue = defaultValue
        End Sub
    End Class

    ''' <summary>Valid without arguments; otherwise names the failing key and why.</summary>
    Public Class ACPropertyValidationResult
        Public ReadOnly Property IsValid As Boolean
        Public ReadOnly Property Key As String
        Public ReadOnly Property Message As String

        Public Sub New()
            IsValid = True
        End Sub

        Public Sub New(key As String, message As String)
            Me.Key = key
            Me.Message = message
        End Sub
    End Class

    Public Class ACCommandResult
        Public ReadOnly Property Success As Boolean
        Public ReadOnly Property Message As String

        Public Sub New(success As Boolean, Optional message As String = Nothing)
            Me.Success = success
            Me.Message = message
        End Sub
    End Class

    ''' <summary>The state of one item: the ids of the state types that apply now.</summary>
    Public Class ACState
        Public ReadOnly Property Id As String
        Public ReadOnly Property StateTypeIds As IEnumerable(Of String)

        Public Sub New(id As String, stateTypeIds As IEnumerable(Of String), iconKey As String, properties As IEnumerable(Of ACProperty))
            Me.Id = id
            Me.StateTypeIds = stateTypeIds
        End Sub
    End Class

    ''' <summary>One event: its type, the item it comes from, and the credential holders that caused it.</summary>
    Public Class ACEvent
        Public ReadOnly Property Id As String
        Public ReadOnly Property EventTypeId As String
        Public ReadOnly Property SourceId As String
        Public ReadOnly Property Time As DateTime
        Public ReadOnly Property Message As String
        Public ReadOnly Property TriggerIds As IEnumerable(Of String)
        Public ReadOnly Property Properties As IEnumerable(Of ACProperty)

        Public Sub New(id As String, eventTypeId As String, sourceId As String, time As DateTime, message As String, requestData As String, triggerIds As IEnumerable(Of String), relatedIds As IEnumerable(Of String), properties As IEnumerable(Of ACProperty))
            Me.Id = id
            Me.EventTypeId = eventTypeId
            Me.SourceId = sourceId
            Me.Time = time
            Me.Message = message
            Me.TriggerIds = triggerIds
            Me.Properties = properties
        End Sub
    End Class

    Public Class ACCredentialHolder
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property CredentialHolderRoles As IEnumerable(Of String)
        Public ReadOnly Property Image As Image
        Public ReadOnly Property Properties As IEnumerable(Of ACProperty)

        Public Sub New(id As String, name As String, roles As IEnumerable(Of String), image As Image, properties As IEnumerable(Of ACProperty))
            Me.Id = id
            Me.Name = name
            CredentialHolderRoles = roles
            Me.Image = image
            Me.Properties = properties
        End Sub
    End Class

    Public Class ACCredentialHolderSearchResult
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property CredentialHolderRoles As IEnumerable(Of String)

        Public Sub New(id As String, name As String, roles As IEnumerable(Of String))
            Me.Id = id
            Me.Name = name
            CredentialHolderRoles = roles
        End Sub
    End Class

    Public Class ACCredentialHolderSearchResults
        Public ReadOnly Property Results As ACCredentialHolderSearchResult()
        Public ReadOnly Property HasMoreMatches As Boolean

        Public Sub New(results As ACCredentialHolderSearchResult(), hasMoreMatches As Boolean)
            Me.Results = results
            Me.HasMoreMatches = hasMoreMatches
        End Sub
    End Class

    Public Class ACIconInfo
    End Class

    Public Class ACCategoryInfo
    End Class

    ''' <summary>
    ''' Empty bodies in this stub: an icon, a category or an external command handed to the host
    ''' carries no data here, unlike the SDK classes, which hold what a plug-in gives them.
    ''' </summary>
    Public Class ACExternalCommand
    End Class

    ''' <summary>The host's log: here one line on the error output.</summary>
    Public NotInheritable Class ACUtil
        Public Shared Sub Log(isError As Boolean, location As String, message As String)
            Console.Error.WriteLine("{0:HH:mm:ss} {1} {2}: {3}", DateTime.Now, If(isError, "ERROR", "INFO"), location, message)
        End Sub
    End Class

    ''' <summary>The item tree that the host stores and hands back to Init at the next start.</summary>
    Public Class ACConfiguration
        Public ReadOnly Property ElementTypes As IEnumerable(Of Elements.ACElementType)
        Public ReadOnly Property Elements As IEnumerable(Of Elements.ACElement)

        Public Sub New(elementTypes As IEnumerable(Of Elements.ACElementType), elements As IEnumerable(Of Elements.ACElement))
            Me.ElementTypes = elementTypes
            Me.Elements = elements
        End Sub
    End Class
End Namespace

Namespace Elements
    ''' <summary>An event, state or command type, known by its id and display name.</summary>
    Public MustInherit Class ACTypeBase
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String

        Protected Sub New(id As String, name As String, iconKey As String, properties As IEnumerable(Of Plugin.ACProperty), categories As IEnumerable(Of String))
            Me.Id = id
            Me.Name = name
        End Sub
    End Class

    Public Class ACEventType
        Inherits ACTypeBase
        Public Sub New(id As String, name As String, iconKey As String, properties As IEnumerable(Of Plugin.ACProperty), categories As IEnumerable(Of String))
            MyBase.New(id, name, iconKey, properties, categories)
        End Sub
    End Class

    Public Class ACStateType
        Inherits ACTypeBase
        Public Sub New(id As String, name As String, iconKey As String, properties As IEnumerable(Of Plugin.ACProperty), categories As IEnumerable(Of String))
            MyBase.New(id, name, iconKey, properties, categories)
        End Sub
    End Class

    Public Class ACCommandType
        Inherits ACTypeBase
        Public Sub New(id As String, name As String, iconKey As String, properties As IEnumerable(Of Plugin.ACProperty), categories As IEnumerable(Of String), sortOrder As Integer)
            MyBase.New(id, name, iconKey, properties, categories)
        End Sub
    End Class

    ''' <summary>A kind of item, with the event, state and command types that its items have.</summary>
    Public Class ACElementType
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property EventTypes As IEnumerable(Of ACEventType)
        Public ReadOnly Property StateTypes As IEnumerable(Of ACStateType)
        Public ReadOnly Property CommandTypes As IEnumerable(Of ACCommandType)

        Public Sub New(id As String, name As String, iconKey As String, eventTypes As IEnumerable(Of ACEventType), stateTypes As IEnumerable(Of ACStateType), commandTypes As IEnumerable(Of ACCommandType))
            Me.Id = id
            Me.Name = name
            Me.EventTypes = eventTypes
            Me.StateTypes = stateTypes
            Me.CommandTypes = commandTypes
        End Sub
    End Class

    ''' <summary>One item of the tree, under the item whose id is ParentId.</summary>
    Public Class ACElement
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property ElementTypeId As String
        Public ReadOnly Property ParentId As String

        Public Sub New(id As String, name As String, elementTypeId As String, parentId As String, iconKey As String, eventTypeIds As IEnumerable(Of String), stateTypeIds As IEnumerable(Of String), commandTypeIds As IEnumerable(Of String))
            Me.Id = id
            Me.Name = name
            Me.ElementTypeId = elementTypeId
            Me.ParentId = parentId
        End Sub
    End Class
End Namespace
