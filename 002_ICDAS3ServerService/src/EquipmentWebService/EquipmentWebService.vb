Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EquipmentWebService
    
    ''' <summary>
    ''' The binding name in the last attribute must match the binding in the service's description.
    ''' DebuggerStepThrough makes the debugger step over these members, so set breakpoints in
    ''' calling code or in the completion handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="EquipmentWebServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class EquipmentWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' There is one lazily created callback per operation, and each stays Nothing until that
        ''' operation's first asynchronous call. The 25 fields match the 25 events below one to one,
        ''' so adding an operation means adding a field, an event, a pair of Async overloads and a
        ''' completion method together.
        ''' </summary>
        Private GetEquipmentDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like each callback field in this block, this one is assigned only inside its own Async
        ''' method and read only when that method passes it to InvokeAsync. Nothing sets it back to
        ''' Nothing, so once created it lasts as long as the client object.
        ''' </summary>
        Private GetAlarmLookUpCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetActivationKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetActivationKeyDeatilsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private WriteToXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field serves ServiceXML. That operation sends one DataSet and gets a separate
        ''' DataSet back, so its completion carries a DataSet result, not a String.
        ''' </summary>
        Private ServiceXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EquipmentStatusXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateUserValidationXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateUserValidationStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ReadXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UserValidationXmlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLDAPDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetEquipmentParametersOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field serves InsertDataLog. That operation is one of the two here whose result is
        ''' an Integer, so its completion carries a number rather than a DataSet or String.
        ''' </summary>
        Private InsertDataLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertRunningHoursOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertAlarmLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EquipmentXMLETUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetIOStatusDefaultValueOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetServerXMLFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetServerDiagnosisFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private WriteServerXMLFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DeleteServerXMLFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EquipmentMasterUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateEquipmentXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdatedXYPlotOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is True once the caller has assigned UseDefaultCredentials, or when the client
        ''' started on a non-local address. While it is False, moving Url away from localhost turns
        ''' default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Construction runs in a fixed order. First the address from settings goes through the
        ''' shadowed Url setter. Then the credential decision tests Me.Url. The second step has to
        ''' come after the first, because before it the base address is not yet the configured one.
        ''' </summary>
        Public Sub New()
            ' Base construction has to run before anything else, because every later line reads or
            ' writes Url and UseDefaultCredentials, and those properties are held by the base
            ' class.
            MyBase.New
            ' The address comes from application settings. Point the client at another server by
            ' changing the setting, or by assigning Url after construction so that the credential
            ' rule above is applied.
            Me.Url = My.MySettings.Default.ICDAS3_0_Server_Service_EquipmentWebService_EquipmentWebService
            ' Default credentials are switched on automatically only for a localhost address on
            ' port 1024 or higher. The flag stays False to record that this was an automatic
            ' choice. That lets the Url setter undo it if the address later moves to a remote
            ' host.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through Me rather than MyBase, so it passes through the
                ' shadowed UseDefaultCredentials setter. As a side effect, that setter sets the
                ' explicit flag to True.
                Me.UseDefaultCredentials = true
                ' This line must come after the assignment above it. If the two were swapped, the
                ' setter would leave the flag True, and a later move from localhost to a remote
                ' address would keep default credentials switched on.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other address the flag is set to True even though nothing was assigned.
                ' This stops the Url setter from ever touching UseDefaultCredentials for a client
                ' that started on a remote address.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This shadows the base Url so that changing the address can also withdraw automatically
        ''' enabled credentials. Code holding the object through a SoapHttpClientProtocol reference
        ''' calls the base property instead and skips this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The shadow keeps no value of its own. It reads straight from the base, so this
                ' getter and code using the base property always see the same address.
                Return MyBase.Url
            End Get
            Set
                ' The test reads MyBase.Url, the old address, before the assignment below. It
                ' clears default credentials only when all three hold: the client is moving from a
                ' localhost address to a non-local one, and UseDefaultCredentials was never set by
                ' the caller. If the assignment were moved above this check, the old and new
                ' values would be the same and the reset would never fire. The window credentials
                ' would then follow the client to a remote host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes MyBase directly rather than Me.UseDefaultCredentials. Going
                    ' through Me would set the explicit flag and make this automatic reset look
                    ' like a caller decision.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored whether or not the reset above fired. Because AndAlso
                ' short-circuits, the new value is parsed only when the old address is local and
                ' the flag is False. So a malformed value assigned while the client points at a
                ' remote host is stored without error. The same value assigned while it points at
                ' localhost throws UriFormatException, and the address is left unchanged.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This shadows the base property so that every external assignment also records that the
        ''' caller made the choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' This reads straight from the base value. A reset made by the Url setter through
                ' MyBase is therefore visible here, even though it did not pass through this
                ' property.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The constructor also passes through this setter when it switches on local
                ' credentials. That is why it has to put the explicit flag back to False
                ' afterwards.
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even False, counts as explicit. After it, Url changes never
                ' alter UseDefaultCredentials, so the caller's choice survives a move from
                ' localhost to a remote host.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised only for the Async methods and never for the blocking ones. They
        ''' fire on the context captured when the call began, and only if a handler is attached by
        ''' the time the call completes.
        ''' </summary>
        Public Event GetEquipmentDetailsCompleted As GetEquipmentDetailsCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised by OnGetAlarmLookUpCodeOperationCompleted. As with every event in
        ''' this class, the sender is this client object, so one handler attached to several clients
        ''' can tell them apart by sender.
        ''' </summary>
        Public Event GetAlarmLookUpCodeCompleted As GetAlarmLookUpCodeCompletedEventHandler
        
        Public Event GetActivationKeyCompleted As GetActivationKeyCompletedEventHandler
        
        Public Event GetActivationKeyDeatilsCompleted As GetActivationKeyDeatilsCompletedEventHandler
        
        Public Event WriteToXMLCompleted As WriteToXMLCompletedEventHandler
        
        Public Event ServiceXMLCompleted As ServiceXMLCompletedEventHandler
        
        Public Event EquipmentStatusXMLCompleted As EquipmentStatusXMLCompletedEventHandler
        
        Public Event UpdateUserValidationXMLCompleted As UpdateUserValidationXMLCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised after UpdateUserValidationStatusAsync. Its UserState is the object
        ''' passed to the five-argument overload, or Nothing when the four-argument overload was
        ''' used.
        ''' </summary>
        Public Event UpdateUserValidationStatusCompleted As UpdateUserValidationStatusCompletedEventHandler
        
        Public Event ReadXMLCompleted As ReadXMLCompletedEventHandler
        
        Public Event UserValidationXmlCompleted As UserValidationXmlCompletedEventHandler
        
        Public Event GetLDAPDetailsCompleted As GetLDAPDetailsCompletedEventHandler
        
        Public Event GetEquipmentParametersCompleted As GetEquipmentParametersCompletedEventHandler
        
        Public Event InsertDataLogCompleted As InsertDataLogCompletedEventHandler
        
        Public Event InsertRunningHoursCompleted As InsertRunningHoursCompletedEventHandler
        
        Public Event InsertAlarmLogCompleted As InsertAlarmLogCompletedEventHandler
        
        Public Event EquipmentXMLETUpdateCompleted As EquipmentXMLETUpdateCompletedEventHandler
        
        Public Event GetIOStatusDefaultValueCompleted As GetIOStatusDefaultValueCompletedEventHandler
        
        Public Event GetServerXMLFileCompleted As GetServerXMLFileCompletedEventHandler
        
        Public Event GetServerDiagnosisFileCompleted As GetServerDiagnosisFileCompletedEventHandler
        
        Public Event WriteServerXMLFileCompleted As WriteServerXMLFileCompletedEventHandler
        
        ''' <summary>
        ''' A server fault or transport failure during DeleteServerXMLFileAsync is not thrown to the
        ''' code that started the call. It reaches this event's handler only through the Error
        ''' property of the arguments, so handlers should check Error before reading a result.
        ''' </summary>
        Public Event DeleteServerXMLFileCompleted As DeleteServerXMLFileCompletedEventHandler
        
        Public Event EquipmentMasterUpdateCompleted As EquipmentMasterUpdateCompletedEventHandler
        
        Public Event UpdateEquipmentXMLCompleted As UpdateEquipmentXMLCompletedEventHandler
        
        Public Event GetUpdatedXYPlotCompleted As GetUpdatedXYPlotCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and the request and response namespaces in this attribute must match the
        ''' service's description exactly, or the server will not recognise the call. With Literal
        ''' use and Wrapped style, each parameter name becomes an XML element name on the wire.
        ''' Renaming CompanyId or EquipmentMasterId therefore changes the request and breaks it,
        ''' even though the Visual Basic callers compile. The same holds for every operation below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetEquipmentDetails", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEquipmentDetails(ByVal CompanyId As String, ByVal EquipmentMasterId As String) As System.Data.DataSet
            ' Invoke finds the operation by this string among the methods of this class. The
            ' string must equal the name of the method carrying the SoapDocumentMethod attribute,
            ' or the call fails before any request is sent. The object array is matched to the
            ' method's parameters by position, so its order must follow the parameter list.
            Dim results() As Object = Me.Invoke("GetEquipmentDetails", New Object() {CompanyId, EquipmentMasterId})
            ' Element 0 of the results holds the return value. A transport failure throws
            ' WebException, and a server-side fault throws SoapException before this line. If the
            ' response carries no DataSet, the result is Nothing, so callers should test for it.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' This overload passes Nothing as userState. Such a call cannot be targeted by CancelAsync
        ''' on its own.
        ''' </summary>
        Public Overloads Sub GetEquipmentDetailsAsync(ByVal CompanyId As String, ByVal EquipmentMasterId As String)
            ' This overload forwards to the three-argument overload, so the lazy creation of the
            ' callback and the call to InvokeAsync exist in only one place.
            Me.GetEquipmentDetailsAsync(CompanyId, EquipmentMasterId, Nothing)
        End Sub
        
        Public Overloads Sub GetEquipmentDetailsAsync(ByVal CompanyId As String, ByVal EquipmentMasterId As String, ByVal userState As Object)
            ' The callback delegate is created on the first asynchronous call and reused for every
            ' later call of this operation. All outstanding calls of one operation therefore
            ' funnel into the same handler and must be told apart by userState. Every other Async
            ' method follows the same pattern.
            If (Me.GetEquipmentDetailsOperationCompleted Is Nothing) Then
                ' AddressOf binds the delegate to this client instance. Completions therefore
                ' always come back to this object's own event, never to the event of another
                ' client of the same class.
                Me.GetEquipmentDetailsOperationCompleted = AddressOf Me.OnGetEquipmentDetailsOperationCompleted
            End If
            ' InvokeAsync returns at once. The completion delegate is posted through the
            ' synchronization context captured at this call, so a call started on a UI thread
            ' reports back on that thread. Give each call that overlaps another its own userState.
            ' The base class rejects a userState that is still in use by a pending call, and
            ' CancelAsync can only single out a call by its userState.
            Me.InvokeAsync("GetEquipmentDetails", New Object() {CompanyId, EquipmentMasterId}, Me.GetEquipmentDetailsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This runs on the synchronization context captured when the call started. By then the
        ''' base class has finished the call and packed its outcome into arg.
        ''' </summary>
        Private Sub OnGetEquipmentDetailsOperationCompleted(ByVal arg As Object)
            ' The test uses the hidden backing field that Visual Basic creates for the event. If
            ' no handler is attached when the call finishes, the result and any Error are
            ' discarded silently. Attach the handler before calling the Async method, or failures
            ' will go unseen.
            If (Not (Me.GetEquipmentDetailsCompletedEvent) Is Nothing) Then
                ' The base class always passes InvokeCompletedEventArgs here, so the cast holds.
                ' Error, Cancelled and UserState are copied unchanged into the typed event
                ' arguments.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is passed on unchanged. It is the same shape of array
                ' whose element 0 the blocking GetEquipmentDetails casts and returns.
                RaiseEvent GetEquipmentDetailsCompleted(Me, New GetEquipmentDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAlarmLookUpCode", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAlarmLookUpCode(ByVal EquipmentTypeGroup As String, ByVal CommCode As String) As System.Data.DataSet
            ' EquipmentTypeGroup is sent first and CommCode second. Both are String, so a call
            ' site that swaps the two arguments still compiles, but each value then goes to the
            ' server under the other element's name.
            Dim results() As Object = Me.Invoke("GetAlarmLookUpCode", New Object() {EquipmentTypeGroup, CommCode})
            ' The result is Nothing when the response holds no DataSet. The cast does not create
            ' an empty DataSet in its place.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetAlarmLookUpCodeAsync(ByVal EquipmentTypeGroup As String, ByVal CommCode As String)
            Me.GetAlarmLookUpCodeAsync(EquipmentTypeGroup, CommCode, Nothing)
        End Sub
        
        Public Overloads Sub GetAlarmLookUpCodeAsync(ByVal EquipmentTypeGroup As String, ByVal CommCode As String, ByVal userState As Object)
            If (Me.GetAlarmLookUpCodeOperationCompleted Is Nothing) Then
                Me.GetAlarmLookUpCodeOperationCompleted = AddressOf Me.OnGetAlarmLookUpCodeOperationCompleted
            End If
            ' A fresh argument array is built for each call. The values are captured at this
            ' moment, so reassigning the caller's variables afterwards does not change a request
            ' that is already pending.
            Me.InvokeAsync("GetAlarmLookUpCode", New Object() {EquipmentTypeGroup, CommCode}, Me.GetAlarmLookUpCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAlarmLookUpCodeOperationCompleted(ByVal arg As Object)
            ' This check only saves building the event arguments when nobody is listening. Visual
            ' Basic's RaiseEvent would itself skip a handler list that is Nothing.
            If (Not (Me.GetAlarmLookUpCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAlarmLookUpCodeCompleted(Me, New GetAlarmLookUpCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetActivationKey", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetActivationKey(ByVal Id As String, ByVal SoftKey As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetActivationKey", New Object() {Id, SoftKey})
            ' The blocking call holds the calling thread until the response arrives. If the base
            ' Timeout passes first, a WebException is thrown instead of returning, and this line
            ' is never reached.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetActivationKeyAsync(ByVal Id As String, ByVal SoftKey As String)
            Me.GetActivationKeyAsync(Id, SoftKey, Nothing)
        End Sub
        
        Public Overloads Sub GetActivationKeyAsync(ByVal Id As String, ByVal SoftKey As String, ByVal userState As Object)
            If (Me.GetActivationKeyOperationCompleted Is Nothing) Then
                Me.GetActivationKeyOperationCompleted = AddressOf Me.OnGetActivationKeyOperationCompleted
            End If
            ' Only Id and SoftKey are sent to the server. userState never leaves the client and
            ' comes back unchanged in the completion arguments.
            Me.InvokeAsync("GetActivationKey", New Object() {Id, SoftKey}, Me.GetActivationKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetActivationKeyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetActivationKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Cancelled is True here only when CancelAsync was called with this call's
                ' userState while the call was still pending.
                RaiseEvent GetActivationKeyCompleted(Me, New GetActivationKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The operation name is spelled Deatils here, in the SOAP action and in the Invoke
        ''' strings. These must keep that exact spelling to match the server, and correcting it on
        ''' one side alone breaks the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetActivationKeyDeatils", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetActivationKeyDeatils(ByVal Id As String, ByVal strValue As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetActivationKeyDeatils", New Object() {Id, strValue})
            ' The result is handled like the other DataSet operations: it is Nothing when the
            ' response carries no DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetActivationKeyDeatilsAsync(ByVal Id As String, ByVal strValue As String)
            Me.GetActivationKeyDeatilsAsync(Id, strValue, Nothing)
        End Sub
        
        Public Overloads Sub GetActivationKeyDeatilsAsync(ByVal Id As String, ByVal strValue As String, ByVal userState As Object)
            If (Me.GetActivationKeyDeatilsOperationCompleted Is Nothing) Then
                Me.GetActivationKeyDeatilsOperationCompleted = AddressOf Me.OnGetActivationKeyDeatilsOperationCompleted
            End If
            Me.InvokeAsync("GetActivationKeyDeatils", New Object() {Id, strValue}, Me.GetActivationKeyDeatilsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetActivationKeyDeatilsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetActivationKeyDeatilsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetActivationKeyDeatilsCompleted(Me, New GetActivationKeyDeatilsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WriteToXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function WriteToXML(ByVal myDataSet As System.Data.DataSet) As String
            ' The DataSet is serialised as XML into the request body, so the size of the request
            ' grows with the number of rows and tables in myDataSet.
            Dim results() As Object = Me.Invoke("WriteToXML", New Object() {myDataSet})
            ' The cast returns a String. A response with no value gives Nothing, not an empty
            ' string, so callers comparing with "" should also test for Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub WriteToXMLAsync(ByVal myDataSet As System.Data.DataSet)
            Me.WriteToXMLAsync(myDataSet, Nothing)
        End Sub
        
        Public Overloads Sub WriteToXMLAsync(ByVal myDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.WriteToXMLOperationCompleted Is Nothing) Then
                Me.WriteToXMLOperationCompleted = AddressOf Me.OnWriteToXMLOperationCompleted
            End If
            ' myDataSet is the only operation value sent. The DataSet is not read at this point
            ' but when the request is written, so changing it before the call completes may change
            ' what is sent.
            Me.InvokeAsync("WriteToXML", New Object() {myDataSet}, Me.WriteToXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnWriteToXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.WriteToXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent WriteToXMLCompleted(Me, New WriteToXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServiceXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceXML(ByVal myDataSet As System.Data.DataSet) As System.Data.DataSet
            ' A DataSet goes in and a DataSet comes out. The returned set is a new object read
            ' from the response, not the myDataSet that was passed in, and nothing is copied back
            ' into myDataSet.
            Dim results() As Object = Me.Invoke("ServiceXML", New Object() {myDataSet})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ServiceXMLAsync(ByVal myDataSet As System.Data.DataSet)
            Me.ServiceXMLAsync(myDataSet, Nothing)
        End Sub
        
        Public Overloads Sub ServiceXMLAsync(ByVal myDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.ServiceXMLOperationCompleted Is Nothing) Then
                Me.ServiceXMLOperationCompleted = AddressOf Me.OnServiceXMLOperationCompleted
            End If
            ' This uses the same single-element argument array as the blocking ServiceXML, so both
            ' forms produce the same request body.
            Me.InvokeAsync("ServiceXML", New Object() {myDataSet}, Me.ServiceXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnServiceXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.ServiceXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ServiceXMLCompleted(Me, New ServiceXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EquipmentStatusXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EquipmentStatusXML(ByVal Type As String, ByVal Status As String, ByVal Id As String) As String
            ' Three strings are sent in the order Type, Status, Id. The parameter named Type
            ' becomes a request element named Type, so it has to match the server's name exactly.
            Dim results() As Object = Me.Invoke("EquipmentStatusXML", New Object() {Type, Status, Id})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub EquipmentStatusXMLAsync(ByVal Type As String, ByVal Status As String, ByVal Id As String)
            Me.EquipmentStatusXMLAsync(Type, Status, Id, Nothing)
        End Sub
        
        Public Overloads Sub EquipmentStatusXMLAsync(ByVal Type As String, ByVal Status As String, ByVal Id As String, ByVal userState As Object)
            If (Me.EquipmentStatusXMLOperationCompleted Is Nothing) Then
                Me.EquipmentStatusXMLOperationCompleted = AddressOf Me.OnEquipmentStatusXMLOperationCompleted
            End If
            ' The values and their order here are the same as in the blocking EquipmentStatusXML.
            ' A change to one argument list has to be made in the other as well.
            Me.InvokeAsync("EquipmentStatusXML", New Object() {Type, Status, Id}, Me.EquipmentStatusXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnEquipmentStatusXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.EquipmentStatusXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EquipmentStatusXMLCompleted(Me, New EquipmentStatusXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateUserValidationXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateUserValidationXML(ByVal myDataSet As System.Data.DataSet) As System.Data.DataSet
            ' This has the same shape as ServiceXML: one DataSet sent, a different DataSet
            ' returned, and the argument left as it was.
            Dim results() As Object = Me.Invoke("UpdateUserValidationXML", New Object() {myDataSet})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub UpdateUserValidationXMLAsync(ByVal myDataSet As System.Data.DataSet)
            Me.UpdateUserValidationXMLAsync(myDataSet, Nothing)
        End Sub
        
        Public Overloads Sub UpdateUserValidationXMLAsync(ByVal myDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.UpdateUserValidationXMLOperationCompleted Is Nothing) Then
                Me.UpdateUserValidationXMLOperationCompleted = AddressOf Me.OnUpdateUserValidationXMLOperationCompleted
            End If
            Me.InvokeAsync("UpdateUserValidationXML", New Object() {myDataSet}, Me.UpdateUserValidationXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateUserValidationXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateUserValidationXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateUserValidationXMLCompleted(Me, New UpdateUserValidationXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' All four values, including LoginPassword, are serialised as ordinary elements of the
        ''' request body in the order given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateUserValidationStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateUserValidationStatus(ByVal DomainName As String, ByVal LoginName As String, ByVal LoginPassword As String, ByVal Value As String) As System.Data.DataSet
            ' Four strings are sent in the order DomainName, LoginName, LoginPassword, Value. All
            ' four are String, so swapping two arguments at a call site compiles but sends each
            ' value under the wrong element name.
            Dim results() As Object = Me.Invoke("UpdateUserValidationStatus", New Object() {DomainName, LoginName, LoginPassword, Value})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub UpdateUserValidationStatusAsync(ByVal DomainName As String, ByVal LoginName As String, ByVal LoginPassword As String, ByVal Value As String)
            ' Passing Nothing as the fifth argument means this call shares the no-state path, and
            ' its completion arrives with UserState set to Nothing.
            Me.UpdateUserValidationStatusAsync(DomainName, LoginName, LoginPassword, Value, Nothing)
        End Sub
        
        Public Overloads Sub UpdateUserValidationStatusAsync(ByVal DomainName As String, ByVal LoginName As String, ByVal LoginPassword As String, ByVal Value As String, ByVal userState As Object)
            If (Me.UpdateUserValidationStatusOperationCompleted Is Nothing) Then
                Me.UpdateUserValidationStatusOperationCompleted = AddressOf Me.OnUpdateUserValidationStatusOperationCompleted
            End If
            ' The array carries exactly the four values of the blocking form, in the same order.
            ' userState stays separate from them and is not sent.
            Me.InvokeAsync("UpdateUserValidationStatus", New Object() {DomainName, LoginName, LoginPassword, Value}, Me.UpdateUserValidationStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateUserValidationStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateUserValidationStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateUserValidationStatusCompleted(Me, New UpdateUserValidationStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ReadXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ReadXML(ByVal EquipmentMasterId As String) As System.Data.DataSet
            ' A single value, EquipmentMasterId, is sent. GetEquipmentDetails,
            ' GetEquipmentParameters and UpdateEquipmentXML send an element of the same name.
            Dim results() As Object = Me.Invoke("ReadXML", New Object() {EquipmentMasterId})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ReadXMLAsync(ByVal EquipmentMasterId As String)
            Me.ReadXMLAsync(EquipmentMasterId, Nothing)
        End Sub
        
        Public Overloads Sub ReadXMLAsync(ByVal EquipmentMasterId As String, ByVal userState As Object)
            If (Me.ReadXMLOperationCompleted Is Nothing) Then
                Me.ReadXMLOperationCompleted = AddressOf Me.OnReadXMLOperationCompleted
            End If
            Me.InvokeAsync("ReadXML", New Object() {EquipmentMasterId}, Me.ReadXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnReadXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.ReadXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ReadXMLCompleted(Me, New ReadXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UserValidationXml", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UserValidationXml(ByVal MasterId As String) As System.Data.DataSet
            ' This operation's name ends in lower-case ml, while UpdateUserValidationXML ends in
            ' upper-case ML. SOAP action and element names are case-sensitive, so each must keep
            ' its own spelling to match the server.
            Dim results() As Object = Me.Invoke("UserValidationXml", New Object() {MasterId})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub UserValidationXmlAsync(ByVal MasterId As String)
            Me.UserValidationXmlAsync(MasterId, Nothing)
        End Sub
        
        Public Overloads Sub UserValidationXmlAsync(ByVal MasterId As String, ByVal userState As Object)
            If (Me.UserValidationXmlOperationCompleted Is Nothing) Then
                Me.UserValidationXmlOperationCompleted = AddressOf Me.OnUserValidationXmlOperationCompleted
            End If
            Me.InvokeAsync("UserValidationXml", New Object() {MasterId}, Me.UserValidationXmlOperationCompleted, userState)
        End Sub
        
        Private Sub OnUserValidationXmlOperationCompleted(ByVal arg As Object)
            If (Not (Me.UserValidationXmlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UserValidationXmlCompleted(Me, New UserValidationXmlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetLDAPDetails", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLDAPDetails(ByVal UserGroup As String) As System.Data.DataSet
            ' UserGroup is the only value sent, and the operation returns a DataSet, which is
            ' Nothing when the response holds none.
            Dim results() As Object = Me.Invoke("GetLDAPDetails", New Object() {UserGroup})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetLDAPDetailsAsync(ByVal UserGroup As String)
            Me.GetLDAPDetailsAsync(UserGroup, Nothing)
        End Sub
        
        Public Overloads Sub GetLDAPDetailsAsync(ByVal UserGroup As String, ByVal userState As Object)
            If (Me.GetLDAPDetailsOperationCompleted Is Nothing) Then
                Me.GetLDAPDetailsOperationCompleted = AddressOf Me.OnGetLDAPDetailsOperationCompleted
            End If
            Me.InvokeAsync("GetLDAPDetails", New Object() {UserGroup}, Me.GetLDAPDetailsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLDAPDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLDAPDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLDAPDetailsCompleted(Me, New GetLDAPDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetEquipmentParameters", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEquipmentParameters(ByVal EquipmentMasterId As String, ByVal ParameterAxis As String) As System.Data.DataSet
            ' EquipmentMasterId is sent first and ParameterAxis second. Both are String, so their
            ' position in this array is all that ties each value to its element name.
            Dim results() As Object = Me.Invoke("GetEquipmentParameters", New Object() {EquipmentMasterId, ParameterAxis})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetEquipmentParametersAsync(ByVal EquipmentMasterId As String, ByVal ParameterAxis As String)
            Me.GetEquipmentParametersAsync(EquipmentMasterId, ParameterAxis, Nothing)
        End Sub
        
        Public Overloads Sub GetEquipmentParametersAsync(ByVal EquipmentMasterId As String, ByVal ParameterAxis As String, ByVal userState As Object)
            If (Me.GetEquipmentParametersOperationCompleted Is Nothing) Then
                Me.GetEquipmentParametersOperationCompleted = AddressOf Me.OnGetEquipmentParametersOperationCompleted
            End If
            ' The argument array matches the blocking GetEquipmentParameters, so both forms send
            ' the same request for the same two values.
            Me.InvokeAsync("GetEquipmentParameters", New Object() {EquipmentMasterId, ParameterAxis}, Me.GetEquipmentParametersOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetEquipmentParametersOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetEquipmentParametersCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetEquipmentParametersCompleted(Me, New GetEquipmentParametersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertDataLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertDataLog(ByVal EquipmentMasterId As String, ByVal XmlData As String) As Integer
            ' XmlData is sent as ordinary string content. Any markup inside it is escaped into the
            ' text of the element instead of being nested as XML elements.
            Dim results() As Object = Me.Invoke("InsertDataLog", New Object() {EquipmentMasterId, XmlData})
            ' CType turns a missing return value into 0 rather than raising an error. A zero from
            ' this method cannot be told apart from a real zero sent by the server.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub InsertDataLogAsync(ByVal EquipmentMasterId As String, ByVal XmlData As String)
            Me.InsertDataLogAsync(EquipmentMasterId, XmlData, Nothing)
        End Sub
        
        Public Overloads Sub InsertDataLogAsync(ByVal EquipmentMasterId As String, ByVal XmlData As String, ByVal userState As Object)
            If (Me.InsertDataLogOperationCompleted Is Nothing) Then
                Me.InsertDataLogOperationCompleted = AddressOf Me.OnInsertDataLogOperationCompleted
            End If
            ' The values here are the same two as in the blocking InsertDataLog. When the call
            ' finishes, its Integer result arrives through the completion arguments, and any error
            ' arrives through Error.
            Me.InvokeAsync("InsertDataLog", New Object() {EquipmentMasterId, XmlData}, Me.InsertDataLogOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertDataLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertDataLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertDataLogCompleted(Me, New InsertDataLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertRunningHours", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertRunningHours(ByVal XmlData As String) As String
            ' Unlike InsertDataLog and InsertAlarmLog, this operation sends only XmlData, with no
            ' EquipmentMasterId, and returns a String instead of an Integer.
            Dim results() As Object = Me.Invoke("InsertRunningHours", New Object() {XmlData})
            ' A missing return value gives Nothing here, whereas the two Integer operations give 0
            ' in the same case.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub InsertRunningHoursAsync(ByVal XmlData As String)
            Me.InsertRunningHoursAsync(XmlData, Nothing)
        End Sub
        
        Public Overloads Sub InsertRunningHoursAsync(ByVal XmlData As String, ByVal userState As Object)
            If (Me.InsertRunningHoursOperationCompleted Is Nothing) Then
                Me.InsertRunningHoursOperationCompleted = AddressOf Me.OnInsertRunningHoursOperationCompleted
            End If
            Me.InvokeAsync("InsertRunningHours", New Object() {XmlData}, Me.InsertRunningHoursOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertRunningHoursOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertRunningHoursCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertRunningHoursCompleted(Me, New InsertRunningHoursCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertAlarmLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertAlarmLog(ByVal EquipmentMasterId As String, ByVal XmlData As String) As Integer
            ' This has the same shape as InsertDataLog: EquipmentMasterId then XmlData, with
            ' XmlData escaped as text and an Integer returned.
            Dim results() As Object = Me.Invoke("InsertAlarmLog", New Object() {EquipmentMasterId, XmlData})
            ' As with InsertDataLog, a missing return value comes back as 0.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub InsertAlarmLogAsync(ByVal EquipmentMasterId As String, ByVal XmlData As String)
            Me.InsertAlarmLogAsync(EquipmentMasterId, XmlData, Nothing)
        End Sub
        
        Public Overloads Sub InsertAlarmLogAsync(ByVal EquipmentMasterId As String, ByVal XmlData As String, ByVal userState As Object)
            If (Me.InsertAlarmLogOperationCompleted Is Nothing) Then
                Me.InsertAlarmLogOperationCompleted = AddressOf Me.OnInsertAlarmLogOperationCompleted
            End If
            Me.InvokeAsync("InsertAlarmLog", New Object() {EquipmentMasterId, XmlData}, Me.InsertAlarmLogOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertAlarmLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertAlarmLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertAlarmLogCompleted(Me, New InsertAlarmLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EquipmentXMLETUpdate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EquipmentXMLETUpdate(ByVal PLCCode As String, ByVal EquipmentMasterId As String, ByVal Status As String, ByVal strCompanyCode As String) As String
            ' Four strings are sent in the order PLCCode, EquipmentMasterId, Status,
            ' strCompanyCode, and each becomes an element under its own parameter name.
            Dim results() As Object = Me.Invoke("EquipmentXMLETUpdate", New Object() {PLCCode, EquipmentMasterId, Status, strCompanyCode})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub EquipmentXMLETUpdateAsync(ByVal PLCCode As String, ByVal EquipmentMasterId As String, ByVal Status As String)
            Me.EquipmentXMLETUpdateAsync(PLCCode, EquipmentMasterId, Status, Nothing)
        End Sub
        
        Public Overloads Sub EquipmentXMLETUpdateAsync(ByVal PLCCode As String, ByVal EquipmentMasterId As String, ByVal Status As String, ByVal userState As Object)
            If (Me.EquipmentXMLETUpdateOperationCompleted Is Nothing) Then
                Me.EquipmentXMLETUpdateOperationCompleted = AddressOf Me.OnEquipmentXMLETUpdateOperationCompleted
            End If
            Me.InvokeAsync("EquipmentXMLETUpdate", New Object() {PLCCode, EquipmentMasterId, Status}, Me.EquipmentXMLETUpdateOperationCompleted, userState)
        End Sub
        
        Private Sub OnEquipmentXMLETUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.EquipmentXMLETUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EquipmentXMLETUpdateCompleted(Me, New EquipmentXMLETUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetIOStatusDefaultValue", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIOStatusDefaultValue(ByVal EquipmentTypeGroup As String) As System.Data.DataSet
            ' EquipmentTypeGroup is the single value sent. GetAlarmLookUpCode sends an element of
            ' the same name as its first value.
            Dim results() As Object = Me.Invoke("GetIOStatusDefaultValue", New Object() {EquipmentTypeGroup})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetIOStatusDefaultValueAsync(ByVal EquipmentTypeGroup As String)
            Me.GetIOStatusDefaultValueAsync(EquipmentTypeGroup, Nothing)
        End Sub
        
        Public Overloads Sub GetIOStatusDefaultValueAsync(ByVal EquipmentTypeGroup As String, ByVal userState As Object)
            If (Me.GetIOStatusDefaultValueOperationCompleted Is Nothing) Then
                Me.GetIOStatusDefaultValueOperationCompleted = AddressOf Me.OnGetIOStatusDefaultValueOperationCompleted
            End If
            Me.InvokeAsync("GetIOStatusDefaultValue", New Object() {EquipmentTypeGroup}, Me.GetIOStatusDefaultValueOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetIOStatusDefaultValueOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIOStatusDefaultValueCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetIOStatusDefaultValueCompleted(Me, New GetIOStatusDefaultValueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerXMLFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetServerXMLFile(ByVal CompanyId As String) As System.Data.DataSet
            ' CompanyId is the only value sent. It uses the same element name that
            ' GetEquipmentDetails sends first.
            Dim results() As Object = Me.Invoke("GetServerXMLFile", New Object() {CompanyId})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetServerXMLFileAsync(ByVal CompanyId As String)
            Me.GetServerXMLFileAsync(CompanyId, Nothing)
        End Sub
        
        Public Overloads Sub GetServerXMLFileAsync(ByVal CompanyId As String, ByVal userState As Object)
            If (Me.GetServerXMLFileOperationCompleted Is Nothing) Then
                Me.GetServerXMLFileOperationCompleted = AddressOf Me.OnGetServerXMLFileOperationCompleted
            End If
            Me.InvokeAsync("GetServerXMLFile", New Object() {CompanyId}, Me.GetServerXMLFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetServerXMLFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetServerXMLFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetServerXMLFileCompleted(Me, New GetServerXMLFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The action name is spelled Failiure both here and in the Invoke string below. The two
        ''' must match each other and the server exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCommFailiure", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCommFailiure() As System.Data.DataSet
            ' New Object(-1) {} builds an array of length zero, because -1 is its upper bound. The
            ' request wrapper therefore has no child elements, in line with this method having no
            ' parameters.
            Dim results() As Object = Me.Invoke("GetCommFailiure", New Object(-1) {})
            ' This is the same DataSet cast as the other operations, so it returns Nothing when
            ' the response carries no DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerDiagnosisFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetServerDiagnosisFile(ByVal CompanyId As String) As String
            ' CompanyId goes in and a String comes back. The string is returned exactly as
            ' received, and Nothing is returned when the response holds no value.
            Dim results() As Object = Me.Invoke("GetServerDiagnosisFile", New Object() {CompanyId})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetServerDiagnosisFileAsync(ByVal CompanyId As String)
            Me.GetServerDiagnosisFileAsync(CompanyId, Nothing)
        End Sub
        
        Public Overloads Sub GetServerDiagnosisFileAsync(ByVal CompanyId As String, ByVal userState As Object)
            If (Me.GetServerDiagnosisFileOperationCompleted Is Nothing) Then
                Me.GetServerDiagnosisFileOperationCompleted = AddressOf Me.OnGetServerDiagnosisFileOperationCompleted
            End If
            ' This sends the same single CompanyId as the blocking GetServerDiagnosisFile, and the
            ' String result arrives through the completion event.
            Me.InvokeAsync("GetServerDiagnosisFile", New Object() {CompanyId}, Me.GetServerDiagnosisFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetServerDiagnosisFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetServerDiagnosisFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetServerDiagnosisFileCompleted(Me, New GetServerDiagnosisFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WriteServerXMLFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function WriteServerXMLFile(ByVal myDataSet As System.Data.DataSet) As String
            ' This has the same request shape as WriteToXML: one DataSet serialised into the body
            ' and a String returned. Only the operation name differs.
            Dim results() As Object = Me.Invoke("WriteServerXMLFile", New Object() {myDataSet})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub WriteServerXMLFileAsync(ByVal myDataSet As System.Data.DataSet)
            Me.WriteServerXMLFileAsync(myDataSet, Nothing)
        End Sub
        
        Public Overloads Sub WriteServerXMLFileAsync(ByVal myDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.WriteServerXMLFileOperationCompleted Is Nothing) Then
                Me.WriteServerXMLFileOperationCompleted = AddressOf Me.OnWriteServerXMLFileOperationCompleted
            End If
            Me.InvokeAsync("WriteServerXMLFile", New Object() {myDataSet}, Me.WriteServerXMLFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnWriteServerXMLFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.WriteServerXMLFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent WriteServerXMLFileCompleted(Me, New WriteServerXMLFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DeleteServerXMLFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteServerXMLFile(ByVal Id As String) As String
            ' Id is the only value sent, and the String result comes back as received, or as
            ' Nothing when the response holds no value.
            Dim results() As Object = Me.Invoke("DeleteServerXMLFile", New Object() {Id})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub DeleteServerXMLFileAsync(ByVal Id As String)
            Me.DeleteServerXMLFileAsync(Id, Nothing)
        End Sub
        
        Public Overloads Sub DeleteServerXMLFileAsync(ByVal Id As String, ByVal userState As Object)
            If (Me.DeleteServerXMLFileOperationCompleted Is Nothing) Then
                Me.DeleteServerXMLFileOperationCompleted = AddressOf Me.OnDeleteServerXMLFileOperationCompleted
            End If
            Me.InvokeAsync("DeleteServerXMLFile", New Object() {Id}, Me.DeleteServerXMLFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnDeleteServerXMLFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.DeleteServerXMLFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DeleteServerXMLFileCompleted(Me, New DeleteServerXMLFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EquipmentMasterUpdate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EquipmentMasterUpdate(ByVal myDataSet As System.Data.DataSet) As System.Data.DataSet
            ' A DataSet goes in and a new DataSet comes out. myDataSet is not updated with
            ' anything the server returns.
            Dim results() As Object = Me.Invoke("EquipmentMasterUpdate", New Object() {myDataSet})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub EquipmentMasterUpdateAsync(ByVal myDataSet As System.Data.DataSet)
            Me.EquipmentMasterUpdateAsync(myDataSet, Nothing)
        End Sub
        
        Public Overloads Sub EquipmentMasterUpdateAsync(ByVal myDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.EquipmentMasterUpdateOperationCompleted Is Nothing) Then
                Me.EquipmentMasterUpdateOperationCompleted = AddressOf Me.OnEquipmentMasterUpdateOperationCompleted
            End If
            Me.InvokeAsync("EquipmentMasterUpdate", New Object() {myDataSet}, Me.EquipmentMasterUpdateOperationCompleted, userState)
        End Sub
        
        Private Sub OnEquipmentMasterUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.EquipmentMasterUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EquipmentMasterUpdateCompleted(Me, New EquipmentMasterUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateEquipmentXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateEquipmentXML(ByVal EquipmentMasterId As String, ByVal Type As String, ByVal strStatus As String, ByVal StatusDescription As String) As System.Data.DataSet
            ' Four strings are sent in the order EquipmentMasterId, Type, strStatus,
            ' StatusDescription. A DataSet is returned, which is Nothing when the response holds
            ' none.
            Dim results() As Object = Me.Invoke("UpdateEquipmentXML", New Object() {EquipmentMasterId, Type, strStatus, StatusDescription})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub UpdateEquipmentXMLAsync(ByVal EquipmentMasterId As String, ByVal Type As String, ByVal strStatus As String, ByVal StatusDescription As String)
            Me.UpdateEquipmentXMLAsync(EquipmentMasterId, Type, strStatus, StatusDescription, Nothing)
        End Sub
        
        Public Overloads Sub UpdateEquipmentXMLAsync(ByVal EquipmentMasterId As String, ByVal Type As String, ByVal strStatus As String, ByVal StatusDescription As String, ByVal userState As Object)
            If (Me.UpdateEquipmentXMLOperationCompleted Is Nothing) Then
                Me.UpdateEquipmentXMLOperationCompleted = AddressOf Me.OnUpdateEquipmentXMLOperationCompleted
            End If
            ' The five-argument overload sends the same four values as the blocking
            ' UpdateEquipmentXML, and userState is kept back on the client.
            Me.InvokeAsync("UpdateEquipmentXML", New Object() {EquipmentMasterId, Type, strStatus, StatusDescription}, Me.UpdateEquipmentXMLOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateEquipmentXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateEquipmentXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateEquipmentXMLCompleted(Me, New UpdateEquipmentXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUpdatedXYPlot", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdatedXYPlot(ByVal Id As String) As String
            ' Id is the only value sent, and the String result comes back unchanged, or as Nothing
            ' when the response holds no value.
            Dim results() As Object = Me.Invoke("GetUpdatedXYPlot", New Object() {Id})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetUpdatedXYPlotAsync(ByVal Id As String)
            Me.GetUpdatedXYPlotAsync(Id, Nothing)
        End Sub
        
        Public Overloads Sub GetUpdatedXYPlotAsync(ByVal Id As String, ByVal userState As Object)
            If (Me.GetUpdatedXYPlotOperationCompleted Is Nothing) Then
                Me.GetUpdatedXYPlotOperationCompleted = AddressOf Me.OnGetUpdatedXYPlotOperationCompleted
            End If
            ' Every caller of GetUpdatedXYPlotAsync shares the one callback created above. When
            ' several plot requests overlap, only distinct userState objects can tell their
            ' completions apart.
            Me.InvokeAsync("GetUpdatedXYPlot", New Object() {Id}, Me.GetUpdatedXYPlotOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdatedXYPlotOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdatedXYPlotCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdatedXYPlotCompleted(Me, New GetUpdatedXYPlotCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected, and this shadow makes it callable from outside. It
        ''' cancels the pending call started with the same userState. That call's completion event
        ''' is then raised with Cancelled set to True instead of a result.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The base class aborts the pending request. The server may still have received and
            ' acted on it, so a Cancelled completion does not prove that the operation did not
            ' run.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' This decides whether the address counts as a local service. It is used both when the
        ''' client is built and on every Url change.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing gives False without building a Uri. The empty-string test compares
            ' references, not contents.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A null address counts as not local, so an unset base Url in the setter's test
                ' never triggers the credential reset.
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException.
            ' That exception propagates out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Only this path reports a local service. The constructor and the Url setter both
                ' rely on that to switch default credentials on, or to turn automatically enabled
                ' ones off.
                Return true
            End If
            ' Every other well-formed address ends here, including remote hosts and localhost on
            ' ports below 1024.
            Return false
        End Function
    End Class
    
End Namespace
