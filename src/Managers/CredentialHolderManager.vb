' Keeps an in-memory cache of credential holders built from the user and department tables passed
' in. Each holder is keyed by "U" plus its user row's RedBr. Start replaces the whole cache and
' Stop empties it. UpdateCredentialHolder applies one edit, addition or removal and then raises
' the matching notification. Lookups and name searches share a reader-writer lock and can run
' together, while writers wait for them to finish.
Imports VideoOS.Platform.AccessControl.Plugin

Namespace Managers
Public Class CredentialHolderManager
    Inherits ACCredentialHolderManager

    Private _system As Plugin.ISystem
    ''' <summary>
    ''' Every change to the dictionary and every lookup in it takes this lock.
    ''' </summary>
    Private ReadOnly _credentialCacheLock As New Threading.ReaderWriterLockSlim()
    ''' <summary>
    ''' A row with RedBr 42 is stored as "U42".
    ''' </summary>
    Private ReadOnly _credentialCache As New Dictionary(Of String, ACCredentialHolder)

    Friend Sub New(system As Plugin.ISystem)
        _system = system
    End Sub

    ''' <summary>
    ''' Clears and refills under one write lock, so readers see either the old set or the new one. A
    ''' duplicate RedBr makes Add throw, which leaves the cache part-filled but still releases the
    ''' lock.
    ''' </summary>
    Public Sub Start(ByVal dtUsers As DataTable, ByVal dtDepartments As DataTable)
        _credentialCacheLock.EnterWriteLock()
        _credentialCache.Clear()
        Try
            For Each rowUser As DataRow In dtUsers.Rows
                Dim holder = fnCredentialHolderFromRow(rowUser, dtDepartments)
                _credentialCache.Add(holder.Id, holder)
            Next
        Finally
            _credentialCacheLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a holder with one role, taken from Detail2, and four properties. Rows.Find needs a
    ''' primary key on the department table; a department that isn't found leaves its name empty.
    ''' </summary>
    Public Function fnCredentialHolderFromRow(ByVal rowU As DataRow, ByVal dtDepartments As DataTable) As ACCredentialHolder
        Dim Name = rowU("Name").ToString
        Dim Photo As Drawing.Bitmap
        If IsNothing(rowU("Foto")) OrElse IsDBNull(rowU("Foto")) = True Then
            Photo = Nothing
        Else
            Using mstream As New System.IO.MemoryStream(CType(rowU("Foto"), Byte())), image = Drawing.Bitmap.FromStream(mstream)
                ' A Bitmap read from a stream keeps using that stream, so it is copied before the
                ' Using block closes it.
                Photo = New Drawing.Bitmap(image)
            End Using
        End If
        Dim rowODJEL = dtDepartments.Rows.Find(CInt(rowU("Department")))
        Dim Odjel = ""
        If Not IsNothing(rowODJEL) Then
            Odjel = rowODJEL("Name").ToString()
        End If

        Dim roles As New List(Of String)
        roles.Add(rowU("Detail2").ToString)

        Dim properti = New List(Of ACProperty)
        ' Shown as short dates in the current culture; CDate throws on DBNull.
        properti.Add(New ACProperty(Resources.Property_ValidFrom, CDate(rowU("Start")).ToShortDateString))
        properti.Add(New ACProperty(Resources.Property_ValidTo, CDate(rowU("Stop")).ToShortDateString))
        properti.Add(New ACProperty(Resources.Property_CardNr, rowU("ID").ToString))
        properti.Add(New ACProperty(Resources.Department, Odjel))

        Return New ACCredentialHolder("U" + rowU("RedBr").ToString, Name, roles, Photo, properti)


    End Function

    Public Sub [Stop]()
        _credentialCacheLock.EnterWriteLock()
        Try
            _credentialCache.Clear()
        Finally
            _credentialCacheLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Gives Nothing for an unknown id.
    ''' </summary>
    Public Overrides Function GetCredentialHolder(credentialHolderId As String) As ACCredentialHolder
        _credentialCacheLock.EnterReadLock()
        Try
            Dim credentialHolder As ACCredentialHolder = Nothing
            _credentialCache.TryGetValue(credentialHolderId, credentialHolder)
            Return credentialHolder
        Finally
            _credentialCacheLock.ExitReadLock()
        End Try
    End Function

    Public Overrides Function SearchCredentialHolders(searchString As String, searchLimit As Integer) As ACCredentialHolderSearchResults
        _credentialCacheLock.EnterReadLock()
        Try
            ' Splitting on commas and spaces drops empty parts, so an empty search has no terms
            ' and All then matches every holder.
            Dim searchTerms As String() = searchString.Split(New String() {",", " "}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.ToUpperInvariant()).ToArray()
            Dim matchingUsers = _credentialCache.Values.
                Where(Function(user) searchTerms.All(Function(s) user.Name.ToUpperInvariant().Contains(s))).
                Take(searchLimit + 1)

            Dim searchResults = matchingUsers.Select(Function(ch) New ACCredentialHolderSearchResult(ch.Id, ch.Name, ch.CredentialHolderRoles)).ToList()
            Dim hasMoreMatches As Boolean = searchResults.Count = searchLimit + 1
            If hasMoreMatches Then
                searchResults.RemoveAt(searchResults.Count - 1)
            End If
            Return New ACCredentialHolderSearchResults(searchResults.ToArray(), hasMoreMatches)
        Finally
            _credentialCacheLock.ExitReadLock()
        End Try
    End Function

    Public Overrides ReadOnly Property CredentialHolderSearchSupported As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CredentialHolderImageOverrideEnabled As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub UpdateCredentialHolder(intUser As Integer, rowUser As DataRow, ByVal dtDepartments As DataTable, Nastan As Byte)
        ' Edited replaces, Added adds and Deleted removes; any other value is ignored. When
        ' added, Add throws if the key already exists.
        If Nastan = ServerResponse.Edited Then
            Dim usserKey = String.Concat("U"c, rowUser("RedBr").ToString())
            Dim holder As ACCredentialHolder
            _credentialCacheLock.EnterWriteLock()
            Try
                ' Remove then Add replaces the entry, and the new holder is built inside the same
                ' lock.
                _credentialCache.Remove(usserKey)
                holder = fnCredentialHolderFromRow(rowUser, dtDepartments)
                _credentialCache.Add(usserKey, holder)
            Finally
                _credentialCacheLock.ExitWriteLock()
            End Try
            ' Raised after the write lock is released, so a handler on this thread can call
            ' GetCredentialHolder.
            FireCredentialHoldersChanged(New List(Of ACCredentialHolder) From {holder})
        ElseIf Nastan = ServerResponse.Added Then
            Dim usserKey = String.Concat("U"c, rowUser("RedBr").ToString())
            Dim holder = fnCredentialHolderFromRow(rowUser, dtDepartments)
            _credentialCacheLock.EnterWriteLock()
            Try
                _credentialCache.Add(usserKey, holder)
            Finally
                _credentialCacheLock.ExitWriteLock()
            End Try
            FireCredentialHoldersChanged(New List(Of ACCredentialHolder) From {holder})
        ElseIf Nastan = ServerResponse.Deleted Then
            ' Deletion builds its key from intUser, not from the row.
            Dim usserKey = String.Concat("U"c, intUser.ToString())
            _credentialCacheLock.EnterWriteLock()
            Try
                _credentialCache.Remove(usserKey)
            Finally
                _credentialCacheLock.ExitWriteLock()
            End Try
            ' Listeners get only the key, since the holder is gone.
            FireCredentialHoldersInvalidated(New List(Of String) From {usserKey})
        End If

    End Sub

    Public Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the lock holds resources to release; the dictionary needs none.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing Then
            _credentialCacheLock.Dispose()
        End If
    End Sub

End Class
End Namespace
