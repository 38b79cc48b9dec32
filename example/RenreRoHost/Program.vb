' Example host: does the host's part, and no more. The video-management event server that loads the
' plug-in can't be had here, so this program loads it from the built RenreRo assembly, checks and
' applies the connection settings given as key=value arguments, makes the system, prints what the
' plug-in reports, and calls its managers from commands typed on the console.
Imports System.IO
Imports VideoOS.Platform.AccessControl.Plugin

''' <summary>
''' Module-level state is shared by Main and RunCommand: _system is set once in Main before the
''' command loop starts, and _configuration stays Nothing until the config command is typed.
''' </summary>
Module Program
    Private _system As ACSystem
    Private _configuration As ACConfiguration

    Function Main(args As String()) As Integer
        ' RenreRo.dll is loaded from the executable's own folder, not from the working directory,
        ' so the host runs from any current directory.
        Dim pluginAssembly = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenreRo.dll"))
        ' First throws when the assembly has no concrete ACPluginDefinition subclass, and picks
        ' the first one when there are several.
        Dim definitionType = pluginAssembly.GetTypes().First(Function(t) GetType(ACPluginDefinition).IsAssignableFrom(t) AndAlso Not t.IsAbstract)
        ' Passing True lets a non-public parameterless constructor be used.
        Dim definition = CType(Activator.CreateInstance(definitionType, True), ACPluginDefinition)
        definition.Init()
        ' Single throws unless the definition reports exactly one plug-in.
        Dim plugin = definition.ACPlugins.Single()
        Console.WriteLine("{0} {1}", plugin.Name, plugin.VersionText)

        ' Each key starts at the plug-in's default, so keys not given on the command line still
        ' get a value. Duplicate keys in the definitions would make ToDictionary throw.
        Dim settings = plugin.GetPropertyDefinitions().ToDictionary(Function(d) d.Key, Function(d) d.DefaultValue)
        For Each arg In args.Where(Function(a) a.Contains("="))
            settings(arg.Substring(0, arg.IndexOf("="c))) = arg.Substring(arg.IndexOf("="c) + 1)
        Next
        Dim properties = settings.Select(Function(s) New ACProperty(s.Key, s.Value)).ToList()
        ' Settings are checked before any system is made, so a bad value ends the program with
        ' exit code 1 and nothing to disconnect.
        Dim validation = plugin.ValidateProperties(properties)
        If Not validation.IsValid Then
            Console.WriteLine("{0}: {1}", validation.Key, validation.Message)
            definition.Close()
            Return 1
        End If

        _system = plugin.GenerateAccessControlSystem()
        ' No stored configuration is passed, so the item tree is only filled when config is typed
        ' and GetConfiguration loads it.
        _system.Init(Nothing)
        _system.SetProperties(properties)
        ' Handlers are attached before Connect, so events and state changes raised while
        ' connecting are printed too.
        AddHandler _system.EventManager.EventsOccurred, Sub(sender, events) Array.ForEach(events.ToArray(), AddressOf PrintEvent)
        AddHandler _system.StateManager.StatesChanged, Sub(sender, states) Array.ForEach(states.ToArray(), AddressOf PrintState)
        AddHandler _system.CredentialHolderManager.CredentialHoldersChanged, Sub(sender, holders) Array.ForEach(holders.ToArray(), Sub(h) Console.WriteLine("holder changed {0} {1}", h.Id, h.Name))
        AddHandler _system.CredentialHolderManager.CredentialHoldersInvalidated, Sub(sender, ids) Console.WriteLine("holders invalidated {0}", String.Join(", ", ids))
        _system.ConnectionManager.Connect()

        Console.WriteLine("Type help for the commands.")
        Do
            Dim line = Console.ReadLine()
            ' ReadLine gives Nothing at the end of redirected or closed input, which ends the loop
            ' the same way quit does.
            If line Is Nothing Then Exit Do
            Dim words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue Do
            If words(0) = "quit" Then Exit Do
            ' Any failure of one command is printed and the loop goes on. Examples are missing
            ' arguments, a bad limit number, or asking for the configuration while not connected.
            Try
                RunCommand(words)
            Catch ex As Exception
                Console.WriteLine("error: {0}", ex.Message)
            End Try
        Loop

        ' Shutdown runs in the reverse order of setup.
        _system.ConnectionManager.Disconnect()
        _system.Close()
        definition.Close()
        Return 0
    End Function

    Private Sub RunCommand(words As String())
        Select Case words(0)
            Case "config"
                _configuration = _system.ConfigurationManager.GetConfiguration()
                PrintConfiguration()
            Case "states"
                ' Ids typed after states are used as given. Otherwise the element ids of the last
                ' loaded configuration are used, and the null-conditional gives Nothing when none
                ' is loaded.
                Dim ids = If(words.Length > 1, words.Skip(1), _configuration?.Elements.Select(Function(e) e.Id))
                If ids Is Nothing Then
                    Console.WriteLine("no configuration yet: type config, or give the ids")
                    Return
                End If
                Array.ForEach(_system.StateManager.GetStates(ids).ToArray(), AddressOf PrintState)
            Case "command"
                ' words(1) is the element id and the remaining words are joined back into the
                ' command type. For example, "command D7 Unlock door" gives id D7 and command
                ' "Unlock door".
                Dim result = _system.CommandManager.ExecuteCommand(words(1), String.Join(" ", words.Skip(2)))
                Console.WriteLine(If(result.Success, "success", "failed: " & result.Message))
            Case "holder"
                Dim holder = _system.CredentialHolderManager.GetCredentialHolder(words(1))
                If holder Is Nothing Then
                    Console.WriteLine("no credential holder {0}", words(1))
                Else
                    Console.WriteLine("{0} {1} [{2}] photo {3}; {4}", holder.Id, holder.Name, String.Join(", ", holder.CredentialHolderRoles),
                                      If(holder.Image Is Nothing, "none", holder.Image.Width & "x" & holder.Image.Height), FormatProperties(holder.Properties))
                End If
            Case "search"
                ' The search text defaults to empty and the limit to 10. For example, "search ann
                ' 5" searches for ann with limit 5.
                Dim results = _system.CredentialHolderManager.SearchCredentialHolders(If(words.Length > 1, words(1), ""), If(words.Length > 2, Integer.Parse(words(2)), 10))
                For Each result In results.Results
                    Console.WriteLine("{0} {1} [{2}]", result.Id, result.Name, String.Join(", ", result.CredentialHolderRoles))
                Next
                If results.HasMoreMatches Then Console.WriteLine("(more)")
            Case "disconnect"
                _system.ConnectionManager.Disconnect()
            Case "connect"
                _system.ConnectionManager.Connect()
            Case Else
                Console.WriteLine("config | states [ID...] | command ID COMMANDTYPE | holder ID | search TEXT [LIMIT] | disconnect | connect | quit")
        End Select
    End Sub

    Private Sub PrintConfiguration()
        ' An element whose type id is missing from this dictionary makes the lookup below throw;
        ' Main catches and prints the error.
        Dim types = _configuration.ElementTypes.ToDictionary(Function(t) t.Id)
        ' The delegate is declared before it is assigned so that the lambda can call itself
        ' recursively.
        Dim printLevel As Action(Of String, String) = Nothing
        printLevel = Sub(parentId, indent)
                         ' Each element is printed before its children, and every level down adds
                         ' two spaces of indent.
                         For Each element In _configuration.Elements.Where(Function(e) e.ParentId = parentId)
                             Dim type = types(element.ElementTypeId)
                             Console.WriteLine("{0}{1} {2} ({3}; commands: {4})", indent, element.Id, element.Name, type.Name, String.Join(", ", type.CommandTypes.Select(Function(c) c.Id)))
                             printLevel(element.Id, indent & "  ")
                         Next
                     End Sub
        printLevel("", "")
    End Sub

    Private Sub PrintEvent(ev As ACEvent)
        ' TriggerIds may be Nothing, so an empty list is used in its place; "u" formats the time
        ' in universal sortable form.
        Console.WriteLine("event {0} from {1} at {2:u}: {3}; triggers [{4}]; {5}", ev.EventTypeId, ev.SourceId, ev.Time, ev.Message,
                          String.Join(", ", If(ev.TriggerIds, Enumerable.Empty(Of String))), FormatProperties(ev.Properties))
    End Sub

    Private Sub PrintState(state As ACState)
        Console.WriteLine("state {0}: {1}", state.Id, String.Join(", ", state.StateTypeIds))
    End Sub

    Private Function FormatProperties(properties As IEnumerable(Of ACProperty)) As String
        ' Properties may be Nothing, in which case the result is an empty string.
        Return String.Join(", ", If(properties, Enumerable.Empty(Of ACProperty)).Select(Function(p) p.Key & "=" & p.Value))
    End Function
End Module
