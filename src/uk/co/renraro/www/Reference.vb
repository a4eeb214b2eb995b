' Wraps a remote SOAP address-lookup service as a client proxy, together with the XML-serializable
' records it sends and receives. Each operation on WebService has a blocking form and an Async
' form. The blocking form calls Invoke and unpacks element zero of the results array. The Async
' form queues the same call through InvokeAsync and later raises a matching Completed event that
' carries a typed event-args object. The endpoint URL comes from application settings at
' construction, and the shadowed Url and UseDefaultCredentials properties share one flag, so
' default credentials applied for a localhost endpoint are dropped when the URL moves elsewhere
' unless the caller chose them. Request and response types map public properties to XML elements
' by name in the service namespace, so property names and types form the wire contract.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace uk.co.renraro.www
    
    ''' <summary>
    ''' Proxy client for the remote service; the binding attribute sets the namespace that qualifies
    ''' every operation's action and element names. SoapHttpClientProtocol supplies Invoke,
    ''' InvokeAsync, CancelAsync, timeouts and credentials, so this class only adds per-operation
    ''' wrappers and the local-endpoint credential rule.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceSoap", [Namespace]:="http://www.simply-postcode-lookup.com/")>  _
    Public Class WebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks handed to InvokeAsync, one per operation. Each is created on the
        ''' first Async call of its operation and reused afterwards, and each points at the private
        ''' completion method of the same operation.
        ''' </summary>
        Private SearchForAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAddressRecordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUrlforPrefuredMapOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SearchForThoroughfareAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SearchForPostZonDataOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Set to True once the caller, or the non-local branch of the constructor, has settled the
        ''' credentials choice. While it is False, the Url setter may switch default credentials off
        ''' when the endpoint moves from a local host to another host.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings rather than a parameter, so pointing the
        ''' client elsewhere means changing the setting or assigning Url after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This goes through the shadowed Url setter. The base URL is not yet a local one here,
            ' so the setter's first test fails and the value is simply stored.
            Me.Url = My.MySettings.Default.NearestImporter_uk_co_renraro_www_WebService
            ' A malformed or relative settings value makes the Uri parse inside
            ' IsLocalFileSystemWebService throw here, so construction fails instead of the first
            ' call.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets the explicit flag to True,
                ' which is why the next line has to run after this one to reset it.
                Me.UseDefaultCredentials = true
                ' Marks the credentials as automatic, so a later move to a non-local URL can undo
                ' them. Example: settings give host localhost on port 8080, so default credentials
                ' go on and the flag is False; assigning a URL with another host later turns them
                ' off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any non-local endpoint the current credentials setting is treated as
                ' deliberate, so Url changes on this instance never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that setting a URL can apply the credential rule first.
        ''' Code holding this object as a SoapHttpClientProtocol reaches the base setter instead and
        ''' skips the rule.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three tests must hold: the old URL is local, credentials were never chosen
                ' explicitly, and the new URL is not local. AndAlso stops early, so the new value
                ' is parsed only when the first two pass. Moving from one local URL to another
                ' leaves credentials on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so that the explicit flag stays False;
                    ' going through Me.UseDefaultCredentials would mark the choice as deliberate.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any assignment, True or False, records that the caller made the choice,
        ''' which stops the Url setter from changing it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from the matching completion method once SearchForAddressAsync finishes. The
        ''' handler receives this proxy as sender and reads the typed reply from the event args.
        ''' </summary>
        Public Event SearchForAddressCompleted As SearchForAddressCompletedEventHandler
        
        Public Event GetAddressRecordCompleted As GetAddressRecordCompletedEventHandler
        
        Public Event GetUrlforPrefuredMapCompleted As GetUrlforPrefuredMapCompletedEventHandler
        
        Public Event SearchForThoroughfareAddressCompleted As SearchForThoroughfareAddressCompletedEventHandler
        
        Public Event SearchForPostZonDataCompleted As SearchForPostZonDataCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and namespaces here must match the service description. With wrapped
        ''' literal style, the request is an element named after the operation, holding one child
        ''' element per parameter, named after that parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/SearchForAddress", RequestNamespace:="http://www.simply-postcode-lookup.com/", ResponseNamespace:="http://www.simply-postcode-lookup.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchForAddress(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal SearchPrima As PL_SearchPrimaRecord) As PL_AddressesDataReturnedRecord
            ' Blocks until the reply arrives. The argument array is mapped positionally onto this
            ' method's parameters, so its order must follow the parameter list. A SOAP fault
            ' surfaces here as an exception, not as a returned record.
            Dim results() As Object = Me.Invoke("SearchForAddress", New Object() {DataKey, Username, SearchType, SearchPrima})
            ' The operation's return value is the first element of the results array; this
            ' operation has no out parameters to follow it.
            Return CType(results(0),PL_AddressesDataReturnedRecord)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Use the other overload when
        ''' several calls can be in flight and the handler or CancelAsync must tell them apart.
        ''' </summary>
        Public Overloads Sub SearchForAddressAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal SearchPrima As PL_SearchPrimaRecord)
            Me.SearchForAddressAsync(DataKey, Username, SearchType, SearchPrima, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns at once; the reply arrives later through SearchForAddressCompleted. The
        ''' userState object is handed back in the event args and is also the key that CancelAsync
        ''' uses.
        ''' </summary>
        Public Overloads Sub SearchForAddressAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal SearchPrima As PL_SearchPrimaRecord, ByVal userState As Object)
            ' The callback is built on first use and reused by every later call of this operation.
            If (Me.SearchForAddressOperationCompleted Is Nothing) Then
                Me.SearchForAddressOperationCompleted = AddressOf Me.OnSearchForAddressOperationCompleted
            End If
            ' Queues the call and hands the cached callback to the base class, which calls it with
            ' an InvokeCompletedEventArgs once a reply, fault or cancellation comes in.
            Me.InvokeAsync("SearchForAddress", New Object() {DataKey, Username, SearchType, SearchPrima}, Me.SearchForAddressOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridges the base class's untyped completion callback to the typed public event.
        ''' </summary>
        Private Sub OnSearchForAddressOperationCompleted(ByVal arg As Object)
            ' SearchForAddressCompletedEvent is the hidden field that Visual Basic creates behind
            ' the event. It is Nothing when nobody has subscribed, and in that case the reply is
            ' dropped unread.
            If (Not (Me.SearchForAddressCompletedEvent) Is Nothing) Then
                ' The base class passes an InvokeCompletedEventArgs to this callback, so the cast
                ' matches calls started by SearchForAddressAsync.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState are passed straight through, while Results is
                ' stored unread, so a failed call only throws when the handler reads Result.
                RaiseEvent SearchForAddressCompleted(Me, New SearchForAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Uses the same SOAP setup as SearchForAddress, but the fourth argument is a single ID
        ''' string instead of a search record, and the reply is one PL_AddressRecord rather than a
        ''' list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/GetAddressRecord", RequestNamespace:="http://www.simply-postcode-lookup.com/", ResponseNamespace:="http://www.simply-postcode-lookup.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAddressRecord(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal AddressID As String) As PL_AddressRecord
            ' Arguments are sent in the order DataKey, Username, SearchType, AddressID, and this
            ' array must stay aligned with the parameter list.
            Dim results() As Object = Me.Invoke("GetAddressRecord", New Object() {DataKey, Username, SearchType, AddressID})
            ' The first results slot holds the deserialized record; it can be Nothing if the reply
            ' carries no result element, so check before reading fields.
            Return CType(results(0),PL_AddressRecord)
        End Function
        
        ''' <summary>
        ''' Delegates to the five-argument overload with no userState.
        ''' </summary>
        Public Overloads Sub GetAddressRecordAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal AddressID As String)
            Me.GetAddressRecordAsync(DataKey, Username, SearchType, AddressID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same pattern as SearchForAddressAsync: the callback is cached, the call is queued, and
        ''' the reply comes back through GetAddressRecordCompleted.
        ''' </summary>
        Public Overloads Sub GetAddressRecordAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal AddressID As String, ByVal userState As Object)
            If (Me.GetAddressRecordOperationCompleted Is Nothing) Then
                Me.GetAddressRecordOperationCompleted = AddressOf Me.OnGetAddressRecordOperationCompleted
            End If
            ' The argument order must match the blocking GetAddressRecord, because both send the
            ' same operation name.
            Me.InvokeAsync("GetAddressRecord", New Object() {DataKey, Username, SearchType, AddressID}, Me.GetAddressRecordOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion bridge for GetAddressRecordAsync.
        ''' </summary>
        Private Sub OnGetAddressRecordOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the finished call's reply and any error are discarded
            ' without being observed.
            If (Not (Me.GetAddressRecordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the untyped results in GetAddressRecordCompletedEventArgs, whose Result
                ' property casts the first slot to PL_AddressRecord.
                RaiseEvent GetAddressRecordCompleted(Me, New GetAddressRecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike the other operations, this one sends only PostCode and ZoomLevel, with no
        ''' DataKey, Username or SearchType, and it returns a bare string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/GetUrlforPrefuredMap", RequestNamespace:="http://www.simply-postcode-lookup.com/", ResponseNamespace:="http://www.simply-postcode-lookup.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUrlforPrefuredMap(ByVal PostCode As String, ByVal ZoomLevel As String) As String
            ' A two-element argument array, in the order PostCode, ZoomLevel; ZoomLevel travels as
            ' text, not as a number.
            Dim results() As Object = Me.Invoke("GetUrlforPrefuredMap", New Object() {PostCode, ZoomLevel})
            ' The reply is the single string in the first results slot.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Delegates to the three-argument overload with no userState.
        ''' </summary>
        Public Overloads Sub GetUrlforPrefuredMapAsync(ByVal PostCode As String, ByVal ZoomLevel As String)
            Me.GetUrlforPrefuredMapAsync(PostCode, ZoomLevel, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the two-argument call; the string reply arrives through
        ''' GetUrlforPrefuredMapCompleted.
        ''' </summary>
        Public Overloads Sub GetUrlforPrefuredMapAsync(ByVal PostCode As String, ByVal ZoomLevel As String, ByVal userState As Object)
            If (Me.GetUrlforPrefuredMapOperationCompleted Is Nothing) Then
                Me.GetUrlforPrefuredMapOperationCompleted = AddressOf Me.OnGetUrlforPrefuredMapOperationCompleted
            End If
            Me.InvokeAsync("GetUrlforPrefuredMap", New Object() {PostCode, ZoomLevel}, Me.GetUrlforPrefuredMapOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion bridge for GetUrlforPrefuredMapAsync.
        ''' </summary>
        Private Sub OnGetUrlforPrefuredMapOperationCompleted(ByVal arg As Object)
            ' The hidden event field is checked so that no event args are built when there are no
            ' subscribers.
            If (Not (Me.GetUrlforPrefuredMapCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args expose the reply as a String through their Result property.
                RaiseEvent GetUrlforPrefuredMapCompleted(Me, New GetUrlforPrefuredMapCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a postcode instead of an ID or search record, and returns a single
        ''' PL_AddressRecord.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/SearchForThoroughfareAddress", RequestNamespace:="http://www.simply-postcode-lookup.com/", ResponseNamespace:="http://www.simply-postcode-lookup.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchForThoroughfareAddress(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String) As PL_AddressRecord
            ' Sends four arguments, in the order DataKey, Username, SearchType, Postcode.
            Dim results() As Object = Me.Invoke("SearchForThoroughfareAddress", New Object() {DataKey, Username, SearchType, Postcode})
            Return CType(results(0),PL_AddressRecord)
        End Function
        
        ''' <summary>
        ''' Delegates to the five-argument overload with no userState.
        ''' </summary>
        Public Overloads Sub SearchForThoroughfareAddressAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String)
            Me.SearchForThoroughfareAddressAsync(DataKey, Username, SearchType, Postcode, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the call; the reply arrives through SearchForThoroughfareAddressCompleted.
        ''' </summary>
        Public Overloads Sub SearchForThoroughfareAddressAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String, ByVal userState As Object)
            If (Me.SearchForThoroughfareAddressOperationCompleted Is Nothing) Then
                Me.SearchForThoroughfareAddressOperationCompleted = AddressOf Me.OnSearchForThoroughfareAddressOperationCompleted
            End If
            Me.InvokeAsync("SearchForThoroughfareAddress", New Object() {DataKey, Username, SearchType, Postcode}, Me.SearchForThoroughfareAddressOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion bridge for SearchForThoroughfareAddressAsync.
        ''' </summary>
        Private Sub OnSearchForThoroughfareAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.SearchForThoroughfareAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are carried as given; reading Result rethrows them.
                RaiseEvent SearchForThoroughfareAddressCompleted(Me, New SearchForThoroughfareAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation with five arguments. HomePostCode travels after Postcode, so swapping
        ''' them in the array would send each value under the other element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/SearchForPostZonData", RequestNamespace:="http://www.simply-postcode-lookup.com/", ResponseNamespace:="http://www.simply-postcode-lookup.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchForPostZonData(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String, ByVal HomePostCode As String) As PL_AddressRecord
            ' Argument order: DataKey, Username, SearchType, Postcode, HomePostCode.
            Dim results() As Object = Me.Invoke("SearchForPostZonData", New Object() {DataKey, Username, SearchType, Postcode, HomePostCode})
            Return CType(results(0),PL_AddressRecord)
        End Function
        
        ''' <summary>
        ''' Delegates to the six-argument overload with no userState.
        ''' </summary>
        Public Overloads Sub SearchForPostZonDataAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String, ByVal HomePostCode As String)
            Me.SearchForPostZonDataAsync(DataKey, Username, SearchType, Postcode, HomePostCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the five-argument call; the reply arrives through SearchForPostZonDataCompleted.
        ''' </summary>
        Public Overloads Sub SearchForPostZonDataAsync(ByVal DataKey As String, ByVal Username As String, ByVal SearchType As String, ByVal Postcode As String, ByVal HomePostCode As String, ByVal userState As Object)
            If (Me.SearchForPostZonDataOperationCompleted Is Nothing) Then
                Me.SearchForPostZonDataOperationCompleted = AddressOf Me.OnSearchForPostZonDataOperationCompleted
            End If
            Me.InvokeAsync("SearchForPostZonData", New Object() {DataKey, Username, SearchType, Postcode, HomePostCode}, Me.SearchForPostZonDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion bridge for SearchForPostZonDataAsync.
        ''' </summary>
        Private Sub OnSearchForPostZonDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.SearchForPostZonDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args cast the first results slot to PL_AddressRecord when Result is
                ' read.
                RaiseEvent SearchForPostZonDataCompleted(Me, New SearchForPostZonDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base method without changing its behaviour. It cancels the pending call that
        ''' was started with this same userState object, and that call's event args then report
        ''' Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL points at a server on this machine, meaning host localhost on a
        ''' port of 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' An unset URL counts as not local and is never parsed.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed string. Nothing here catches
            ' it, so the constructor and the Url setter pass it on.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Examples: host localhost on port 8080 returns True. Host localhost with no port uses
            ' the http default of 80, which is below 1024, so it returns False. A host differing
            ' from localhost only in letter case still matches. A loopback IP address does not
            ' match, because only the host name is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Search criteria sent as the fourth argument of SearchForAddress. XmlSerializer writes each
    ''' public property as an element named after it in the service namespace, so renaming or
    ''' retyping a property changes the request the service sees.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.simply-postcode-lookup.com/")>  _
    Public Class PL_SearchPrimaRecord
        
        ''' <summary>
        ''' Backing fields keep whatever the caller set, with no trimming or validation. A field
        ''' left as Nothing is left out of the serialized request.
        ''' </summary>
        Private organistaionField As String
        
        Private buildingOrNumberField As String
        
        Private streetField As String
        
        Private townOrVillageField As String
        
        Private countyField As String
        
        Private pOBoxField As String
        
        Private postcodeField As String
        
        ''' <summary>
        ''' The element sent on the wire is named Organistaion, exactly as the property name is
        ''' written here.
        ''' </summary>
        Public Property Organistaion() As String
            Get
                Return Me.organistaionField
            End Get
            Set
                Me.organistaionField = value
            End Set
        End Property
        
        Public Property BuildingOrNumber() As String
            Get
                Return Me.buildingOrNumberField
            End Get
            Set
                Me.buildingOrNumberField = value
            End Set
        End Property
        
        Public Property Street() As String
            Get
                Return Me.streetField
            End Get
            Set
                Me.streetField = value
            End Set
        End Property
        
        Public Property TownOrVillage() As String
            Get
                Return Me.townOrVillageField
            End Get
            Set
                Me.townOrVillageField = value
            End Set
        End Property
        
        Public Property County() As String
            Get
                Return Me.countyField
            End Get
            Set
                Me.countyField = value
            End Set
        End Property
        
        Public Property POBox() As String
            Get
                Return Me.pOBoxField
            End Get
            Set
                Me.pOBoxField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The postcode is sent exactly as set, with no formatting or case change applied in this
        ''' class.
        ''' </summary>
        Public Property Postcode() As String
            Get
                Return Me.postcodeField
            End Get
            Set
                Me.postcodeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Single address record returned by GetAddressRecord, SearchForThoroughfareAddress and
    ''' SearchForPostZonData. Apart from the success flag and the two Object-typed credit fields,
    ''' every element is a String, so coordinates, grid values and counts arrive as text for the
    ''' caller to parse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.simply-postcode-lookup.com/")>  _
    Public Class PL_AddressRecord
        
        ''' <summary>
        ''' A Boolean defaults to False, so if the reply omits this element the record reads as
        ''' failed. Check it, together with ErrorMessage, before using the address fields.
        ''' </summary>
        Private addressRecordGotWithoutErrorField As Boolean
        
        Private errorMessageField As String
        
        ''' <summary>
        ''' Declared as Object, unlike the String fields of the same name in
        ''' PL_AddressesDataReturnedRecord. XmlSerializer decides the runtime type when reading, so
        ''' callers should not assume a String.
        ''' </summary>
        Private creditsStatusTextField As Object
        
        Private buyMoreCreditsURLField As Object
        
        Private companyNameField As String
        
        Private line1Field As String
        
        Private line2Field As String
        
        Private line3Field As String
        
        Private townField As String
        
        Private countyStateField As String
        
        Private postZipCodeField As String
        
        Private countryField As String
        
        Private deliveryPointSuffixField As String
        
        Private noHouseHoldsField As String
        
        Private smallOrgField As String
        
        Private mailSortField As String
        
        Private spareField As String
        
        Private uDPRNField As String
        
        Private uniqueField As String
        
        ''' <summary>
        ''' The longitude and latitude property names start with a lower-case letter, and the
        ''' element names on the wire follow that case, because XML names are case-sensitive.
        ''' </summary>
        Private longitude_WGS84Field As String
        
        Private latitude_WGS84Field As String
        
        Private uK_os_referenceField As String
        
        Private uK_OS_grid_eastField As String
        
        Private uK_OS_grid_northField As String
        
        Private uK_NHS_codeField As String
        
        Private uK_NHS_regionField As String
        
        Private uK_countryField As String
        
        Private uK_IntroductionDateField As String
        
        Private uK_countyField As String
        
        Private uK_districtField As String
        
        Private uK_wardField As String
        
        Private uK_wardstatusField As String
        
        Private uK_gridstatusField As String
        
        ''' <summary>
        ''' Only the service fills this value; nothing in this class computes it.
        ''' </summary>
        Private geoDistanceToHomePostcodeField As String
        
        Public Property AddressRecordGotWithoutError() As Boolean
            Get
                Return Me.addressRecordGotWithoutErrorField
            End Get
            Set
                Me.addressRecordGotWithoutErrorField = value
            End Set
        End Property
        
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Holds whatever object the serializer produced for this element, so convert it explicitly
        ''' before showing it as text.
        ''' </summary>
        Public Property CreditsStatusText() As Object
            Get
                Return Me.creditsStatusTextField
            End Get
            Set
                Me.creditsStatusTextField = value
            End Set
        End Property
        
        Public Property BuyMoreCreditsURL() As Object
            Get
                Return Me.buyMoreCreditsURLField
            End Get
            Set
                Me.buyMoreCreditsURLField = value
            End Set
        End Property
        
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
            End Set
        End Property
        
        Public Property Line1() As String
            Get
                Return Me.line1Field
            End Get
            Set
                Me.line1Field = value
            End Set
        End Property
        
        Public Property Line2() As String
            Get
                Return Me.line2Field
            End Get
            Set
                Me.line2Field = value
            End Set
        End Property
        
        Public Property Line3() As String
            Get
                Return Me.line3Field
            End Get
            Set
                Me.line3Field = value
            End Set
        End Property
        
        Public Property Town() As String
            Get
                Return Me.townField
            End Get
            Set
                Me.townField = value
            End Set
        End Property
        
        Public Property CountyState() As String
            Get
                Return Me.countyStateField
            End Get
            Set
                Me.countyStateField = value
            End Set
        End Property
        
        Public Property PostZipCode() As String
            Get
                Return Me.postZipCodeField
            End Get
            Set
                Me.postZipCodeField = value
            End Set
        End Property
        
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        Public Property DeliveryPointSuffix() As String
            Get
                Return Me.deliveryPointSuffixField
            End Get
            Set
                Me.deliveryPointSuffixField = value
            End Set
        End Property
        
        Public Property NoHouseHolds() As String
            Get
                Return Me.noHouseHoldsField
            End Get
            Set
                Me.noHouseHoldsField = value
            End Set
        End Property
        
        Public Property SmallOrg() As String
            Get
                Return Me.smallOrgField
            End Get
            Set
                Me.smallOrgField = value
            End Set
        End Property
        
        Public Property MailSort() As String
            Get
                Return Me.mailSortField
            End Get
            Set
                Me.mailSortField = value
            End Set
        End Property
        
        Public Property Spare() As String
            Get
                Return Me.spareField
            End Get
            Set
                Me.spareField = value
            End Set
        End Property
        
        Public Property UDPRN() As String
            Get
                Return Me.uDPRNField
            End Get
            Set
                Me.uDPRNField = value
            End Set
        End Property
        
        Public Property Unique() As String
            Get
                Return Me.uniqueField
            End Get
            Set
                Me.uniqueField = value
            End Set
        End Property
        
        Public Property longitude_WGS84() As String
            Get
                Return Me.longitude_WGS84Field
            End Get
            Set
                Me.longitude_WGS84Field = value
            End Set
        End Property
        
        Public Property latitude_WGS84() As String
            Get
                Return Me.latitude_WGS84Field
            End Get
            Set
                Me.latitude_WGS84Field = value
            End Set
        End Property
        
        Public Property UK_os_reference() As String
            Get
                Return Me.uK_os_referenceField
            End Get
            Set
                Me.uK_os_referenceField = value
            End Set
        End Property
        
        Public Property UK_OS_grid_east() As String
            Get
                Return Me.uK_OS_grid_eastField
            End Get
            Set
                Me.uK_OS_grid_eastField = value
            End Set
        End Property
        
        Public Property UK_OS_grid_north() As String
            Get
                Return Me.uK_OS_grid_northField
            End Get
            Set
                Me.uK_OS_grid_northField = value
            End Set
        End Property
        
        Public Property UK_NHS_code() As String
            Get
                Return Me.uK_NHS_codeField
            End Get
            Set
                Me.uK_NHS_codeField = value
            End Set
        End Property
        
        Public Property UK_NHS_region() As String
            Get
                Return Me.uK_NHS_regionField
            End Get
            Set
                Me.uK_NHS_regionField = value
            End Set
        End Property
        
        Public Property UK_country() As String
            Get
                Return Me.uK_countryField
            End Get
            Set
                Me.uK_countryField = value
            End Set
        End Property
        
        Public Property UK_IntroductionDate() As String
            Get
                Return Me.uK_IntroductionDateField
            End Get
            Set
                Me.uK_IntroductionDateField = value
            End Set
        End Property
        
        Public Property UK_county() As String
            Get
                Return Me.uK_countyField
            End Get
            Set
                Me.uK_countyField = value
            End Set
        End Property
        
        Public Property UK_district() As String
            Get
                Return Me.uK_districtField
            End Get
            Set
                Me.uK_districtField = value
            End Set
        End Property
        
        Public Property UK_ward() As String
            Get
                Return Me.uK_wardField
            End Get
            Set
                Me.uK_wardField = value
            End Set
        End Property
        
        Public Property UK_wardstatus() As String
            Get
                Return Me.uK_wardstatusField
            End Get
            Set
                Me.uK_wardstatusField = value
            End Set
        End Property
        
        Public Property UK_gridstatus() As String
            Get
                Return Me.uK_gridstatusField
            End Get
            Set
                Me.uK_gridstatusField = value
            End Set
        End Property
        
        Public Property GeoDistanceToHomePostcode() As String
            Get
                Return Me.geoDistanceToHomePostcodeField
            End Get
            Set
                Me.geoDistanceToHomePostcodeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One entry of the Lines array in PL_AddressesDataReturnedRecord, pairing an identifier with a
    ''' display string. ID is a String, the same type as the AddressID argument that
    ''' GetAddressRecord takes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.simply-postcode-lookup.com/")>  _
    Public Class AddressLinesClass
        
        Private idField As String
        
        Private addressField As String
        
        ''' <summary>
        ''' The identifier is kept as text, so leading zeros or letters in it survive unchanged.
        ''' </summary>
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to SearchForAddress: a list of candidate address lines plus status and credit details.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.simply-postcode-lookup.com/")>  _
    Public Class PL_AddressesDataReturnedRecord
        
        ''' <summary>
        ''' Serialized as a Lines element that holds one AddressLinesClass element per entry. When
        ''' the reply has no Lines element the array stays Nothing, so loops should check it first.
        ''' </summary>
        Private linesField() As AddressLinesClass
        
        ''' <summary>
        ''' LineCount is a separate element supplied by the service, and nothing here keeps it equal
        ''' to Lines.Length, so index using the array's own length.
        ''' </summary>
        Private lineCountField As Long
        
        ''' <summary>
        ''' Defaults to False if the element is missing, so an absent flag reads the same as a
        ''' failed search.
        ''' </summary>
        Private searchPerformedWithoutErrorField As Boolean
        
        Private errorMessageField As String
        
        Private buyMoreCreditsURLField As String
        
        Private creditsStatusTextField As String
        
        ''' <summary>
        ''' A Long, so a missing element reads as 0, the same value as a reply that really reports
        ''' no credits left.
        ''' </summary>
        Private creditsLeftField As Long
        
        Public Property Lines() As AddressLinesClass()
            Get
                Return Me.linesField
            End Get
            Set
                Me.linesField = value
            End Set
        End Property
        
        Public Property LineCount() As Long
            Get
                Return Me.lineCountField
            End Get
            Set
                Me.lineCountField = value
            End Set
        End Property
        
        Public Property SearchPerformedWithoutError() As Boolean
            Get
                Return Me.searchPerformedWithoutErrorField
            End Get
            Set
                Me.searchPerformedWithoutErrorField = value
            End Set
        End Property
        
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property
        
        Public Property BuyMoreCreditsURL() As String
            Get
                Return Me.buyMoreCreditsURLField
            End Get
            Set
                Me.buyMoreCreditsURLField = value
            End Set
        End Property
        
        Public Property CreditsStatusText() As String
            Get
                Return Me.creditsStatusTextField
            End Get
            Set
                Me.creditsStatusTextField = value
            End Set
        End Property
        
        Public Property CreditsLeft() As Long
            Get
                Return Me.creditsLeftField
            End Get
            Set
                Me.creditsLeftField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of SearchForAddressAsync to SearchForAddressCompleted handlers. Error,
    ''' Cancelled and UserState come from the AsyncCompletedEventArgs base.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchForAddressCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results array from the base class, kept as given; only element zero is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so only code inside this assembly can create these event args; the
        ''' proxy's completion method does so.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As PL_AddressesDataReturnedRecord
            Get
                ' Throws before results is touched when the call failed or was cancelled: a
                ' TargetInvocationException wrapping Error, or an InvalidOperationException for a
                ' cancellation. Handlers should therefore test Error and Cancelled first.
                Me.RaiseExceptionIfNecessary
                ' On success, the first slot holds the deserialized reply, the same value the
                ' blocking SearchForAddress would return.
                Return CType(Me.results(0),PL_AddressesDataReturnedRecord)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of GetAddressRecordAsync to GetAddressRecordCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAddressRecordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array without copying it or checking its length.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As PL_AddressRecord
            Get
                ' Rethrows a stored error or a cancellation before the cast, so Result never
                ' returns a partial record.
                Me.RaiseExceptionIfNecessary
                ' The first slot is cast to PL_AddressRecord, matching the return type of the
                ' blocking GetAddressRecord.
                Return CType(Me.results(0),PL_AddressRecord)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the string reply of GetUrlforPrefuredMapAsync to its handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUrlforPrefuredMapCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Typed as String because this operation returns a bare string, not a record.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result on a failed or cancelled call throws instead of returning
                ' Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of SearchForThoroughfareAddressAsync to its handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchForThoroughfareAddressCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As PL_AddressRecord
            Get
                ' The same error and cancel check as the other event args, applied before the
                ' record is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),PL_AddressRecord)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of SearchForPostZonDataAsync to its handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchForPostZonDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As PL_AddressRecord
            Get
                ' The stored error or cancellation is rethrown here, so handlers that read Result
                ' without checking Error first must catch it.
                Me.RaiseExceptionIfNecessary
                ' Returns the single PL_AddressRecord from the first results slot, the same type
                ' that SearchForPostZonData returns.
                Return CType(Me.results(0),PL_AddressRecord)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SearchForAddressCompletedEventHandler(ByVal sender As Object, ByVal e As SearchForAddressCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetAddressRecordCompletedEventHandler(ByVal sender As Object, ByVal e As GetAddressRecordCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetUrlforPrefuredMapCompletedEventHandler(ByVal sender As Object, ByVal e As GetUrlforPrefuredMapCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SearchForThoroughfareAddressCompletedEventHandler(ByVal sender As Object, ByVal e As SearchForThoroughfareAddressCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SearchForPostZonDataCompletedEventHandler(ByVal sender As Object, ByVal e As SearchForPostZonDataCompletedEventArgs)
    
End Namespace
