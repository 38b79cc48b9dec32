Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host's side for the tests: makes the system as a host does (definition, its one plug-in,
''' GenerateAccessControlSystem, Init, SetProperties) and keeps everything the plug-in reports.
''' </summary>
Friend Class HostSide
    Implements IDisposable

    ''' <summary>
    ''' The host owns this definition, and Dispose closes it last.
    ''' </summary>
    Friend ReadOnly Definition As New RenreRoDefinition()
    Friend ReadOnly Plugin As ACPlugin
    Friend ReadOnly System As ACSystem
    Private ReadOnly _reports As New List(Of Object)

    Friend Sub New(Optional configuration As ACConfiguration = Nothing)
        Definition.Init()
        ' Single also checks that the definition registers exactly one plug-in.
        Plugin = Definition.ACPlugins.Single()
        System = Plugin.GenerateAccessControlSystem()
        System.Init(configuration)
        ' The handlers are attached after Init, so nothing raised during Init is kept.
        AddHandler System.EventManager.EventsOccurred, Sub(sender, events) Report(events)
        AddHandler System.StateManager.StatesChanged, Sub(sender, states) Report(states)
        AddHandler System.CredentialHolderManager.CredentialHoldersChanged, Sub(sender, holders) Report(holders)
        AddHandler System.CredentialHolderManager.CredentialHoldersInvalidated, Sub(sender, ids) Report(ids)
    End Sub

    ''' <summary>A system connecting to the stand-in on this port as this operator.</summary>
    Friend Shared Function Connecting(port As Integer, user As String, password As String) As HostSide
        Dim host As New HostSide()
        ' The settings must be set before Connect. The port is passed as text, like every other
        ' property value.
        host.System.SetProperties({New ACProperty("ACAddress", "localhost"), New ACProperty("ACPort", port.ToString()),
                                   New ACProperty("ACUser", user), New ACProperty("ACPassword", password)})
        host.System.ConnectionManager.Connect()
        Return host
    End Function

    Friend ReadOnly Property Configuration As Managers.ConfigurationManager
        Get
            ' The cast gives tests access to the plug-in's own manager, which exposes the settings
            ' and item lookup.
            Return CType(System.ConfigurationManager, Managers.ConfigurationManager)
        End Get
    End Property

    Private Sub Report(Of T)(items As IEnumerable(Of T))
        ' Reports arrive from the plug-in's threads while tests read them, so every access to the
        ' list takes this lock.
        SyncLock _reports
            ' Casting to Object lets one list hold events, states, credential holders and ids
            ' alike.
            _reports.AddRange(items.Cast(Of Object)())
        End SyncLock
    End Sub

    Friend Sub Clear()
        SyncLock _reports
            _reports.Clear()
        End SyncLock
    End Sub

    Friend Function Reports(Of T)() As T()
        SyncLock _reports
            ' ToArray copies the filtered reports inside the lock, so callers enumerate a snapshot
            ' that later reports cannot change.
            Return _reports.OfType(Of T)().ToArray()
        End SyncLock
    End Function

    ''' <summary>The first report of type T that matches, waiting for it up to the timeout.</summary>
    Friend Function WaitFor(Of T)(match As Func(Of T, Boolean), Optional seconds As Integer = 10) As T
        Dim found As T = Nothing
        Assert.True(Eventually(Function()
                                   ' Each poll searches a fresh snapshot. The match found is
                                   ' stored in the outer variable so it can be returned.
                                   found = Reports(Of T)().FirstOrDefault(match)
                                   Return found IsNot Nothing
                               End Function, seconds), "no matching " & GetType(T).Name & " reached the host")
        Return found
    End Function

    Friend Function WaitForEvent(eventTypeId As String, sourceId As String) As ACEvent
        Return WaitFor(Of ACEvent)(Function(e) e.EventTypeId = eventTypeId AndAlso e.SourceId = sourceId)
    End Function

    Friend Function WaitForState(id As String, ParamArray stateTypeIds As String()) As ACState
        ' A state matches when its id is equal and it contains every listed type. Extra types are
        ' allowed, and with no types any state of that id matches.
        Return WaitFor(Of ACState)(Function(s) s.Id = id AndAlso stateTypeIds.All(Function(t) s.StateTypeIds.Contains(t)))
    End Function

    Friend Shared Function Eventually(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
        ' The condition is checked before the deadline, so it is evaluated at least once even for
        ' 0 seconds. At 20 ms per poll, 10 seconds allows about 500 tries.
        While Not condition()
            If DateTime.UtcNow > deadline Then Return False
            Thread.Sleep(20)
        End While
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The system is disconnected and closed before the definition is closed.
        System.ConnectionManager.Disconnect()
        System.Close()
        Definition.Close()
    End Sub
End Class

''' <summary>The MELNEZO server stand-in on a free loopback port, with what it prints.</summary>
Public Class StandInServer
    Implements IDisposable

    ''' <summary>
    ''' The server writes its output into this writer, which WaitForOutput searches.
    ''' </summary>
    Friend ReadOnly Output As New OutputLines()
    Friend ReadOnly Server As New MelnezoServer.Server(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml"), Output)

    Public Sub New()
        ' Port 0 asks for a free port, and Server.Port reports the port actually chosen.
        Me.New(0)
    End Sub

    Friend Sub New(port As Integer)
        Server.Start(port)
    End Sub

    Friend Sub Send(line As String)
        Server.Execute(line)
    End Sub

    Friend Sub WaitForOutput(text As String, Optional seconds As Integer = 10)
        Assert.True(HostSide.Eventually(Function() Output.Contains(text), seconds), "the stand-in did not print " & text)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    Friend Class OutputLines
        Inherits StringWriter

        ''' <summary>
        ''' The server's writes take the same lock as Contains, so ToString never reads half a line.
        ''' </summary>
        Public Overrides Sub WriteLine(value As String)
            SyncLock Me
                MyBase.WriteLine(value)
            End SyncLock
        End Sub

        Friend Function Contains(text As String) As Boolean
            SyncLock Me
                ' The whole output since start is searched, so a line printed before the wait
                ' began still matches.
                Return ToString().Contains(text)
            End SyncLock
        End Function
    End Class
End Class

''' <summary>One system connected as admin, with the configuration fetched, shared by a class's tests.</summary>
Public Class ConnectedSystem
    Inherits StandInServer

    Friend ReadOnly Host As HostSide

    Public Sub New()
        ' The base constructor has already started the server, so its port is known here.
        Host = HostSide.Connecting(Server.Port, "admin", "admin123")
        Host.WaitForEvent("MELNEZO_SystemConnected", "S")
        Host.System.ConfigurationManager.GetConfiguration()
    End Sub

    Public Overrides Sub Dispose()
        ' The host is disposed first, so its logout reaches a server that is still running.
        Host.Dispose()
        MyBase.Dispose()
    End Sub
End Class
