Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NearestWebService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceNearestSoap", [Namespace]:="http://www.simply-postcode-lookup.com/nearest/")>  _
    Public Class WebServiceNearest
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One callback field per operation. Each is filled on that operation's first async call
        ''' and reused after that.
        ''' </summary>
        Private RemoveAllFromListOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Paired with OnUpdateCustomerTotalsOperationCompleted. Its event is the one whose
        ''' arguments carry no results, because that operation returns nothing and has no ByRef
        ''' parameters.
        ''' </summary>
        Private UpdateCustomerTotalsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemoveEntryFromListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListCountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the eighteen-argument AddOrUpdateEntry call. Like the other callback fields, it
        ''' stays Nothing until AddOrUpdateEntryAsync is first called, so a proxy used only
        ''' synchronously never creates it.
        ''' </summary>
        Private AddOrUpdateEntryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAllInListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListRecordWithTemplateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTemplateOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to SetTempate alone. SetTempateWithGoogleDetails has its own field below, so the
        ''' two template writers finish through separate handlers and raise separate events.
        ''' </summary>
        Private SetTempateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetEntryFromListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetTempateWithGoogleDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNearestToPostCodeTemplateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNearestToPostCodeTemplateAndMapOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the fourteen callback fields, one for each operation that has Async methods.
        ''' Adding an operation means adding a field here, plus an event, the synchronous method,
        ''' two Async overloads and an On...Completed handler, all using the same operation name
        ''' string.
        ''' </summary>
        Private GetNearestToPostCodeXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True when a caller made the credentials choice, or when the constructor found a
        ''' non-local address. The Url setter reads it to decide whether it may clear default
        ''' credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' VB requires the base constructor call to come first. It leaves
            ' useDefaultCredentialsSetExplicitly at False, so the Url assignment that follows runs
            ' through the shadowed setter with the flag still unset.
            MyBase.New
            ' The address comes from the application settings. An invalid value there makes the
            ' local-address check throw from this constructor.
            Me.Url = My.MySettings.Default.NearestImporter_NearestWebService_WebServiceNearest
            ' Worked case: a settings address with host localhost and port 8080 passes, because
            ' 8080 is at least 1024, so default credentials are switched on. The same host with no
            ' port takes the scheme default, which is 80 for http. That is below 1024, so the
            ' address goes to the Else branch as if it were remote.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' This must come after the assignment above. The shadowed UseDefaultCredentials
                ' setter marks the choice as explicit, and resetting the flag to false here
                ' records that this constructor made the choice. That way a later Url change to a
                ' non-local address can still turn the credentials off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local address leaves the credentials at the base default and marks the
                ' choice as made, so later Url changes never alter them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that changing the address can also undo the default
        ''' credentials the constructor switched on for a local address.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The base property holds the only copy of the address, with no separate field
                ' kept here. That is why the setter can read the outgoing address from MyBase.Url.
                Return MyBase.Url
            End Get
            Set
                ' The test reads MyBase.Url, which is the address being replaced, so it must run
                ' before the assignment below. If it ran after, it would compare the new address
                ' with itself and never clear the credentials. Default credentials are dropped
                ' only when all three conditions hold: the old address was local, nobody set
                ' UseDefaultCredentials after construction, and the new address is not local.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property rather than Me.UseDefaultCredentials, because the
                    ' shadowed setter would turn the flag True. Worked case: the proxy is built
                    ' with a localhost address on port 8080 and then given a remote host. The old
                    ' address is local, the flag is False and the new one is not local, so the
                    ' credentials are cleared here.
                    MyBase.UseDefaultCredentials = false
                End If
                ' AndAlso stops at the first False test, so the new value is parsed only when the
                ' old address is local and the flag is False. In every other case a malformed
                ' value is stored here without being parsed. When the new value is parsed and
                ' turns out malformed, the Uri exception leaves the old address in place.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose the credentials.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' This can read False even though the constructor set True and no caller has
                ' assigned it, because the Url setter may have cleared it directly on the base.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Assigning the value the property already holds still counts. The flag turns True
                ' even when the credentials do not change, and from then on the Url setter never
                ' clears them.
                MyBase.UseDefaultCredentials = value
                ' Once a caller sets this property, later Url changes never touch the credentials,
                ' whatever addresses are swapped in.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RemoveAllFromListCompleted As RemoveAllFromListCompletedEventHandler
        
        '''<remarks/>
        Public Event UpdateCustomerTotalsCompleted As UpdateCustomerTotalsCompletedEventHandler
        
        '''<remarks/>
        Public Event RemoveEntryFromListCompleted As RemoveEntryFromListCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListCountCompleted As GetListCountCompletedEventHandler
        
        '''<remarks/>
        Public Event AddOrUpdateEntryCompleted As AddOrUpdateEntryCompletedEventHandler
        
        '''<remarks/>
        Public Event GetAllInListCompleted As GetAllInListCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListRecordWithTemplateCompleted As GetListRecordWithTemplateCompletedEventHandler
        
        '''<remarks/>
        Public Event GetTemplateCompleted As GetTemplateCompletedEventHandler
        
        '''<remarks/>
        Public Event SetTempateCompleted As SetTempateCompletedEventHandler
        
        '''<remarks/>
        Public Event GetEntryFromListCompleted As GetEntryFromListCompletedEventHandler
        
        '''<remarks/>
        Public Event SetTempateWithGoogleDetailsCompleted As SetTempateWithGoogleDetailsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetNearestToPostCodeTemplateCompleted As GetNearestToPostCodeTemplateCompletedEventHandler
        
        '''<remarks/>
        Public Event GetNearestToPostCodeTemplateAndMapCompleted As GetNearestToPostCodeTemplateAndMapCompletedEventHandler
        
        '''<remarks/>
        Public Event GetNearestToPostCodeXMLCompleted As GetNearestToPostCodeXMLCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/RemoveAllFromList", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveAllFromList(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String) As Boolean
            ' Invoke finds the operation by the name of this proxy method, so the string must
            ' equal the method name. The parameter names become element names in the wrapped
            ' literal message, so renaming either one breaks the call. results(0) holds the return
            ' value and the ByRef parameters follow in signature order, which puts ErrorDesc at
            ' results(1). Whatever is passed in ErrorDesc is sent too, then replaced by the reply.
            Dim results() As Object = Me.Invoke("RemoveAllFromList", New Object() {LicenseID, ListID, Password, ErrorDesc})
            ' If results(1) is Nothing, CType gives Nothing for a String, so ErrorDesc ends up
            ' Nothing rather than keeping the text the caller passed. It is assigned before the
            ' Boolean is converted, so it is already updated even if that conversion throws.
            ErrorDesc = CType(results(1),String)
            ' If results(0) were Nothing, CType would give False rather than throw, so a missing
            ' value reads as failure.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RemoveAllFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String)
            ' Forwards with userState Nothing. Every call made through this shorter overload
            ' shares that key, so their completed events cannot be told apart by UserState, and
            ' CancelAsync cannot single one of them out.
            Me.RemoveAllFromListAsync(LicenseID, ListID, Password, ErrorDesc, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RemoveAllFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal userState As Object)
            ' The callback delegate is created on the first async call of this operation and kept,
            ' so every later call reuses the same instance.
            If (Me.RemoveAllFromListOperationCompleted Is Nothing) Then
                ' The delegate is bound to this instance, so a completion runs this proxy's own
                ' handler. Its type is SendOrPostCallback because the base class delivers the
                ' completion through the synchronization context captured when the call began.
                ' Handlers can therefore run on the starting thread when that thread has such a
                ' context.
                Me.RemoveAllFromListOperationCompleted = AddressOf Me.OnRemoveAllFromListOperationCompleted
            End If
            ' ErrorDesc is ByVal here, so the reply's text comes back only through the completed
            ' event's Results. userState is the key CancelAsync matches against, so calls pending
            ' at the same time should not share one.
            Me.InvokeAsync("RemoveAllFromList", New Object() {LicenseID, ListID, Password, ErrorDesc}, Me.RemoveAllFromListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each finished async call of this operation, whether it succeeded, failed
        ''' or was cancelled. The three outcomes differ only in the Error and Cancelled values
        ''' passed on.
        ''' </summary>
        Private Sub OnRemoveAllFromListOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the outcome is dropped, including any error. Callers that
            ' need the result must subscribe before starting the call.
            If (Not (Me.RemoveAllFromListCompletedEvent) Is Nothing) Then
                ' arg is the InvokeCompletedEventArgs the base class passes to the callback given
                ' to InvokeAsync. Its Results array holds the return value and output parameters
                ' in the same order as the synchronous method.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Results array itself is handed on, so its layout matches RemoveAllFromList:
                ' the Boolean at 0 and ErrorDesc at 1. Error and Cancelled travel with it, so a
                ' handler can tell a failed or cancelled call from a False reply.
                RaiseEvent RemoveAllFromListCompleted(Me, New RemoveAllFromListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/UpdateCustomerTotals", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateCustomerTotals(ByVal COID As Long, ByVal Password As String)
            ' The operation returns nothing, so the Invoke result is discarded and a failure
            ' surfaces only as an exception.
            Me.Invoke("UpdateCustomerTotals", New Object() {COID, Password})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateCustomerTotalsAsync(ByVal COID As Long, ByVal Password As String)
            ' The same userState-Nothing forwarding as the other short overloads. With no results
            ' to return, the completed event's Error is the only way an async caller learns of a
            ' failure.
            Me.UpdateCustomerTotalsAsync(COID, Password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateCustomerTotalsAsync(ByVal COID As Long, ByVal Password As String, ByVal userState As Object)
            If (Me.UpdateCustomerTotalsOperationCompleted Is Nothing) Then
                Me.UpdateCustomerTotalsOperationCompleted = AddressOf Me.OnUpdateCustomerTotalsOperationCompleted
            End If
            ' COID and Password are the only values sent. The method returns without waiting for
            ' the reply, so the server's work may still be in progress when the caller moves on.
            Me.InvokeAsync("UpdateCustomerTotals", New Object() {COID, Password}, Me.UpdateCustomerTotalsOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateCustomerTotalsOperationCompleted(ByVal arg As Object)
            ' UpdateCustomerTotalsCompletedEvent is the backing field VB creates for the event,
            ' named by adding Event to the event name. Testing it for Nothing skips building event
            ' arguments when no handler is attached.
            If (Not (Me.UpdateCustomerTotalsCompletedEvent) Is Nothing) Then
                ' The cast is unconditional. An arg of any other type would raise
                ' InvalidCastException inside the completion callback rather than in the caller's
                ' code.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' There are no results to expose, so the plain AsyncCompletedEventArgs is used
                ' instead of an operation-specific type.
                RaiseEvent UpdateCustomerTotalsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/RemoveEntryFromList", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveEntryFromList(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal YourID As Long) As Boolean
            ' YourID comes after ErrorDesc in the message, so the array must keep that order even
            ' though only ErrorDesc is read back.
            Dim results() As Object = Me.Invoke("RemoveEntryFromList", New Object() {LicenseID, ListID, Password, ErrorDesc, YourID})
            ' ErrorDesc is the fourth argument, but the reply numbers only the return value and
            ' the ByRef parameters, so ErrorDesc still sits at results(1). YourID, sent last, is
            ' ByVal and has no slot in the reply.
            ErrorDesc = CType(results(1),String)
            ' Converted after ErrorDesc is written, so a caller who gets False and then reads
            ' ErrorDesc sees the reply's text, not its own input.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RemoveEntryFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long)
            ' Short overload with userState Nothing. YourID keeps its place just before userState,
            ' so the longer overload receives the values in the same order as the synchronous
            ' call.
            Me.RemoveEntryFromListAsync(LicenseID, ListID, Password, ErrorDesc, YourID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RemoveEntryFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long, ByVal userState As Object)
            If (Me.RemoveEntryFromListOperationCompleted Is Nothing) Then
                Me.RemoveEntryFromListOperationCompleted = AddressOf Me.OnRemoveEntryFromListOperationCompleted
            End If
            ' The five values keep the synchronous order, with YourID last. If this array and the
            ' one in RemoveEntryFromList drifted apart, the sync and async calls would send
            ' different elements for the same argument.
            Me.InvokeAsync("RemoveEntryFromList", New Object() {LicenseID, ListID, Password, ErrorDesc, YourID}, Me.RemoveEntryFromListOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveEntryFromListOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveEntryFromListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results carries the same two entries as the synchronous reply, the Boolean at 0
                ' and ErrorDesc at 1, for RemoveEntryFromListCompletedEventArgs to expose.
                RaiseEvent RemoveEntryFromListCompleted(Me, New RemoveEntryFromListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetListCount", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetListCount(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef YourCurrentLimit As Long) As Long
            ' YourCurrentLimit is ByRef so the reply can fill it, but the value passed in is also
            ' sent.
            Dim results() As Object = Me.Invoke("GetListCount", New Object() {LicenseID, ListID, Password, ErrorDesc, YourCurrentLimit})
            ' ErrorDesc is written first, then the limit, and only then is the count returned. If
            ' converting results(2) throws, ErrorDesc has already been overwritten while
            ' YourCurrentLimit still holds the caller's value.
            ErrorDesc = CType(results(1),String)
            ' results(0) is the entry count and results(2) the limit, both read as Long.
            YourCurrentLimit = CType(results(2),Long)
            ' CType turns a Nothing into 0 for a Long, so a missing value here cannot be told
            ' apart from a reported count of zero.
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListCountAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourCurrentLimit As Long)
            ' YourCurrentLimit is forwarded by value, so whatever the caller passes is sent but
            ' never updated. The limit from the reply has to be read from the completed event.
            Me.GetListCountAsync(LicenseID, ListID, Password, ErrorDesc, YourCurrentLimit, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListCountAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourCurrentLimit As Long, ByVal userState As Object)
            If (Me.GetListCountOperationCompleted Is Nothing) Then
                Me.GetListCountOperationCompleted = AddressOf Me.OnGetListCountOperationCompleted
            End If
            ' The five values go in synchronous order. The event's Results will hold the count,
            ' ErrorDesc and the limit at 0, 1 and 2.
            Me.InvokeAsync("GetListCount", New Object() {LicenseID, ListID, Password, ErrorDesc, YourCurrentLimit}, Me.GetListCountOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListCountCompleted(Me, New GetListCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/AddOrUpdateEntry", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddOrUpdateEntry(ByVal LicenseID As Long, ByVal DataKey As String, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal Postcode As String, ByVal YourID As Long, ByVal YourData1 As String, ByVal YourData2 As String, ByVal YourData3 As String, ByVal YourData4 As String, ByVal YourData5 As String, ByVal YourData6 As String, ByVal YourData7 As String, ByVal YourData8 As String, ByVal Type As String, ByVal Area As String) As Boolean
            ' The array must list all eighteen arguments in signature order. Swapping two strings,
            ' such as YourData3 and YourData4, still compiles but sends the data under the wrong
            ' element. Apart from the Boolean, only ErrorDesc is returned.
            Dim results() As Object = Me.Invoke("AddOrUpdateEntry", New Object() {LicenseID, DataKey, ListID, Password, ErrorDesc, MachineID, Postcode, YourID, YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8, Type, Area})
            ' ErrorDesc is the fifth argument here, after LicenseID, DataKey, ListID and Password,
            ' yet it comes back at results(1), because the reply numbers only the return value and
            ' the ByRef parameters.
            ErrorDesc = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AddOrUpdateEntryAsync(ByVal LicenseID As Long, ByVal DataKey As String, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal Postcode As String, ByVal YourID As Long, ByVal YourData1 As String, ByVal YourData2 As String, ByVal YourData3 As String, ByVal YourData4 As String, ByVal YourData5 As String, ByVal YourData6 As String, ByVal YourData7 As String, ByVal YourData8 As String, ByVal Type As String, ByVal Area As String)
            ' Forwards all eighteen values and adds Nothing as userState. Any change to
            ' AddOrUpdateEntry's parameters has to be made here, in the longer overload and in the
            ' synchronous method together.
            Me.AddOrUpdateEntryAsync(LicenseID, DataKey, ListID, Password, ErrorDesc, MachineID, Postcode, YourID, YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8, Type, Area, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AddOrUpdateEntryAsync(ByVal LicenseID As Long, ByVal DataKey As String, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal Postcode As String, ByVal YourID As Long, ByVal YourData1 As String, ByVal YourData2 As String, ByVal YourData3 As String, ByVal YourData4 As String, ByVal YourData5 As String, ByVal YourData6 As String, ByVal YourData7 As String, ByVal YourData8 As String, ByVal Type As String, ByVal Area As String, ByVal userState As Object)
            If (Me.AddOrUpdateEntryOperationCompleted Is Nothing) Then
                Me.AddOrUpdateEntryOperationCompleted = AddressOf Me.OnAddOrUpdateEntryOperationCompleted
            End If
            ' However many values are sent, the Results array the event later receives holds just
            ' two entries, the Boolean and ErrorDesc.
            Me.InvokeAsync("AddOrUpdateEntry", New Object() {LicenseID, DataKey, ListID, Password, ErrorDesc, MachineID, Postcode, YourID, YourData1, YourData2, YourData3, YourData4, YourData5, YourData6, YourData7, YourData8, Type, Area}, Me.AddOrUpdateEntryOperationCompleted, userState)
        End Sub
        
        Private Sub OnAddOrUpdateEntryOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddOrUpdateEntryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddOrUpdateEntryCompleted(Me, New AddOrUpdateEntryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetAllInList", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAllInList(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef ExtraParameters As String) As String
            ' ExtraParameters travels both ways: the caller's value is sent, and the reply's value
            ' replaces it as results(2).
            Dim results() As Object = Me.Invoke("GetAllInList", New Object() {LicenseID, ListID, Password, ErrorDesc, ExtraParameters})
            ' ErrorDesc and ExtraParameters are the fourth and fifth arguments but the first and
            ' second outputs, so they land at results(1) and results(2).
            ErrorDesc = CType(results(1),String)
            ExtraParameters = CType(results(2),String)
            ' The main reply is a single String. If results(0) is Nothing, CType yields Nothing
            ' rather than an empty string, so callers should test for both.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetAllInListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal ExtraParameters As String)
            ' Both ByRef values of the synchronous call are ByVal here. Their reply values appear
            ' only in the completed event's Results, at 1 and 2.
            Me.GetAllInListAsync(LicenseID, ListID, Password, ErrorDesc, ExtraParameters, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetAllInListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal ExtraParameters As String, ByVal userState As Object)
            ' The Is Nothing test makes the delegate a one-time allocation per proxy. Without it
            ' each call would still work but would build a new delegate.
            If (Me.GetAllInListOperationCompleted Is Nothing) Then
                Me.GetAllInListOperationCompleted = AddressOf Me.OnGetAllInListOperationCompleted
            End If
            Me.InvokeAsync("GetAllInList", New Object() {LicenseID, ListID, Password, ErrorDesc, ExtraParameters}, Me.GetAllInListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAllInListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAllInListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAllInListCompleted(Me, New GetAllInListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetListRecordWithTemplate", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetListRecordWithTemplate(ByVal LicenseID As Long, ByVal ListID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef YourID As Long) As String
            ' YourID is sent and then overwritten with the identifier from the reply at
            ' results(2).
            Dim results() As Object = Me.Invoke("GetListRecordWithTemplate", New Object() {LicenseID, ListID, TemplateID, Password, ErrorDesc, YourID})
            ' TemplateID is the third argument, which puts Password, ErrorDesc and YourID one
            ' place later than in GetEntryFromList. ErrorDesc and YourID still come back at 1 and
            ' 2.
            ErrorDesc = CType(results(1),String)
            YourID = CType(results(2),Long)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListRecordWithTemplateAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long)
            Me.GetListRecordWithTemplateAsync(LicenseID, ListID, TemplateID, Password, ErrorDesc, YourID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListRecordWithTemplateAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long, ByVal userState As Object)
            If (Me.GetListRecordWithTemplateOperationCompleted Is Nothing) Then
                Me.GetListRecordWithTemplateOperationCompleted = AddressOf Me.OnGetListRecordWithTemplateOperationCompleted
            End If
            ' The six values go in synchronous order. In the completed event, index 2 carries the
            ' reply's YourID, the value the synchronous method would have written back into its
            ' ByRef argument.
            Me.InvokeAsync("GetListRecordWithTemplate", New Object() {LicenseID, ListID, TemplateID, Password, ErrorDesc, YourID}, Me.GetListRecordWithTemplateOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListRecordWithTemplateOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListRecordWithTemplateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListRecordWithTemplateCompleted(Me, New GetListRecordWithTemplateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetTemplate", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTemplate(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef HeaderTemplate As String, ByRef DetailsTemplate As String, ByRef FooterTemplate As String, ByRef NextPageURL As String, ByRef MapIconsLocation As String, ByRef ShowTargetPin As Integer, ByRef ShowShadowOnPins As Integer, ByRef UseNumberedPins As Integer, ByRef UseTypeFilterPins As Integer, ByRef MapTargetPin_Details As String, ByRef Target_PinIcon_Details As String, ByRef Included_PinIcon_Details As String, ByRef FilteredOut_PinIcon_Details As String, ByRef MapTabTemplate1 As String, ByRef MapTabTemplate2 As String, ByRef MapTabTemplate3 As String, ByRef MapTabTemplate4 As String, ByRef ExtraFlags As String) As Boolean
            ' Nineteen ByRef values follow the Boolean in the reply, from ErrorDesc at index 1 to
            ' ExtraFlags at index 19. Inserting a parameter shifts every later index below.
            Dim results() As Object = Me.Invoke("GetTemplate", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags})
            ' A rule that holds for every line below: an argument at zero-based position p in the
            ' sent array comes back at p minus 2. The three leading inputs, LicenseID, TemplateID
            ' and Password, have no output slot, and index 0 is the return value. ErrorDesc at
            ' position 3 lands at 1, and ExtraFlags at position 21 lands at 19.
            ErrorDesc = CType(results(1),String)
            ' HeaderTemplate, DetailsTemplate and FooterTemplate sit at positions 4 to 6 in the
            ' sent array and at 2 to 4 in the reply. Their incoming values are sent too, so a read
            ' call still carries whatever the caller's variables held beforehand.
            HeaderTemplate = CType(results(2),String)
            DetailsTemplate = CType(results(3),String)
            FooterTemplate = CType(results(4),String)
            ' NextPageURL and MapIconsLocation, at 5 and 6, finish the first block of strings
            ' before the Integer flags begin at 7.
            NextPageURL = CType(results(5),String)
            MapIconsLocation = CType(results(6),String)
            ' The four pin flags come back as Integer, but SetTempateWithGoogleDetails takes them
            ' as Boolean, so a read-then-write round trip has to convert them.
            ShowTargetPin = CType(results(7),Integer)
            ' Each flag is converted with CType to Integer. A reply value that cannot be converted
            ' throws here, after ErrorDesc, the three templates, NextPageURL, MapIconsLocation and
            ' ShowTargetPin have already been overwritten.
            ShowShadowOnPins = CType(results(8),Integer)
            UseNumberedPins = CType(results(9),Integer)
            ' Index 10 closes the Integer block. On a round trip into SetTempateWithGoogleDetails,
            ' VB's Boolean conversion turns 0 into False and any other value, such as 1 or -1,
            ' into True.
            UseTypeFilterPins = CType(results(10),Integer)
            ' From index 11 the outputs are strings again: four pin detail values, followed by the
            ' four map tab templates at 15 to 18.
            MapTargetPin_Details = CType(results(11),String)
            Target_PinIcon_Details = CType(results(12),String)
            Included_PinIcon_Details = CType(results(13),String)
            FilteredOut_PinIcon_Details = CType(results(14),String)
            MapTabTemplate1 = CType(results(15),String)
            MapTabTemplate2 = CType(results(16),String)
            MapTabTemplate3 = CType(results(17),String)
            MapTabTemplate4 = CType(results(18),String)
            ' ExtraFlags is the last output. A reply array with fewer than twenty entries fails at
            ' this line with an index exception, after every earlier ByRef value has been
            ' replaced.
            ExtraFlags = CType(results(19),String)
            ' The Boolean is read last, after all nineteen outputs have been assigned, so the
            ' ByRef values are overwritten whether the result is True or False.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetTemplateAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Integer, ByVal ShowShadowOnPins As Integer, ByVal UseNumberedPins As Integer, ByVal UseTypeFilterPins As Integer, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String)
            ' Forwards all twenty-two values plus Nothing as userState. Every one of them is
            ' ByVal, so this form only starts the read, and the nineteen values come back through
            ' the completed event rather than through these arguments.
            Me.GetTemplateAsync(LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetTemplateAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Integer, ByVal ShowShadowOnPins As Integer, ByVal UseNumberedPins As Integer, ByVal UseTypeFilterPins As Integer, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String, ByVal userState As Object)
            If (Me.GetTemplateOperationCompleted Is Nothing) Then
                Me.GetTemplateOperationCompleted = AddressOf Me.OnGetTemplateOperationCompleted
            End If
            ' The event's Results array is laid out as GetTemplate reads it, so the p minus 2 rule
            ' holds there as well.
            Me.InvokeAsync("GetTemplate", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags}, Me.GetTemplateOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetTemplateOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTemplateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTemplateCompleted(Me, New GetTemplateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/SetTempate", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetTempate(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String) As Boolean
            ' This sets only the header, details and footer templates and the next page address.
            ' The map fields are written only through SetTempateWithGoogleDetails.
            Dim results() As Object = Me.Invoke("SetTempate", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL})
            ' Four inputs follow ErrorDesc, and none of them comes back, so ErrorDesc at index 1
            ' is the only output besides the Boolean.
            ErrorDesc = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SetTempateAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String)
            ' Forwards with userState Nothing. SetTempateAsync and
            ' SetTempateWithGoogleDetailsAsync finish through different events, so a handler on
            ' one does not hear the other.
            Me.SetTempateAsync(LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SetTempateAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal userState As Object)
            If (Me.SetTempateOperationCompleted Is Nothing) Then
                Me.SetTempateOperationCompleted = AddressOf Me.OnSetTempateOperationCompleted
            End If
            ' The eight values follow SetTempate's order, with ErrorDesc fourth and NextPageURL
            ' last.
            Me.InvokeAsync("SetTempate", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL}, Me.SetTempateOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetTempateOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetTempateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetTempateCompleted(Me, New SetTempateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetEntryFromList", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEntryFromList(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByRef YourID As Long) As String
            ' As with the templated record call, YourID is both sent and replaced by the reply's
            ' value.
            Dim results() As Object = Me.Invoke("GetEntryFromList", New Object() {LicenseID, ListID, Password, ErrorDesc, YourID})
            ' The outputs match those of GetListRecordWithTemplate, but with no TemplateID among
            ' the arguments, so this five-value array cannot be reused for that call.
            ErrorDesc = CType(results(1),String)
            ' CType turns Nothing into 0 for a Long, so a reply without an identifier sets YourID
            ' to 0 rather than leaving the value that was sent.
            YourID = CType(results(2),Long)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetEntryFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long)
            ' YourID passes ByVal here, so the identifier from the reply has to be taken from the
            ' event's Results at index 2.
            Me.GetEntryFromListAsync(LicenseID, ListID, Password, ErrorDesc, YourID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetEntryFromListAsync(ByVal LicenseID As Long, ByVal ListID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal YourID As Long, ByVal userState As Object)
            If (Me.GetEntryFromListOperationCompleted Is Nothing) Then
                Me.GetEntryFromListOperationCompleted = AddressOf Me.OnGetEntryFromListOperationCompleted
            End If
            Me.InvokeAsync("GetEntryFromList", New Object() {LicenseID, ListID, Password, ErrorDesc, YourID}, Me.GetEntryFromListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetEntryFromListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetEntryFromListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetEntryFromListCompleted(Me, New GetEntryFromListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/SetTempateWithGoogleDetails", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetTempateWithGoogleDetails(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByRef ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Boolean, ByVal ShowShadowOnPins As Boolean, ByVal UseNumberedPins As Boolean, ByVal UseTypeFilterPins As Boolean, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String) As Boolean
            ' Every value here is an input except ErrorDesc, and the pin flags go out as Boolean.
            Dim results() As Object = Me.Invoke("SetTempateWithGoogleDetails", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags})
            ' Twenty-two values go out, the same count GetTemplate sends, but the reply holds only
            ' the Boolean and ErrorDesc.
            ErrorDesc = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SetTempateWithGoogleDetailsAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Boolean, ByVal ShowShadowOnPins As Boolean, ByVal UseNumberedPins As Boolean, ByVal UseTypeFilterPins As Boolean, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String)
            ' The four flags stay Boolean in this overload too. Passing the Integer flags read
            ' from GetTemplate needs an explicit CBool under Option Strict On.
            Me.SetTempateWithGoogleDetailsAsync(LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SetTempateWithGoogleDetailsAsync(ByVal LicenseID As Long, ByVal TemplateID As Long, ByVal Password As String, ByVal ErrorDesc As String, ByVal HeaderTemplate As String, ByVal DetailsTemplate As String, ByVal FooterTemplate As String, ByVal NextPageURL As String, ByVal MapIconsLocation As String, ByVal ShowTargetPin As Boolean, ByVal ShowShadowOnPins As Boolean, ByVal UseNumberedPins As Boolean, ByVal UseTypeFilterPins As Boolean, ByVal MapTargetPin_Details As String, ByVal Target_PinIcon_Details As String, ByVal Included_PinIcon_Details As String, ByVal FilteredOut_PinIcon_Details As String, ByVal MapTabTemplate1 As String, ByVal MapTabTemplate2 As String, ByVal MapTabTemplate3 As String, ByVal MapTabTemplate4 As String, ByVal ExtraFlags As String, ByVal userState As Object)
            If (Me.SetTempateWithGoogleDetailsOperationCompleted Is Nothing) Then
                Me.SetTempateWithGoogleDetailsOperationCompleted = AddressOf Me.OnSetTempateWithGoogleDetailsOperationCompleted
            End If
            ' This array must keep the same order as the one in SetTempateWithGoogleDetails.
            ' Otherwise a value would be sent under another parameter's element, for example a
            ' template string under a pin element.
            Me.InvokeAsync("SetTempateWithGoogleDetails", New Object() {LicenseID, TemplateID, Password, ErrorDesc, HeaderTemplate, DetailsTemplate, FooterTemplate, NextPageURL, MapIconsLocation, ShowTargetPin, ShowShadowOnPins, UseNumberedPins, UseTypeFilterPins, MapTargetPin_Details, Target_PinIcon_Details, Included_PinIcon_Details, FilteredOut_PinIcon_Details, MapTabTemplate1, MapTabTemplate2, MapTabTemplate3, MapTabTemplate4, ExtraFlags}, Me.SetTempateWithGoogleDetailsOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetTempateWithGoogleDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetTempateWithGoogleDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetTempateWithGoogleDetailsCompleted(Me, New SetTempateWithGoogleDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetNearestToPostCodeTemplate", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNearestToPostCodeTemplate(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String) As String
            ' TemplateID and ListID are Integer here but Long in the list and template operations,
            ' so an identifier above Integer.MaxValue cannot be passed to this search.
            ' ReturnedNumberOfRecords comes back as Integer at results(2).
            Dim results() As Object = Me.Invoke("GetNearestToPostCodeTemplate", New Object() {LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter})
            ' ErrorDesc is the sixth argument, after DataKey, yet it comes back at results(1).
            ' ReturnedNumberOfRecords, the twelfth argument, comes back at 2.
            ErrorDesc = CType(results(1),String)
            ' Read as Integer to match the parameter. A Nothing in the reply converts to 0, the
            ' same as a reported count of zero.
            ReturnedNumberOfRecords = CType(results(2),Integer)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeTemplateAsync(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String)
            ' Forwards with userState Nothing. PageSize and PageNumber get no range check in this
            ' class, so values such as 0 or negative numbers reach the service unchanged.
            Me.GetNearestToPostCodeTemplateAsync(LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeTemplateAsync(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String, ByVal userState As Object)
            If (Me.GetNearestToPostCodeTemplateOperationCompleted Is Nothing) Then
                Me.GetNearestToPostCodeTemplateOperationCompleted = AddressOf Me.OnGetNearestToPostCodeTemplateOperationCompleted
            End If
            ' ReturnedNumberOfRecords is sent as given, and the actual count arrives only in the
            ' event's Results.
            Me.InvokeAsync("GetNearestToPostCodeTemplate", New Object() {LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter}, Me.GetNearestToPostCodeTemplateOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNearestToPostCodeTemplateOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNearestToPostCodeTemplateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNearestToPostCodeTemplateCompleted(Me, New GetNearestToPostCodeTemplateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetNearestToPostCodeTemplateAndMap", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNearestToPostCodeTemplateAndMap(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal MaximumPinNumber As Integer, ByRef ReturnedNumberOfRecords As Long, ByVal TypeFilter As String, ByVal YourGoogleMapKey As String, ByVal ZoomLevel As Integer, ByVal ShowControls As Boolean, ByVal ShowOverViewWindow As Boolean, ByVal ShowTypeControls As Boolean, ByVal ExtraFlags As String, ByRef GoogleMapCode As String) As String
            ' GoogleMapCode is ByRef to receive the map code, but its incoming value is sent as
            ' well. The outputs are ErrorDesc, ReturnedNumberOfRecords and GoogleMapCode, in that
            ' order.
            Dim results() As Object = Me.Invoke("GetNearestToPostCodeTemplateAndMap", New Object() {LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, MaximumPinNumber, ReturnedNumberOfRecords, TypeFilter, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, ExtraFlags, GoogleMapCode})
            ' MaximumPinNumber, ZoomLevel and the three Boolean display switches are inputs only
            ' and have no slots in the reply.
            ErrorDesc = CType(results(1),String)
            ' Unlike the other two searches, this one returns the record count as Long. The map
            ' code follows it at results(3).
            ReturnedNumberOfRecords = CType(results(2),Long)
            ' Read after the count. If the count conversion above throws, GoogleMapCode keeps the
            ' value the caller passed, while ErrorDesc has already changed.
            GoogleMapCode = CType(results(3),String)
            ' The search result and the map code come back separately, the first as the return
            ' value and the second through GoogleMapCode.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeTemplateAndMapAsync(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal MaximumPinNumber As Integer, ByVal ReturnedNumberOfRecords As Long, ByVal TypeFilter As String, ByVal YourGoogleMapKey As String, ByVal ZoomLevel As Integer, ByVal ShowControls As Boolean, ByVal ShowOverViewWindow As Boolean, ByVal ShowTypeControls As Boolean, ByVal ExtraFlags As String, ByVal GoogleMapCode As String)
            ' ReturnedNumberOfRecords is Long in this overload to match the synchronous method,
            ' whereas the other two searches use Integer.
            Me.GetNearestToPostCodeTemplateAndMapAsync(LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, MaximumPinNumber, ReturnedNumberOfRecords, TypeFilter, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, ExtraFlags, GoogleMapCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeTemplateAndMapAsync(ByVal LicenseID As Long, ByVal TemplateID As Integer, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal MaximumPinNumber As Integer, ByVal ReturnedNumberOfRecords As Long, ByVal TypeFilter As String, ByVal YourGoogleMapKey As String, ByVal ZoomLevel As Integer, ByVal ShowControls As Boolean, ByVal ShowOverViewWindow As Boolean, ByVal ShowTypeControls As Boolean, ByVal ExtraFlags As String, ByVal GoogleMapCode As String, ByVal userState As Object)
            If (Me.GetNearestToPostCodeTemplateAndMapOperationCompleted Is Nothing) Then
                Me.GetNearestToPostCodeTemplateAndMapOperationCompleted = AddressOf Me.OnGetNearestToPostCodeTemplateAndMapOperationCompleted
            End If
            ' The twenty-one values go in synchronous order. The event's Results carries the
            ' String, ErrorDesc, the Long count and the map code at 0 to 3.
            Me.InvokeAsync("GetNearestToPostCodeTemplateAndMap", New Object() {LicenseID, TemplateID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, MaximumPinNumber, ReturnedNumberOfRecords, TypeFilter, YourGoogleMapKey, ZoomLevel, ShowControls, ShowOverViewWindow, ShowTypeControls, ExtraFlags, GoogleMapCode}, Me.GetNearestToPostCodeTemplateAndMapOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNearestToPostCodeTemplateAndMapOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNearestToPostCodeTemplateAndMapCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNearestToPostCodeTemplateAndMapCompleted(Me, New GetNearestToPostCodeTemplateAndMapCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.simply-postcode-lookup.com/nearest/GetNearestToPostCodeXML", RequestNamespace:="http://www.simply-postcode-lookup.com/nearest/", ResponseNamespace:="http://www.simply-postcode-lookup.com/nearest/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNearestToPostCodeXML(ByVal LicenseID As Long, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByRef ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByRef ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String) As String
            ' This search takes no TemplateID, so ListID is the second argument and the array
            ' order must follow that.
            Dim results() As Object = Me.Invoke("GetNearestToPostCodeXML", New Object() {LicenseID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter})
            ' With no TemplateID, ErrorDesc moves up to the fifth argument but stays at
            ' results(1). ReturnedNumberOfRecords, the eleventh argument, is at 2.
            ErrorDesc = CType(results(1),String)
            ReturnedNumberOfRecords = CType(results(2),Integer)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeXMLAsync(ByVal LicenseID As Long, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String)
            ' The same shape as the templated search's short overload minus TemplateID, again with
            ' userState Nothing.
            Me.GetNearestToPostCodeXMLAsync(LicenseID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetNearestToPostCodeXMLAsync(ByVal LicenseID As Long, ByVal ListID As Integer, ByVal Password As String, ByVal DataKey As String, ByVal ErrorDesc As String, ByVal MachineID As String, ByVal TargetPostcode As String, ByVal WithinKM As Double, ByVal PageSize As Integer, ByVal PageNumber As Integer, ByVal ReturnedNumberOfRecords As Integer, ByVal ExtraFlags As String, ByVal TypeFilter As String, ByVal userState As Object)
            If (Me.GetNearestToPostCodeXMLOperationCompleted Is Nothing) Then
                Me.GetNearestToPostCodeXMLOperationCompleted = AddressOf Me.OnGetNearestToPostCodeXMLOperationCompleted
            End If
            Me.InvokeAsync("GetNearestToPostCodeXML", New Object() {LicenseID, ListID, Password, DataKey, ErrorDesc, MachineID, TargetPostcode, WithinKM, PageSize, PageNumber, ReturnedNumberOfRecords, ExtraFlags, TypeFilter}, Me.GetNearestToPostCodeXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNearestToPostCodeXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNearestToPostCodeXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNearestToPostCodeXMLCompleted(Me, New GetNearestToPostCodeXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels only the pending call that was started with the same userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address counts as local by host name and port alone. Both the
        ''' constructor and the Url setter rely on it, and it is the only place in this class where
        ''' an address is parsed.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and the empty string count as not local, so no Uri is built for them.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning False here means an unset address never turns default credentials on.
                ' In the Url setter, it also never counts as an old local address.
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException.
            ' A bad address therefore fails here, inside the constructor or the Url setter, before
            ' any call is made.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must pass. Host LOCALHOST on port 5000 gives True, because the host
            ' compare ignores case and 5000 is at least 1024. Host localhost on port 80 gives
            ' False. A numeric loopback address on port 8080 also gives False, since only the host
            ' text is compared, not where it resolves.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other absolute address falls through to False, including other names for the
            ' same machine.
            Return false
        End Function
    End Class
    
End Namespace
