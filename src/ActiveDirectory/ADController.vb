' Connects to one Active Directory domain through System.DirectoryServices and serves lookups of
' users, groups, organizational units, containers, Exchange servers and mail recipients. A factory
' method reads RootDSE to learn the naming contexts and lists the domain controllers from the
' Domain Controllers OU. It then loads the domain root into the inherited ADObject state. Binds by
' path go through GetEntry, which tries each authentication type in turn, and the DN and
' naming-context lookups also try each controller in turn. Each success moves the working
' controller or authentication type to the front of its list, so later calls try it first. An
' optional ADCache is read and updated by the e-mail and extension-attribute lookups.
Imports System.DirectoryServices
Imports System.Collections.Generic
Imports System.Reflection
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net

Namespace ActiveDirectory
''' <summary>
''' Instances come only from the GetAdController factories, because the constructor is private. Each
''' instance keeps its own controller order and authentication order, and changes both as binds
''' succeed or fail.
''' </summary>
<Serializable, Runtime.Serialization.DataContract()> _
Public Class ADController
    Inherits ADObject

    Private Shared Log As NLog.Logger = NLog.LogManager.GetLogger("ADController")
    ''' <summary>
    ''' Set from RootDSE by UpdateRootDSEValues. Domain, RootDomain and the domain-root and
    ''' configuration binds are all derived from these three naming contexts.
    ''' </summary>
    Private _configurationNamingContext As String = String.Empty
    Private _defaultNamingContext As String = String.Empty
    Private _rootDomainNamingContext As String = String.Empty
    ''' <summary>
    ''' Controller host names, tried in array order by GetDirectoryEntry and GetEntryByContext.
    ''' Index 0 is the preferred controller, and ChangeControllerOrder replaces the array rather
    ''' than editing it.
    ''' </summary>
    Private _domainControllers As String()
    Private _domainControllersIp As Dictionary(Of String, IPHostEntry)
    Private _domain As String
    Private _userName As String
    Private _password As String
    Private _adCache As ADCache = Nothing
    ''' <summary>
    ''' Uppercase hex MD5 of this assembly's file on disk, computed once per process by the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly _md5 As String
    ''' <summary>
    ''' Order in which GetEntry tries authentication types. ChangeAuthTypeOrder moves the last type
    ''' that worked to index 0.
    ''' </summary>
    Private AuthTypes As New List(Of AuthenticationTypes)() From { _
        AuthenticationTypes.Secure, _
        AuthenticationTypes.Encryption _
    }
    ''' <summary>
    ''' Shared by all instances and all threads. It only counts TestThrow calls modulo 5.
    ''' </summary>
    Private Shared callsCount As Integer = 0
    Public UseAlternativePaths As Boolean = True
    ''' <summary>
    ''' COM error codes on which GetDirectoryEntry stops trying further controllers.
    ''' GetObjectByEmail also drops its cache entries when one of these codes is raised.
    ''' </summary>
    Public ErrorsSkip As Integer() = {-2147023570, -2147016656}

    Public Shared ReadOnly Property MD5 As String
        Get
            Return _md5
        End Get
    End Property

    ''' <summary>
    ''' Runs once before the class is first used. If the assembly file cannot be opened, the failure
    ''' surfaces as a type initialization error.
    ''' </summary>
    Shared Sub New()
        Dim md5Provider As New MD5CryptoServiceProvider()

        Using v = File.OpenRead(GetType(ADController).Assembly.Location)
            md5Provider.ComputeHash(v)
        End Using

        ' Each of the 16 hash bytes becomes two uppercase hex digits, giving a 32-character
        ' string; for example, a byte of 10 becomes "0A".
        Dim hexValue As Byte, hex As New StringBuilder()

        For Each hexValue In md5Provider.Hash
            hex.Append([String].Format("{0:X2}", hexValue))
        Next
        _md5 = hex.ToString()
    End Sub

    ''' <summary>
    ''' Binds RootDSE through the server or domain name given, then fills the naming contexts and
    ''' the controller list, then runs Init. The password is kept on the instance so that later
    ''' binds and Clone can reuse it.
    ''' </summary>
    Public Shared Function GetAdController(domain As String, userName As String, password As String, adCache As ADCache) As ADController
        Dim adc As New ADController()
        adc.ADCache = adCache
        adc._domain = domain
        adc._userName = userName
        adc._password = password
        ' Any exception in the Secure attempt, including one thrown inside UpdateRootDSEValues,
        ' causes one retry with Encryption. An exception in the retry propagates to the caller.
        Try
            Using rootDse As New DirectoryEntry(String.Format("LDAP://{0}/RootDSE", domain), userName, password, AuthenticationTypes.Secure)
                rootDse.RefreshCache()
                adc.UpdateRootDSEValues(rootDse)
            End Using
        Catch ex As Exception
            Using rootDse As New DirectoryEntry(String.Format("LDAP://{0}/RootDSE", domain), userName, password, AuthenticationTypes.Encryption)
                rootDse.RefreshCache()
                adc.UpdateRootDSEValues(rootDse)
            End Using
        End Try


        ' Init needs _defaultNamingContext and _domainControllers, so it must run after
        ' UpdateRootDSEValues.
        adc.Init()
        Return adc
    End Function

    ''' <summary>
    ''' Turns a DNS name into dc components, for example "corp.example.com" into
    ''' "dc=corp,dc=example,dc=com". Empty labels such as the one in "a..b" are dropped.
    ''' </summary>
    Public Shared Function GetAdDomainString(domain As String) As String
        Return [String].Join(",", domain.Split({"."}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) "dc=" + v).ToArray())
    End Function

    ''' <summary>
    ''' Reads RootDSE from an explicit controller instead of the domain name. UpdateRootDSEValues
    ''' then replaces _domainControllers with the list found in the directory.
    ''' </summary>
    Public Shared Function GetAdController(domain As String, userName As String, password As String, adCache As ADCache, domainControllers As String()) As ADController
        Dim adc As New ADController()
        adc.ADCache = adCache
        adc._domain = domain
        adc._userName = userName
        adc._password = password
        ' The array is copied, so later reordering never touches the caller's array.
        adc._domainControllers = domainControllers.ToArray()
        For Each controller In domainControllers
            Dim e = Dns.GetHostEntry(controller)
            Try
                Using rootDse As New DirectoryEntry(String.Format("LDAP://{0}/RootDSE", controller), userName, password, AuthenticationTypes.Secure)
                    rootDse.RefreshCache()
                    adc.UpdateRootDSEValues(rootDse)
                End Using
            Catch ex As Exception
                Dim t = String.Format("LDAP://{0}/{1}", controller, GetAdDomainString(domain))
                Using rse As New DirectoryEntry(String.Format("LDAP://{0}/RootDSE", controller), userName, password, AuthenticationTypes.Encryption)
                    rse.RefreshCache()
                    adc.UpdateRootDSEValues(rse)
                End Using
            End Try
            ' Only the first controller in the list is ever used. If both of its authentication
            ' attempts fail, the exception reaches the caller and no other controller is tried.
            Exit For
        Next
            
        adc.Init()
        Return adc
    End Function

    ''' <summary>
    ''' Fills the inherited ADObject state from the domain root entry. The entry is disposed as soon
    ''' as Fetch returns.
    ''' </summary>
    Private Sub Init()
        Using d As DirectoryEntry = GetDomainRootDirectoryObject()
            [Fetch](d)
        End Using
    End Sub


    ''' <summary>
    ''' Expects RootDSE to carry all three naming contexts and dnsHostName; a missing value fails on
    ''' the (0) index or on First(). The controller search runs through GetEntry with the instance
    ''' credentials, not through the RootDSE entry.
    ''' </summary>
    Private Sub UpdateRootDSEValues(ByVal rootDseEntry As DirectoryEntry)
        _configurationNamingContext = rootDseEntry.Properties("configurationNamingContext")(0).ToString()
        _defaultNamingContext = rootDseEntry.Properties("defaultNamingContext")(0).ToString()
        _rootDomainNamingContext = rootDseEntry.Properties("rootDomainNamingContext")(0).ToString()
        ' The host that answered the RootDSE request. It is moved to the front of the controller
        ' list below, so it is the first one tried later.
        Dim lastSuccessfullController As String = rootDseEntry.Properties("dnsHostName").Cast(Of Object)().Select(Function(v) v.ToString()).First()

        Dim domainControllers As New List(Of String)()
        _domainControllersIp = New Dictionary(Of String, IPHostEntry)()
        ' This path names no server, so the bind is left to the domain's own server location. That
        ' is needed because the controller list is not known yet.
        Using ou As DirectoryEntry = GetEntry([String].Format("LDAP://OU=Domain Controllers,{0}", _
            _defaultNamingContext))
            Using results As SearchResultCollection = Search(ou, "(&(objectClass=computer))", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using dc As DirectoryEntry = sr.GetDirectoryEntry()
                    Dim controllerHostName = dc.Properties("dnsHostName").Cast(Of Object)().Select(Function(v) v.ToString()).First()
                    domainControllers.Add(controllerHostName)
                    ' A host name that appears twice makes Dictionary.Add throw, and a DNS lookup
                    ' failure throws as well. Either one aborts the whole update.
                    _domainControllersIp.Add(controllerHostName, Dns.GetHostEntry(controllerHostName))
                End Using
            Next
            End Using
        End Using
        _domainControllers = domainControllers.ToArray()
        ' The reorder reads index 0, so the OU search must have returned at least one controller.
        ChangeControllerOrder(lastSuccessfullController)
        Log.Debug("Domain {0} information:", Domain)
        Log.Debug("configurationNamingContext:{0}", _configurationNamingContext)
        Log.Debug("defaultNamingContext:{0}", _defaultNamingContext)
        Log.Debug("rootDomainNamingContext:{0}", _rootDomainNamingContext)
        Log.Debug("Domain controller list:{0}", [String].Join("; ", _domainControllers))
    End Sub

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new, independent controller with the same credentials and cache. The new instance
    ''' reads RootDSE from whichever controller is currently preferred, since only the first entry
    ''' of the list is used.
    ''' </summary>
    Public Function Clone() As ADController
        Return GetAdController(Domain, Me._userName, Me._password, Me._adCache, Me._domainControllers)
    End Function

    Public Overrides Sub Fetch(de As DirectoryEntry, cache As ADCache)
        MyBase.Fetch(de, cache)
    End Sub

    Public Property ADCache As ADCache
        Get
            Return _adCache
        End Get
        Set(value As ADCache)
            _adCache = value
        End Set
    End Property

    ''' <summary>
    ''' Example: a default naming context of "DC=corp,DC=example,DC=com" gives "corp.example.com".
    ''' </summary>
    Public ReadOnly Property Domain As String
        Get
            Return DistinguishedToInternetDomainName(_defaultNamingContext)
        End Get
    End Property

    Public ReadOnly Property RootDomain As String
        Get
            Return DistinguishedToInternetDomainName(_rootDomainNamingContext)
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the DC components, in order, and joins them with dots. For example,
    ''' "CN=Ann,OU=Staff,DC=corp,DC=com" gives "corp.com". Every comma-separated part must contain
    ''' "=", because IndexOf returning -1 makes Substring throw.
    ''' </summary>
    Public Shared Function DistinguishedToInternetDomainName(distinguishedName As String) As String
        Dim name As String = String.Empty
        For Each DistinguishedNameDomainPart As String In distinguishedName.Split(New String() {","}, _
                                                                                  StringSplitOptions.RemoveEmptyEntries)
            Dim part As String = DistinguishedNameDomainPart.Substring(0, _
                                                                       DistinguishedNameDomainPart.IndexOf("=")). _
                                                                       Trim()
            Dim value As String = _
                DistinguishedNameDomainPart.Substring(DistinguishedNameDomainPart.IndexOf("=") + 1).Trim()

            ' The component name is compared case-insensitively, so "dc" and "DC" both count. The
            ' first component added gets no leading dot.
            If [String].Compare(part, "dc", True) = 0 Then
                If [String].IsNullOrEmpty(name) = False Then
                    name &= "."
                End If
                name &= value
            End If
        Next

        Return name
    End Function

    ''' <summary>
    ''' Searches the whole configuration partition, not the domain partition. Each result entry is
    ''' disposed right after it is converted, and the list is logged at trace level before it is
    ''' returned.
    ''' </summary>
    Public Function GetDomainExchangeServers() As List(Of ADExchangeServer)
        Dim exchangeServers As New List(Of ADExchangeServer)()
        Log.Trace("Getting list of domain Exchange Servers")
        Using configuration As DirectoryEntry = GetConfigurationDirectoryObject()
            Using results As SearchResultCollection = Search(configuration, "(objectClass=msExchExchangeServer)", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using exchangeServer As DirectoryEntry = sr.GetDirectoryEntry()
                    exchangeServers.Add(ADExchangeServer.GetExchangeServer(exchangeServer, ADCache))
                End Using
            Next
            End Using
        End Using
        exchangeServers.ForEach(Sub(exchangeServer)
                                    Log.Trace("{0};{1};{2}", exchangeServer.Name, exchangeServer.DisplayName, exchangeServer.DistinguishedName)
                                End Sub)
        Return exchangeServers
    End Function

    Public Function GetDirectoryEntry(adObject As ADObject) As DirectoryEntry
        Return GetDirectoryEntry(adObject.DistinguishedName)
    End Function

    ''' <summary>
    ''' Puts the given host first and keeps the others in their previous relative order. If the host
    ''' was not in the list, it is still prepended, so the list grows by one. Index 0 is read, so
    ''' the list must not be empty.
    ''' </summary>
    Private Sub ChangeControllerOrder(lastSuccessController As String)
        If _domainControllers(0) <> lastSuccessController Then
            Dim newList As List(Of String) = New List(Of String)()
            newList.Add(lastSuccessController)
            newList.AddRange(_domainControllers.Where(Function(v) v <> lastSuccessController))
            _domainControllers = newList.ToArray()
            Log.Trace("Controller '{0}' is set as last succesful controller", lastSuccessController)
        End If
    End Sub

    ''' <summary>
    ''' Same reordering as ChangeControllerOrder, applied to the authentication types. A new list is
    ''' assigned rather than the old one being changed, so a For Each loop already running over the
    ''' old list is not disturbed.
    ''' </summary>
    Private Sub ChangeAuthTypeOrder(authType As AuthenticationTypes)
        If AuthTypes(0) <> authType Then
            Dim newList As List(Of AuthenticationTypes) = New List(Of AuthenticationTypes)()
            newList.Add(authType)
            newList.AddRange(AuthTypes.Where(Function(v) v <> authType))
            AuthTypes = newList
        End If
    End Sub

    ''' <summary>
    ''' Throws an ActiveDirectoryException on every fifth call, counted across all instances. For
    ''' example, calls 1 to 4 pass and call 5 throws, because the counter then wraps to 0.
    ''' </summary>
    Public Shared Sub TestThrow(data As Object)
        callsCount = (callsCount + 1) Mod 5
        If callsCount = 0 Then
            Throw New ActiveDirectoryException("TEST ERROR " + [String].Format("{0}", data))
        End If
    End Sub

    ''' <summary>
    ''' Returns a bound entry that the caller must dispose. Each authentication type is tried in the
    ''' current order; a type that fails is disposed and followed by a 500 ms pause. A failure of
    ''' the last type is rethrown as the original exception.
    ''' </summary>
    Private Function GetEntry(path As String) As DirectoryEntry
        For Each authType In AuthTypes
            Dim de As DirectoryEntry = Nothing
            Try
                de = New DirectoryEntry(path, _domain + "\" + _userName, _password, authType)
                ' DirectoryEntry binds lazily, so RefreshCache forces the bind here. Without it, a
                ' bad path or credentials would only fail later, at the caller.
                de.RefreshCache()
                ChangeAuthTypeOrder(authType)
                Return de
            Catch ex As Exception
                If de IsNot Nothing Then de.Dispose()
                ' The check is against the current last element. With two distinct types, this
                ' means the error escapes only after both have failed.
                If authType = AuthTypes.Last() Then
                    Throw
                End If
                System.Threading.Thread.Sleep(500)
            End Try
        Next
        'Never reached but needed to compile
        Throw New ActiveDirectoryException("Failed to get entry " + path)
    End Function

    Public Shared Function GetPathByDistinguishedName(distinguishedName As String)
        ' Slashes are escaped before the split because "/" separates the server from the object in
        ' an LDAP path.
        Dim splitted As String() = distinguishedName.Replace("/", "\/").Split({","}, StringSplitOptions.None)
        Return [String].Format("LDAP://{0}/{1}", [String].Join(", ", splitted.Where(Function(v) v.StartsWith("dc=", StringComparison.InvariantCultureIgnoreCase)).ToArray()), [String].Join(", ", splitted.Where(Function(v) Not v.StartsWith("dc=", StringComparison.InvariantCultureIgnoreCase)).ToArray()))
    End Function

    Public Shared Function GetPathByDistinguishedName(controller As String, distinguishedName As String)
        Return [String].Format("LDAP://{0}/{1}", controller, distinguishedName.Replace("/", "\/"))
    End Function

    ''' <summary>
    ''' Escapes the LDAP filter metacharacters as backslash and hex, so a value cannot change the
    ''' structure of the filter. For example, "a*(b)" becomes "a\2a\28b\29". A null value gives an
    ''' empty string.
    ''' </summary>
    Private Shared Function EscapeFilterValue(value As String) As String
        If value Is Nothing Then Return [String].Empty
        Dim sb As New StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                Case "\"c : sb.Append("\5c")
                Case "*"c : sb.Append("\2a")
                Case "("c : sb.Append("\28")
                Case ")"c : sb.Append("\29")
                Case ChrW(0) : sb.Append("\00")
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function


    ''' <summary>
    ''' Tries each controller in order, and on success makes that controller the preferred one. A
    ''' DirectoryServicesCOMException with a code in ErrorsSkip stops the loop at once. Any other
    ''' error moves on to the next controller. The last error caught is then rethrown.
    ''' </summary>
    Public Function GetDirectoryEntry(distinguishedName As String) As DirectoryEntry
        Dim ex As Exception = Nothing
        For Each controller As String In _domainControllers
            Dim path As [String] = GetPathByDistinguishedName(controller, distinguishedName)
            Try
                Dim e = GetEntry(path)
                ChangeControllerOrder(controller)
                Return e
            Catch dse As DirectoryServicesCOMException
                ex = dse
                ' For these codes, asking another controller is not attempted. The object is
                ' treated as possibly moved rather than as a server problem.
                If ErrorsSkip.Contains(dse.ErrorCode) Then
                    Log.Debug("Possibly object moved. {0}", distinguishedName)
                    Exit For
                End If
            Catch ee As Exception
                ex = ee
                Log.Debug(ee, "Error on get AD object on path {0}. Switch to next controller if possible", path)
            End Try
        Next

        Throw ex
    End Function

    ''' <summary>
    ''' Binds an exact path with no controller rotation. Failures are wrapped in an
    ''' ActiveDirectoryException that keeps the original as its inner exception.
    ''' </summary>
    Public Function GetDirectoryEntryByPath(path As String) As DirectoryEntry
        Try
            Return GetEntry(path)
        Catch ex As Exception
            Throw New ActiveDirectoryException("Failed to get AD object on path " + path + " " + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Binds a naming context on each controller in turn, and promotes the first one that succeeds.
    ''' Every kind of error moves on to the next controller; only the last error is rethrown.
    ''' </summary>
    Private Function GetEntryByContext(context As String) As DirectoryEntry
        Dim ex As Exception = Nothing
        For Each controller As String In _domainControllers
            Dim path As [String] = [String].Format("LDAP://{0}/{1}", controller, context)
            Try
                Dim x = GetEntry(path)
                ChangeControllerOrder(controller)
                Return x
            Catch e As Exception
                ex = e
            End Try
        Next
        Throw ex
    End Function

    Private Function GetDomainRootDirectoryObject() As DirectoryEntry
        Return GetEntryByContext(_defaultNamingContext)
    End Function

    Private Function GetConfigurationDirectoryObject() As DirectoryEntry
        Return GetEntryByContext(_configurationNamingContext)
    End Function

    ''' <summary>
    ''' Returns the 15 values extensionAttribute1 to extensionAttribute15, in order, with an empty
    ''' string where the directory has no value.
    ''' </summary>
    Public Function GetExchangeExtensionAttributes(obj As ADObject) As String()
        Dim attributes(14) As String

        Dim de As DirectoryEntry = Nothing
        Try
            ' In the cached path, values already held in the cache are used, and the directory is
            ' bound only when at least one attribute is missing.
            If Me.ADCache IsNot Nothing AndAlso Me.ADCache.CacheContains(obj) Then
                Dim h = Me.ADCache.GetFromCache(obj)
                For i = 0 To 14
                    attributes(i) = [String].Empty
                    ' Str puts a leading space before positive numbers, so Trim is needed; for
                    ' example, Str(3) is " 3", which gives "extensionAttribute3".
                    Dim propName As String = "extensionAttribute" & Str(i + 1).Trim()
                    If h.ContainsKey(propName) = False Then
                        ' The entry is bound at most once per call and reused for every missing
                        ' attribute.
                        If de Is Nothing Then de = GetDirectoryEntry(obj)
                        h(propName) = GetPropertyAsString(de, propName)
                    End If
                    attributes(i) = CStr(h(propName))
                Next
                ' The hashtable is written back so that attributes filled here are served from the
                ' cache next time.
                Me.ADCache.AddToCache(obj, h)
            Else
                de = GetDirectoryEntry(obj)
                For i = 0 To 14
                    Dim propName As String = "extensionAttribute" & Str(i + 1).Trim()
                    attributes(i) = GetPropertyAsString(de, propName)
                Next
            End If
        Finally
            ' Runs on both paths and on exceptions, so an entry bound for lazy filling is always
            ' released.
            If de IsNot Nothing Then de.Dispose()
            de = Nothing
        End Try

        Return attributes
    End Function

    ''' <summary>
    ''' Each result entry is disposed as soon as ADObject.GetObject returns. Nothing returned may
    ''' use that entry later.
    ''' </summary>
    Public Shared Function SearchADObjects(searchRoot As DirectoryEntry, filter As String, _
    searchScope As SearchScope) As List(Of ADObject)
        Dim adObjects As New List(Of ADObject)()
        Using results As SearchResultCollection = Search(searchRoot, filter, searchScope)
        For Each sr As SearchResult In results
            Using de As DirectoryEntry = sr.GetDirectoryEntry()
                adObjects.Add(ADObject.GetObject(de))
            End Using
        Next
        End Using

        Return adObjects
    End Function

    ''' <summary>
    ''' Binds the domain root and the configuration partition and releases both at once. An
    ''' exception means that neither could be bound on any controller.
    ''' </summary>
    Public Sub TestConnection()
        Using w = GetDomainRootDirectoryObject()

        End Using

        Using e = GetConfigurationDirectoryObject()

        End Using
    End Sub

    ''' <summary>
    ''' The caller owns the returned collection and must dispose it, as every caller here does with
    ''' Using. Successes are logged with the elapsed time and the result count; failures are logged
    ''' and rethrown unchanged.
    ''' </summary>
    Public Shared Function Search(searchRoot As DirectoryEntry, filter As String, searchScope As SearchScope) As SearchResultCollection
        Using searcher As New DirectorySearcher()
        Dim result As SearchResultCollection = Nothing

        Try
            searcher.SearchRoot = searchRoot
            searcher.SearchScope = searchScope
            searcher.Filter = filter
            Dim sw = Stopwatch.StartNew()
            result = searcher.FindAll()
            ' The placeholders are numbered out of argument order: {3} is the count and {4} is the
            ' elapsed time in seconds.
            Log.Debug("AD search '{0}'; Time:{4:0.00} sec; Found:{3} items; Root: {1}; Scope:{2}", _
                filter, searchRoot.Path, searchScope, result.Count, sw.Elapsed.TotalSeconds)
            Return result
        Catch ex As Exception
            Log.Debug(ex, "Error on AD search '{0}'. Root: {1}. Scope:{2}", _
                filter, searchRoot.Path, searchScope)
            Throw
        End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns the first match, or Nothing when there is none, which is logged as "Found:False".
    ''' </summary>
    Public Shared Function SearchOne(searchRoot As DirectoryEntry, filter As String, searchScope As SearchScope) As SearchResult
        Using searcher As New DirectorySearcher()
            Try
                searcher.SearchRoot = searchRoot
                searcher.SearchScope = searchScope
                searcher.Filter = filter
                Dim result As SearchResult
                Dim sw = Stopwatch.StartNew()
                result = searcher.FindOne()
                Log.Debug("AD search '{0}'; Time:{4:0.00} sec; Found:{3}; Root: {1}; Scope:{2}", _
                    filter, searchRoot.Path, searchScope, result IsNot Nothing, sw.Elapsed.TotalSeconds)
                Return result
            Catch ex As Exception
                Log.Debug(ex, "Error on AD search '{0}'. Root: {1}. Scope:{2}", _
                    filter, searchRoot.Path, searchScope)
                Throw
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Like GetAdDomainString but with uppercase "DC=". Empty labels are kept, so "a..b" gives
    ''' "DC=a,DC=,DC=b".
    ''' </summary>
    Public Shared Function GetDomainPath(domain As String) As String
        Dim path As [String]() = domain.Split("."c)
        For i As Integer = 0 To path.Length - 1
            path(i) = "DC=" + path(i)
        Next
        Return [String].Join(",", path)
    End Function

    ''' <summary>
    ''' Returns every value as a string. A missing attribute gives an empty list rather than
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetAllProperties(entry As DirectoryEntry, propertyName As String) As List(Of String)
        Dim result As New List(Of String)()
        If entry.Properties.Contains(propertyName) Then
            For Each o As Object In entry.Properties(propertyName)
                result.Add(o.ToString())
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns only the first value of a multi-valued attribute, or Nothing when the attribute is
    ''' absent.
    ''' </summary>
    Public Shared Function GetProperty(entry As DirectoryEntry, propertyName As String) As Object
        Dim res As Object
        If entry.Properties.Contains(propertyName) Then
            res = entry.Properties(propertyName)(0)
        Else
            res = Nothing
        End If
        Return res
    End Function

    ''' <summary>
    ''' String() converts every value to a string, and Object() returns the raw values. Any other T
    ''' casts PropertyValueCollection.Value, which is a single object for one value and an array for
    ''' several, so a scalar T only fits a single-valued attribute.
    ''' </summary>
    Public Shared Function GetProperty(Of T)(entry As DirectoryEntry, propertyName As String, defaultValue As T) As T
        Dim res As T
        If entry.Properties.Contains(propertyName) Then
            If GetType(T) Is GetType(String()) Then
                res = CType(CObj(entry.Properties(propertyName).Cast(Of Object)().Select(Function(v) v.ToString()).ToArray()), T)
            ElseIf GetType(T) Is GetType(Object()) Then
                res = CType(CObj(entry.Properties(propertyName).Cast(Of Object)().ToArray()), T)
            Else
                res = CType(entry.Properties(propertyName).Value, T)
            End If
        Else
            res = defaultValue
        End If
        Return res
    End Function

    ''' <summary>
    ''' Same result as GetAllProperties, but as an array.
    ''' </summary>
    Public Shared Function GetPropertyAsStringArray(entry As DirectoryEntry, propertyName As String) As String()
        Dim res As [String]()
        If entry.Properties.Contains(propertyName) Then
            Dim strList As New List(Of [String])()
            For Each o As Object In entry.Properties(propertyName)
                strList.Add(o.ToString())
            Next
            res = strList.ToArray()
        Else
            ' New String(-1) {} is an empty array, so callers can iterate it without a null check.
            res = New String(-1) {}
        End If
        Return res
    End Function

    ''' <summary>
    ''' A missing attribute gives String.Empty. Otherwise the first value's ToString is returned.
    ''' </summary>
    Public Shared Function GetPropertyAsString(entry As DirectoryEntry, propertyName As String) As [String]
        Dim res = GetProperty(entry, propertyName)
        Return If(res Is Nothing, [String].Empty, res.ToString())
    End Function

    ''' <summary>
    ''' Replaces all values with those in the list; Nothing or an empty list clears the attribute.
    ''' Nothing here calls CommitChanges, so the change stays in the entry until the caller commits
    ''' it.
    ''' </summary>
    Public Shared Sub SetProperty(entry As DirectoryEntry, propertyName As String, values As List(Of Object))
        entry.Properties(propertyName).Clear()
        If values IsNot Nothing Then
            For Each value As Object In values
                entry.Properties(propertyName).Add(value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A null or empty string clears the attribute instead of storing an empty value.
    ''' </summary>
    Public Shared Sub SetProperty(entry As DirectoryEntry, propertyName As String, value As [String])
        entry.Properties(propertyName).Clear()
        If [String].IsNullOrEmpty(value) = False Then
            entry.Properties(propertyName).Add(value)
        End If
    End Sub

    ''' <summary>
    ''' Nothing clears the attribute; any other value becomes its single value.
    ''' </summary>
    Public Shared Sub SetProperty(entry As DirectoryEntry, propertyName As String, value As Object)
        entry.Properties(propertyName).Clear()
        If value IsNot Nothing Then
            entry.Properties(propertyName).Add(value)
        End If
    End Sub

    ''' <summary>
    ''' Clears values only when the attribute is present in the entry's property cache.
    ''' </summary>
    Public Shared Sub RemoveProperty(entry As DirectoryEntry, propertyName As String)
        If entry.Properties.Contains(propertyName) Then
            entry.Properties(propertyName).Clear()
        End If
    End Sub

    ''' <summary>
    ''' Matches users whose memberOf holds exactly the given DN, so only direct members are found.
    ''' Each user is built through ADUser.GetUser with this controller's cache.
    ''' </summary>
    Public Function GetGroupUsers(groupPath As String, Optional onlyMailEnabled As Boolean = False) As List(Of ADUser)
        Dim users As New List(Of ADUser)()
        Dim query As String
        If onlyMailEnabled Then
            ' homeMDB=* further limits the result to users that have a homeMDB value.
            query = "(&(objectClass=user)(objectCategory=person)(memberOf=" & EscapeFilterValue(groupPath) & ")(homeMDB=*))"
        Else
            query = "(&(objectClass=user)(objectCategory=person)(memberOf=" & EscapeFilterValue(groupPath) & "))"
        End If
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Using results As SearchResultCollection = Search(domain, query, SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using u As DirectoryEntry = sr.GetDirectoryEntry()
                    users.Add(ADUser.GetUser(u, ADCache))
                End Using
            Next
            End Using
        End Using
        Return users
    End Function

    Public Function GetGroupUsers(ByVal group As ADGroup, Optional onlyMailEnabled As Boolean = False) As List(Of ADUser)
        Return GetGroupUsers(group.DistinguishedName, onlyMailEnabled)
    End Function

    ''' <summary>
    ''' Looks up any object whose mail equals the given address. Returns Nothing when nothing
    ''' matches, otherwise whatever type ADObjectFactory chooses.
    ''' </summary>
    Public Shared Function GetObjectByEmail(email As String, root As DirectoryEntry, adCache As ADCache) As ADObject
        Dim result = SearchOne(root, "(&(mail=" & EscapeFilterValue(email) & "))", SearchScope.Subtree)
        If result Is Nothing Then
            Return Nothing
        End If
        Using o = result.GetDirectoryEntry()
            Return ADObjectFactory.GetADObject(o, adCache)
        End Using
    End Function

    ''' <summary>
    ''' Resolves an address in stages: the negative cache, then the address-to-key map, then the
    ''' cache's mail index, and finally a directory search with retries. The outcome is recorded as
    ''' internal or external for the next call. Lookups use the lowercased, trimmed address.
    ''' </summary>
    Public Function GetObjectByEmail(email As String) As ADObject
        If [String].IsNullOrEmpty(email) Then
            Return Nothing
        End If
        Dim e = email.ToLower().Trim()
        Dim result As ADObject = Nothing
        If ADCache IsNot Nothing Then
            ' An address recorded earlier as not found returns Nothing at once, without contacting
            ' the directory.
            If ADCache.ExternalEmails.Contains(e) Then
                Return Nothing
            End If
            Dim adCacheKey As String = Nothing
            Dim adCacheDistinguishedName As String = Nothing
            If ADCache.InternalEmails.TryGetValue(e, adCacheKey) Then
                Try
                    Dim h = ADCache.GetFromCache(adCacheKey)
                    ' Guards against a stale mapping. If the cached object's mail no longer
                    ' matches, the mapping is removed and the later stages run.
                    If [String].Compare(e, CStr(h("mail")), True) <> 0 Then
                        SyncLock ADCache.InternalEmails
                            ADCache.InternalEmails.Remove(e)
                        End SyncLock
                    Else
                        adCacheDistinguishedName = CStr(ADCache.GetFromCache(adCacheKey)("distinguishedName"))
                        Using o = GetDirectoryEntry(adCacheDistinguishedName)
                            result = ADObjectFactory.GetADObject(o, ADCache)
                        End Using
                    End If
                Catch
                End Try
            End If

            If result Is Nothing Then
                ' This cache lookup uses the address as passed in, not the lowercased, trimmed
                ' form.
                adCacheDistinguishedName = ADCache.GetItemByStringProperty("mail", email)
                If Not [String].IsNullOrEmpty(adCacheDistinguishedName) Then
                    Try
                        Using o As DirectoryEntry = GetDirectoryEntry(adCacheDistinguishedName)
                            result = ADObjectFactory.GetADObject(o, ADCache)
                        End Using
                    Catch ex As DirectoryServicesCOMException
                        ' An ErrorsSkip code means the cached DN no longer resolves, so both cache
                        ' indexes for this object are dropped. Any other error only leaves result
                        ' empty, and the search below runs.
                        If ErrorsSkip.Contains(ex.ErrorCode) Then
                            result = Nothing
                            ADCache.DeleteItemByStringProperty("mail", email)
                            ADCache.DeleteItemByStringProperty("distinguishedName", adCacheDistinguishedName)
                        End If
                    Catch
                        result = Nothing
                    End Try
                End If
            End If
        End If

        If result Is Nothing Then
            ' The directory search is retried on COM errors through DoWithAttempts. A fresh
            ' domain-root bind is made on every attempt.
            DoWithAttempts(Sub()
                               Using root As DirectoryEntry = GetDomainRootDirectoryObject()
                                   result = GetObjectByEmail(email, root, ADCache)
                               End Using
                           End Sub)

        End If

        ' A miss is remembered under the normalized address, so later calls for it return Nothing
        ' at once.
        If result Is Nothing AndAlso ADCache IsNot Nothing Then
            SyncLock ADCache.ExternalEmails
                ADCache.ExternalEmails.Add(e)
            End SyncLock
        End If

        ' A hit is mapped from the normalized address to the object's cache key, unless a mapping
        ' for that address already exists.
        If result IsNot Nothing AndAlso ADCache IsNot Nothing Then
            SyncLock ADCache.InternalEmails
                If ADCache.InternalEmails.ContainsKey(e) = False Then
                    ADCache.InternalEmails.Add(e, ADCache.GetKey(result))
                End If
            End SyncLock
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing both when no object has this legacyExchangeDN and when the object found does
    ''' not implement IADMailRecipient.
    ''' </summary>
    Public Shared Function GetMailRecipient(legacyExchangeDN As String, root As DirectoryEntry, adCache As ADCache) As IADMailRecipient
        Dim result = SearchOne(root, "(&(legacyExchangeDN=" & EscapeFilterValue(legacyExchangeDN) & "))", SearchScope.Subtree)
        If result Is Nothing Then
            Return Nothing
        End If
        Using o = result.GetDirectoryEntry()
            Dim r = ADObjectFactory.GetADObject(o, adCache)
            If TypeOf r Is IADMailRecipient Then
                Return CType(r, IADMailRecipient)
            End If
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Retries only on COMException, and DirectoryServicesCOMException is a subclass of it. Attempt
    ''' i is followed by a wait of i seconds, so there are at most six attempts with 1+2+3+4+5 = 15
    ''' seconds of waiting. The sixth failure is rethrown. Any other exception type escapes at once.
    ''' </summary>
    Public Shared Sub DoWithAttempts(proc As Action)
        Dim i As Integer = 0
        Do
            Try
                i += 1
                proc.Invoke()
            Catch ex As System.Runtime.InteropServices.COMException
                If i > 5 Then
                    Throw
                End If
                System.Threading.Thread.Sleep(TimeSpan.FromSeconds(i))
                Continue Do
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The lambda assigns the captured rcp, which is how the result leaves DoWithAttempts.
    ''' </summary>
    Public Function GetMailRecipient(legacyExchangeDN As String) As IADMailRecipient
        Dim rcp As IADMailRecipient = Nothing
        DoWithAttempts(Sub()
                           Using root As DirectoryEntry = GetDomainRootDirectoryObject()
                               rcp = GetMailRecipient(legacyExchangeDN, root, Me.ADCache)
                           End Using
                       End Sub)
        Return rcp
    End Function


    ''' <summary>
    ''' objectClass=user alone also matches computer objects in Active Directory, unlike the
    ''' person-category filters used by GetGroupUsers and the single-user lookups.
    ''' </summary>
    Public Function GetAllUsers() As List(Of ADUser)
        Dim users As New List(Of ADUser)()
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Using results As SearchResultCollection = Search(domain, "(objectClass=user)", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using u As DirectoryEntry = sr.GetDirectoryEntry()
                    users.Add(ADUser.GetUser(u, ADCache))
                End Using
            Next
            End Using
        End Using
        Return users
    End Function

    Public Function GetAllGroups() As List(Of ADGroup)
        Dim groups As New List(Of ADGroup)()
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Using results As SearchResultCollection = Search(domain, "(objectClass=group)", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using g As DirectoryEntry = sr.GetDirectoryEntry()
                    groups.Add(ADGroup.GetGroup(g, ADCache))
                End Using
            Next
            End Using
        End Using
        Return groups
    End Function

    ''' <summary>
    ''' Returns every organizational unit in the domain partition at any depth, not just the top
    ''' level.
    ''' </summary>
    Public Function GetAllOrgUnits() As List(Of ADOrganizationalUnit)
        Dim organizationalUnits As New List(Of ADOrganizationalUnit)()
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Using results As SearchResultCollection = Search(domain, "(objectClass=organizationalUnit)", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using ou As DirectoryEntry = sr.GetDirectoryEntry()
                    organizationalUnits.Add(ADOrganizationalUnit.GetOrganizationalUnit(ou, ADCache))
                End Using
            Next
            End Using
        End Using
        Return organizationalUnits
    End Function

    ''' <summary>
    ''' Keeps only user-class objects that have a mail value, with no objectCategory restriction.
    ''' </summary>
    Public Function GetAllMailEnabledUsers() As List(Of ADUser)
        Dim users As New List(Of ADUser)()
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Using results As SearchResultCollection = Search(domain, "(&(objectClass=user)(mail=*))", SearchScope.Subtree)
            For Each sr As SearchResult In results
                Using u As DirectoryEntry = sr.GetDirectoryEntry()
                    users.Add(ADUser.GetUser(u, ADCache))
                End Using
            Next
            End Using
        End Using
        Return users
    End Function

    ''' <summary>
    ''' Matches on the group's name attribute and returns the first hit, or Nothing if there is
    ''' none.
    ''' </summary>
    Public Function GetGroup(groupName As String) As ADGroup
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Dim sr As SearchResult = SearchOne(domain, "(&(objectClass=group)(objectCategory=group)(name=" & EscapeFilterValue(groupName) & "))", SearchScope.Subtree)
            If sr Is Nothing Then
                Return Nothing
            Else
                Using g As DirectoryEntry = sr.GetDirectoryEntry()
                    Return ADGroup.GetGroup(g, ADCache)
                End Using
            End If
        End Using
    End Function

    ''' <summary>
    ''' Exact match on mail within the domain partition. Unlike GetObjectByEmail, it never uses the
    ''' cache and returns only user objects.
    ''' </summary>
    Public Function GetUserByEmail(email As String) As ADUser
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Dim sr As SearchResult = SearchOne(domain, "(&(objectClass=user)(objectCategory=person)(mail=" & EscapeFilterValue(email) & "))", SearchScope.Subtree)
            If sr Is Nothing Then
                Return Nothing
            Else
                Using u As DirectoryEntry = sr.GetDirectoryEntry()
                    Return ADUser.GetUser(u, ADCache)
                End Using
            End If
        End Using
    End Function

    Public Function GetUserBysamAccountName(samAccountName As String) As ADUser
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            Dim sr As SearchResult = SearchOne(domain, "(&(objectClass=user)(objectCategory=person)(samAccountName=" & EscapeFilterValue(samAccountName) & "))", SearchScope.Subtree)
            If sr Is Nothing Then
                Return Nothing
            Else
                Using u As DirectoryEntry = sr.GetDirectoryEntry()
                    Return ADUser.GetUser(u, ADCache)
                End Using
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns True only if the member directly lists the group in memberOf. A path without "CN="
    ''' gives False before any directory access.
    ''' </summary>
    Public Function IsGroupMember(memberPath As String, groupPath As String) As Boolean
        If Not memberPath.Contains("CN=") Or Not groupPath.Contains("CN=") Then
            Return False
        Else
            memberPath = memberPath.Substring(memberPath.IndexOf("CN="))
            groupPath = groupPath.Substring(groupPath.IndexOf("CN="))
            Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
                Using directorySearcher As New DirectorySearcher()
                    directorySearcher.SearchRoot = domain
                    directorySearcher.Filter = "(&(distinguishedName=" + EscapeFilterValue(memberPath) + ")(memberOf=" + EscapeFilterValue(groupPath) + "))"
                    directorySearcher.SearchScope = SearchScope.Subtree
                    Using searchResultCollection As SearchResultCollection = directorySearcher.FindAll()

                    If searchResultCollection.Count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                    End Using
                End Using
            End Using
        End If
    End Function

    ''' <summary>
    ''' Returns the person users and groups whose whenChanged is later than the given time, each
    ''' built through ADObjectFactory with this controller's cache.
    ''' </summary>
    Public Function UpdateCache(whenChanged As Date) As List(Of ADObject)
        Dim result As New List(Of ADObject)()
        Using domain As DirectoryEntry = GetDomainRootDirectoryObject()
            ' The date is written as the generalized time "yyyyMMddHHmmss.0z" without any time
            ' zone conversion. The "z" marks the value as UTC, so the caller should pass a UTC
            ' time.
            Using searchResults As SearchResultCollection = Search(domain, [String].Format("(&(|(&(objectClass=user)(objectCategory=person))(objectCategory=group))(whenChanged>{0:yyyyMMddHHmmss}.0z))", whenChanged), SearchScope.Subtree)
            For Each sr As SearchResult In searchResults
                Using o As DirectoryEntry = sr.GetDirectoryEntry()
                    result.Add(ADObjectFactory.GetADObject(o, ADCache))
                End Using
            Next
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Lists only the direct children of the given container, or of the domain root when container
    ''' is Nothing. Only children that ADObjectFactory turns into an ADContainer are kept.
    ''' </summary>
    Public Function GetContainers(container As ADContainer) As List(Of ADContainer)
        Dim result As New List(Of ADContainer)()
        Using parent As DirectoryEntry = If(container IsNot Nothing, GetDirectoryEntry(DirectCast(container, ADObject)), GetDomainRootDirectoryObject())
            For Each i As DirectoryEntry In parent.Children
                ' Each child entry is disposed after it is converted, whether or not it is kept.
                Using i
                Dim ob As ADObject = ADObjectFactory.GetADObject(i, ADCache)
                If TypeOf ob Is ADContainer Then
                    result.Add(CType(ob, ADContainer))
                End If
                End Using
            Next
        End Using
        Return result
    End Function

End Class
End Namespace
