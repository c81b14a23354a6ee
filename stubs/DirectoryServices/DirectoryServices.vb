' Stand-in for System.DirectoryServices and System.DirectoryServices.AccountManagement, which a domain
' controller answers under Windows: only the members that the pages call, handed over LDAP to the directory
' server (stubs/slapd.conf) through Novell.Directory.Ldap. Every domain name is reached at the server that
' the appSetting "DirectoryServer" (host:port) names, as DNS finds a domain controller. An account signs in
' as sAMAccountName@domain, and the password is checked by the bind. Each search opens and closes its own
' connection, so Dispose has nothing left to release.
Namespace System.DirectoryServices

    Public Enum AuthenticationTypes
        None = 0
        Secure = 1
    End Enum

    Public Enum SearchScope
        Base = 0
        OneLevel = 1
        Subtree = 2
    End Enum

    Friend Module Directory
        ''' <summary>corp.example.com gives DC=corp,DC=example,DC=com.</summary>
        Function RootOf(ByVal domain As String) As String
            Return "DC=" & domain.Replace(".", ",DC=")
        End Function

        Function Search(ByVal userName As String, ByVal password As String, ByVal base As String, ByVal scope As SearchScope, ByVal filter As String) As List(Of LdapEntry)
            Dim server As String() = Global.System.Configuration.ConfigurationManager.AppSettings("DirectoryServer").Split(":"c)
            Dim connection As New LdapConnection()
            connection.Connect(server(0), CInt(server(1)))
            Try
                Dim account As String() = userName.Split("@"c)
                Dim found As LdapEntry = connection.Search(RootOf(account(1)), SearchScope.Subtree, "(sAMAccountName=" & account(0) & ")", Nothing, False).next()
                connection.Bind(found.DN, password)

                Dim entries As New List(Of LdapEntry)
                Dim results As LdapSearchResults = connection.Search(base, scope, filter, Nothing, False)
                While results.hasMore()
                    entries.Add(results.next())
                End While
                Return entries
            Finally
                ' Disconnect closes the stream under the library's reader thread, which then dies of an
                ' ObjectDisposedException that ends the process on Mono. Shut down, the socket ends that
                ' thread by the end of its stream instead, and the connection closes itself.
                Dim state As Object = GetType(LdapConnection).GetField("conn", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(connection)
                CType(state.GetType().GetField("socket", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(state), Net.Sockets.TcpClient).Client.Shutdown(Net.Sockets.SocketShutdown.Both)
            End Try
        End Function
    End Module

    Public Class DirectoryEntry
        Inherits ComponentModel.Component
        Friend ReadOnly Path As String
        Friend ReadOnly UserName As String
        Friend ReadOnly Password As String
        ''' <summary>
        ''' Set only on entries made from search results; an entry built from a path has Nothing
        ''' here, whereas .NET loads its attributes from the server on first read.
        ''' </summary>
        Public ReadOnly Property Properties As PropertyCollection

        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As AuthenticationTypes)
            Me.Path = path
            Me.UserName = username
            Me.Password = password
        End Sub

        Friend Sub New(ByVal entry As LdapEntry)
            Properties = New PropertyCollection(entry)
        End Sub
    End Class

    ''' <summary>
    ''' An entry's attributes by name, any case. objectSid comes as Byte(), the rest as strings, and name is
    ''' the value of the entry's first RDN, as in AD.
    ''' </summary>
    Public Class PropertyCollection
        Private ReadOnly values As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal entry As LdapEntry)
            For Each attribute As LdapAttribute In entry.getAttributeSet()
                Dim list As New PropertyValueCollection
                If attribute.Name.Equals("objectSid", StringComparison.OrdinalIgnoreCase) Then
                    Dim bytes(attribute.ByteValue.Length - 1) As Byte
                    Buffer.BlockCopy(attribute.ByteValue, 0, bytes, 0, bytes.Length)
                    list.Add(bytes)
                Else
                    list.AddRange(attribute.StringValueArray)
                End If
                values(attribute.Name) = list
            Next
            values("name") = New PropertyValueCollection From {entry.DN.Split(","c)(0).Split("="c)(1)}
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                Return If(Contains(propertyName), values(propertyName), New PropertyValueCollection)
            End Get
        End Property

        Public Function Contains(ByVal propertyName As String) As Boolean
            Return values.ContainsKey(propertyName)
        End Function
    End Class

    Public Class PropertyValueCollection
        Inherits List(Of Object)

        Public ReadOnly Property Value As Object
            Get
                ' Gives the first value even when there are several, unlike .NET, which then
                ' returns them all as an object array.
                Return If(Count = 0, Nothing, Me(0))
            End Get
        End Property
    End Class

    Public Class DirectorySearcher
        Inherits ComponentModel.Component
        Private ReadOnly searchRoot As DirectoryEntry
        ''' <summary>
        ''' PageSize and ServerTimeLimit are kept but never sent to the server, unlike .NET, where
        ''' they set paging and a server-side time limit.
        ''' </summary>
        Public Property PageSize As Integer
        ''' <summary>
        ''' Defaults to Base here, where .NET's default is Subtree, and Filter defaults to Nothing
        ''' rather than (objectClass=*), so set both.
        ''' </summary>
        Public Property SearchScope As SearchScope
        Public Property ServerTimeLimit As TimeSpan
        Public Property Filter As String

        Public Sub New(ByVal searchRoot As DirectoryEntry)
            Me.searchRoot = searchRoot
        End Sub

        ''' <summary>LDAP://domain/DN searches under DN; with no DN after the domain name, under its root.</summary>
        Public Function FindAll() As SearchResultCollection
            Dim path As String() = searchRoot.Path.Substring("LDAP://".Length).Split(New Char() {"/"c}, 2)
            Dim base As String = If(path.Length = 2, path(1), RootOf(path(0)))
            Dim results As New SearchResultCollection
            For Each entry As LdapEntry In Search(searchRoot.UserName, searchRoot.Password, base, SearchScope, Filter)
                results.Add(New SearchResult(entry))
            Next
            Return results
        End Function
    End Class

    Public Class SearchResultCollection
        Inherits List(Of SearchResult)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The entry found, read once: its properties are those of GetDirectoryEntry().</summary>
    Public Class SearchResult
        Private ReadOnly entry As DirectoryEntry

        Friend Sub New(ByVal entry As LdapEntry)
            Me.entry = New DirectoryEntry(entry)
        End Sub

        Public ReadOnly Property Properties As PropertyCollection
            Get
                Return entry.Properties
            End Get
        End Property

        Public Function GetDirectoryEntry() As DirectoryEntry
            Return entry
        End Function
    End Class

End Namespace

Namespace System.DirectoryServices.AccountManagement

    Public Enum ContextType
        Machine = 0
        Domain = 1
    End Enum

    Public Enum IdentityType
        SamAccountName = 0
        Name = 1
        UserPrincipalName = 2
        DistinguishedName = 3
        Sid = 4
        Guid = 5
    End Enum

    Public Class PrincipalContext
        Implements IDisposable
        Friend ReadOnly Name As String
        Friend ReadOnly UserName As String
        Friend ReadOnly Password As String

        ''' <summary>
        ''' contextType is ignored: even Machine searches the directory over LDAP, unlike .NET,
        ''' which then uses the local computer's account store.
        ''' </summary>
        Public Sub New(ByVal contextType As ContextType, ByVal name As String, ByVal username As String, ByVal password As String)
            Me.Name = name
            Me.UserName = username
            Me.Password = password
        End Sub

        Friend Function Find(ByVal base As String, ByVal scope As SearchScope, ByVal filter As String) As List(Of LdapEntry)
            Return Search(UserName, Password, base, scope, filter)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Principal
        Implements IDisposable
        Private ReadOnly entry As LdapEntry
        Private ReadOnly underlying As DirectoryEntry
        Public ReadOnly Property Context As PrincipalContext

        Friend Sub New(ByVal context As PrincipalContext, ByVal entry As LdapEntry)
            Me.Context = context
            Me.entry = entry
            underlying = New DirectoryEntry(entry)
        End Sub

        Friend Function Attribute(ByVal name As String) As String
            Return CStr(underlying.Properties(name).Value)
        End Function

        Public ReadOnly Property StructuralObjectClass As String
            Get
                ' Anything that is not a group reads as user, a computer among them, unlike .NET,
                ' which reports the entry's actual structural class.
                Return If(underlying.Properties("objectClass").Contains("group"), "group", "user")
            End Get
        End Property

        ''' <summary>In AD's form, its attribute types in capitals: CN=Ops,OU=Groups,DC=corp,DC=example,DC=com.</summary>
        Public ReadOnly Property DistinguishedName As String
            Get
                Return Text.RegularExpressions.Regex.Replace(entry.DN, "(^|,)(\w+)=", Function(part) part.Groups(1).Value & part.Groups(2).Value.ToUpperInvariant() & "=")
            End Get
        End Property

        Public ReadOnly Property Sid As SecurityIdentifier
            Get
                Return New SecurityIdentifier(CType(underlying.Properties("objectSid").Value, Byte()), 0)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Attribute("name")
            End Get
        End Property

        Public ReadOnly Property SamAccountName As String
            Get
                Return Attribute("sAMAccountName")
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return Attribute("displayName")
            End Get
        End Property

        Public Function GetUnderlyingObject() As Object
            Return underlying
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class GroupPrincipal
        Inherits Principal

        Friend Sub New(ByVal context As PrincipalContext, ByVal entry As LdapEntry)
            MyBase.New(context, entry)
        End Sub

        ''' <summary>The group with that SID (S-1-5-...) under the context's domain, or Nothing.</summary>
        Public Shared Function FindByIdentity(ByVal context As PrincipalContext, ByVal identityValue As String) As GroupPrincipal
            ' Only a SID string works; other forms throw in the SecurityIdentifier constructor,
            ' whereas .NET also accepts names and other identities.
            Dim sid As New SecurityIdentifier(identityValue)
            Dim bytes(sid.BinaryLength - 1) As Byte
            sid.GetBinaryForm(bytes, 0)
            Dim filter As String = "(&(objectClass=group)(objectSid=" & String.Concat(bytes.Select(Function(b) "\" & b.ToString("x2"))) & "))"
            Dim found As List(Of LdapEntry) = context.Find(RootOf(context.Name), SearchScope.Subtree, filter)
            Return If(found.Count = 0, Nothing, New GroupPrincipal(context, found(0)))
        End Function

        ''' <summary>The direct members, users and groups, read by the DNs in the group's member attribute.</summary>
        Public Function GetMembers() As PrincipalSearchResult(Of Principal)
            Dim members As New PrincipalSearchResult(Of Principal)
            Dim memberDNs As PropertyValueCollection = CType(GetUnderlyingObject(), DirectoryEntry).Properties("member")
            For Each memberDN As String In memberDNs
                Dim entry As LdapEntry = Context.Find(memberDN, SearchScope.Base, "(objectClass=*)")(0)
                ' Each member is a plain Principal, never a UserPrincipal or GroupPrincipal as
                ' .NET gives, so a cast of a member to either fails.
                members.Add(New Principal(Context, entry))
            Next
            Return members
        End Function
    End Class

    Public Class PrincipalSearchResult(Of T)
        Inherits List(Of T)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class UserPrincipal
        Inherits Principal

        Friend Sub New(ByVal context As PrincipalContext, ByVal entry As LdapEntry)
            MyBase.New(context, entry)
        End Sub

        ''' <summary>The user at that distinguished name, or Nothing.</summary>
        Public Shared Function FindByIdentity(ByVal context As PrincipalContext, ByVal identityType As IdentityType, ByVal identityValue As String) As UserPrincipal
            ' identityType is ignored and the value is always taken as a distinguished name,
            ' whereas .NET searches by whichever identity the type names.
            Dim found As List(Of LdapEntry) = context.Find(identityValue, SearchScope.Base, "(objectClass=user)")
            Return If(found.Count = 0, Nothing, New UserPrincipal(context, found(0)))
        End Function

        Public ReadOnly Property GivenName As String
            Get
                Return Attribute("givenName")
            End Get
        End Property

        Public ReadOnly Property Surname As String
            Get
                Return Attribute("sn")
            End Get
        End Property

        Public ReadOnly Property EmailAddress As String
            Get
                Return Attribute("mail")
            End Get
        End Property

        ''' <summary>From userAccountControl, whose bit 2 marks a disabled account; Nothing without it.</summary>
        Public ReadOnly Property Enabled As Boolean?
            Get
                Dim flags As String = Attribute("userAccountControl")
                If flags Is Nothing Then
                    Return Nothing
                End If
                Return (CInt(flags) And 2) = 0
            End Get
        End Property
    End Class

End Namespace
