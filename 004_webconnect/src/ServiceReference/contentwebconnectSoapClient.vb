' Exposes the operations of the contentwebconnectSoap service contract in three forms each: a
' blocking call, a Begin/End pair, and an event-based Async method that pairs with a Completed
' event. The blocking and Begin/End members forward straight to the channel that ClientBase builds
' from the endpoint chosen in the constructor. The event-based path runs through
' ClientBase.InvokeAsync. The Async method packs its arguments into an Object array; the private
' OnBegin method unpacks them by position and calls the public Begin method; the private OnEnd
' method finishes the call and wraps any reply in an array; the private Completed method turns the
' base class's completion arguments into the typed event. Each operation's three delegates are
' stored in fields on first use and reused for later calls on the same instance, so the packing
' and unpacking positions of each argument array must stay in step.
Option Strict On
Option Explicit On


Namespace ServiceReference
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class contentwebconnectSoapClient
        Inherits System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap)
        Implements webconnect.ServiceReference.contentwebconnectSoap
        
        ''' <summary>
        ''' Start adapter for getSearchResults that is handed to InvokeAsync; it stays Nothing until
        ''' the first getSearchResultsAsync call on this instance assigns it.
        ''' </summary>
        Private onBegingetSearchResultsDelegate As BeginOperationDelegate
        
        ''' <summary>
        ''' End adapter that InvokeAsync calls after the getSearchResults reply arrives, to collect
        ''' the DataTable as an Object array.
        ''' </summary>
        Private onEndgetSearchResultsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback that InvokeAsync posts once getSearchResults finishes; it receives
        ''' the base class's InvokeAsyncCompletedEventArgs as its state.
        ''' </summary>
        Private ongetSearchResultsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Start, end and completion adapters for getlatestResults, filled lazily by
        ''' getlatestResultsAsync; this operation has no inputs, so its start adapter never reads
        ''' the argument array.
        ''' </summary>
        Private onBegingetlatestResultsDelegate As BeginOperationDelegate
        
        Private onEndgetlatestResultsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Raises getlatestResultsCompleted when invoked with the finished call's state.
        ''' </summary>
        Private ongetlatestResultsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for getDemoModels, assigned on the first getDemoModelsAsync call and then kept
        ''' for the lifetime of the client.
        ''' </summary>
        Private onBegingetDemoModelsDelegate As BeginOperationDelegate
        
        Private onEndgetDemoModelsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback for getDemoModels, posted by InvokeAsync with the completed call's
        ''' state.
        ''' </summary>
        Private ongetDemoModelsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for getSearchKeywords; like the other parameterless operations, it passes no
        ''' argument array to InvokeAsync.
        ''' </summary>
        Private onBegingetSearchKeywordsDelegate As BeginOperationDelegate
        
        Private onEndgetSearchKeywordsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Delivers the getSearchKeywords outcome as the typed getSearchKeywordsCompleted event.
        ''' </summary>
        Private ongetSearchKeywordsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for getSearchManufacturers, created lazily by getSearchManufacturersAsync.
        ''' </summary>
        Private onBegingetSearchManufacturersDelegate As BeginOperationDelegate
        
        Private onEndgetSearchManufacturersDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback that turns the getSearchManufacturers outcome into its typed event.
        ''' </summary>
        Private ongetSearchManufacturersCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for getModelNotes; the start adapter reads a single boxed Guid from element 0
        ''' of the argument array.
        ''' </summary>
        Private onBegingetModelNotesDelegate As BeginOperationDelegate
        
        Private onEndgetModelNotesDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback for getModelNotes, posted once the notes table or an error is
        ''' available.
        ''' </summary>
        Private ongetModelNotesCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for getModelDocuments, following the same single-Guid argument layout as
        ''' getModelNotes.
        ''' </summary>
        Private onBegingetModelDocumentsDelegate As BeginOperationDelegate
        
        Private onEndgetModelDocumentsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback for getModelDocuments that raises getModelDocumentsCompleted.
        ''' </summary>
        Private ongetModelDocumentsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for removeTempDocs; because the operation has no reply value, its end adapter
        ''' returns Nothing instead of a result array.
        ''' </summary>
        Private onBeginremoveTempDocsDelegate As BeginOperationDelegate
        
        Private onEndremoveTempDocsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback for removeTempDocs; it raises an event that carries only error,
        ''' cancellation and user state.
        ''' </summary>
        Private onremoveTempDocsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for validateUser, whose argument array holds username at index 0 and password
        ''' at index 1.
        ''' </summary>
        Private onBeginvalidateUserDelegate As BeginOperationDelegate
        
        Private onEndvalidateUserDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback that delivers the validateUser reply array through
        ''' validateUserCompleted.
        ''' </summary>
        Private onvalidateUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for recordDownload, which like removeTempDocs has no reply value to hand back.
        ''' </summary>
        Private onBeginrecordDownloadDelegate As BeginOperationDelegate
        
        Private onEndrecordDownloadDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback for recordDownload, reporting only success, error or cancellation.
        ''' </summary>
        Private onrecordDownloadCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Adapters for createContentReport, whose argument array holds the two boxed Date values
        ''' in start, end order.
        ''' </summary>
        Private onBegincreateContentReportDelegate As BeginOperationDelegate
        
        Private onEndcreateContentReportDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Completion callback that delivers the report table through createContentReportCompleted.
        ''' </summary>
        Private oncreateContentReportCompletedDelegate As System.Threading.SendOrPostCallback
        
        '''<remarks/>
        Public Sub New()
            ' Reads the endpoint for this contract from the application's configuration; the base
            ' class throws if the configuration does not supply exactly one matching endpoint.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Selects the endpoint element with this name from configuration and takes its binding
            ' and address from there.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Takes the binding from the named endpoint element but replaces its address with the
            ' given URI string.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Like the string-address overload, but takes an EndpointAddress object, which can
            ' also carry identity and headers.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Binding and address both come from the caller, so no endpoint element is needed in
            ' configuration.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Event getSearchResultsCompleted As System.EventHandler(Of getSearchResultsCompletedEventArgs)
        
        '''<remarks/>
        Public Event getlatestResultsCompleted As System.EventHandler(Of getlatestResultsCompletedEventArgs)
        
        '''<remarks/>
        Public Event getDemoModelsCompleted As System.EventHandler(Of getDemoModelsCompletedEventArgs)
        
        '''<remarks/>
        Public Event getSearchKeywordsCompleted As System.EventHandler(Of getSearchKeywordsCompletedEventArgs)
        
        '''<remarks/>
        Public Event getSearchManufacturersCompleted As System.EventHandler(Of getSearchManufacturersCompletedEventArgs)
        
        '''<remarks/>
        Public Event getModelNotesCompleted As System.EventHandler(Of getModelNotesCompletedEventArgs)
        
        '''<remarks/>
        Public Event getModelDocumentsCompleted As System.EventHandler(Of getModelDocumentsCompletedEventArgs)
        
        '''<remarks/>
        Public Event removeTempDocsCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        '''<remarks/>
        Public Event validateUserCompleted As System.EventHandler(Of validateUserCompletedEventArgs)
        
        '''<remarks/>
        Public Event recordDownloadCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        '''<remarks/>
        Public Event createContentReportCompleted As System.EventHandler(Of createContentReportCompletedEventArgs)
        
        '''<remarks/>
        Public Function getSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchResults
            ' Blocks until the reply arrives. The eight arguments go to the channel in declaration
            ' order, and a service fault or communication failure is thrown here rather than
            ' reported through an event.
            Return MyBase.Channel.getSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchResults
            ' Starts the same request without blocking. The callback runs when the reply arrives,
            ' and asyncState comes back on the returned IAsyncResult. Each started call is
            ' finished by passing that IAsyncResult to EndgetSearchResults.
            Return MyBase.Channel.BegingetSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchResults(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchResults
            ' Finishes a call started by BegingetSearchResults, waiting if the reply is not yet
            ' in; an error from the request is thrown from here.
            Return MyBase.Channel.EndgetSearchResults(result)
        End Function
        
        ''' <summary>
        ''' Start adapter for InvokeAsync. inValues is the array built by getSearchResultsAsync, so
        ''' element 0 is modelType and element 7 is pluralSingularKeyword. Each CType must match the
        ''' type stored at that index, or the cast throws before any request is sent.
        ''' </summary>
        Private Function OnBegingetSearchResults(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim modelType As String = CType(inValues(0),String)
            Dim modelDimType As String = CType(inValues(1),String)
            Dim modelDescription As String = CType(inValues(2),String)
            Dim modelManufacturer As String = CType(inValues(3),String)
            Dim searchKeywords As String = CType(inValues(4),String)
            ' Element 5 holds a boxed Integer, so CType unboxes it; a Nothing in that slot would
            ' convert to 0 rather than fail.
            Dim matchNumber As Integer = CType(inValues(5),Integer)
            Dim modelFileExtension As String = CType(inValues(6),String)
            Dim pluralSingularKeyword As String = CType(inValues(7),String)
            ' Goes through the public Begin method rather than the channel, so both async styles
            ' share the same route to the service.
            Return Me.BegingetSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End adapter called by InvokeAsync after completion. The DataTable becomes element 0 of
        ''' the returned array, which later appears as e.Results.
        ''' </summary>
        Private Function OnEndgetSearchResults(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchResults(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs when the base class delivers the finished call; state is the
        ''' InvokeAsyncCompletedEventArgs that InvokeAsync built for it.
        ''' </summary>
        Private Sub OngetSearchResultsCompleted(ByVal state As Object)
            ' getSearchResultsCompletedEvent is the hidden backing field that VB declares for the
            ' event; it is Nothing while no handler is attached, and then the outcome is dropped
            ' without building event arguments.
            If (Not (Me.getSearchResultsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied into the typed arguments. If
                ' the end adapter threw, Error holds the exception and Results is Nothing.
                RaiseEvent getSearchResultsCompleted(Me, New getSearchResultsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchResultsAsync(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String)
            ' With this overload, handlers see Nothing in e.UserState, so overlapping calls cannot
            ' be told apart by their state.
            Me.getSearchResultsAsync(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchResultsAsync(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal userState As Object)
            ' The three adapters are bound only when their fields are still Nothing, so repeated
            ' calls reuse the same delegate instances.
            If (Me.onBegingetSearchResultsDelegate Is Nothing) Then
                Me.onBegingetSearchResultsDelegate = AddressOf Me.OnBegingetSearchResults
            End If
            If (Me.onEndgetSearchResultsDelegate Is Nothing) Then
                Me.onEndgetSearchResultsDelegate = AddressOf Me.OnEndgetSearchResults
            End If
            If (Me.ongetSearchResultsCompletedDelegate Is Nothing) Then
                Me.ongetSearchResultsCompletedDelegate = AddressOf Me.OngetSearchResultsCompleted
            End If
            ' Arguments are boxed into the array in declaration order, and OnBegingetSearchResults
            ' reads them back by the same indexes, so changing the order on one side alone breaks
            ' the call. InvokeAsync returns at once, and the outcome arrives later through
            ' getSearchResultsCompleted.
            Me.InvokeAsync(Me.onBegingetSearchResultsDelegate, New Object() {modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword}, Me.onEndgetSearchResultsDelegate, Me.ongetSearchResultsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getlatestResults() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getlatestResults
            ' Parameterless blocking call that returns the service's DataTable or throws on
            ' failure.
            Return MyBase.Channel.getlatestResults
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetlatestResults(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetlatestResults
            ' Non-blocking start of getlatestResults; finish it with EndgetlatestResults using the
            ' returned IAsyncResult.
            Return MyBase.Channel.BegingetlatestResults(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetlatestResults(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetlatestResults
            ' Waits for and returns the getlatestResults table, throwing any error from the
            ' request.
            Return MyBase.Channel.EndgetlatestResults(result)
        End Function
        
        ''' <summary>
        ''' getlatestResultsAsync passes Nothing as inValues, which is safe here only because the
        ''' array is never read.
        ''' </summary>
        Private Function OnBegingetlatestResults(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetlatestResults(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wrapping the table as element 0 lets the completion handler read it from e.Results.
        ''' </summary>
        Private Function OnEndgetlatestResults(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetlatestResults(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetlatestResultsCompleted(ByVal state As Object)
            ' Skips building event arguments when getlatestResultsCompleted has no subscribers.
            If (Not (Me.getlatestResultsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getlatestResultsCompleted(Me, New getlatestResultsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getlatestResultsAsync()
            ' Defaults the user state to Nothing.
            Me.getlatestResultsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getlatestResultsAsync(ByVal userState As Object)
            ' On the first call for this instance the adapter fields are empty and get bound here;
            ' later calls find them already set.
            If (Me.onBegingetlatestResultsDelegate Is Nothing) Then
                Me.onBegingetlatestResultsDelegate = AddressOf Me.OnBegingetlatestResults
            End If
            If (Me.onEndgetlatestResultsDelegate Is Nothing) Then
                Me.onEndgetlatestResultsDelegate = AddressOf Me.OnEndgetlatestResults
            End If
            If (Me.ongetlatestResultsCompletedDelegate Is Nothing) Then
                Me.ongetlatestResultsCompletedDelegate = AddressOf Me.OngetlatestResultsCompleted
            End If
            ' Nothing stands in for the argument array because the operation takes no inputs.
            Me.InvokeAsync(Me.onBegingetlatestResultsDelegate, Nothing, Me.onEndgetlatestResultsDelegate, Me.ongetlatestResultsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getDemoModels() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getDemoModels
            ' Blocking, parameterless call that returns the getDemoModels table.
            Return MyBase.Channel.getDemoModels
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetDemoModels(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetDemoModels
            ' Starts getDemoModels asynchronously; the caller must later call EndgetDemoModels
            ' with the returned result.
            Return MyBase.Channel.BegingetDemoModels(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetDemoModels(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetDemoModels
            ' Completes getDemoModels and rethrows any failure from the request.
            Return MyBase.Channel.EndgetDemoModels(result)
        End Function
        
        ''' <summary>
        ''' Ignores inValues, since getDemoModelsAsync supplies no arguments.
        ''' </summary>
        Private Function OnBegingetDemoModels(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetDemoModels(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the single DataTable reply into a one-element array for InvokeAsync.
        ''' </summary>
        Private Function OnEndgetDemoModels(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetDemoModels(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetDemoModelsCompleted(ByVal state As Object)
            ' Checks the event's backing field so that nothing is raised when no handler is
            ' attached.
            If (Not (Me.getDemoModelsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getDemoModelsCompleted(Me, New getDemoModelsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getDemoModelsAsync()
            ' Forwards with Nothing as the user state.
            Me.getDemoModelsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getDemoModelsAsync(ByVal userState As Object)
            ' Binds the getDemoModels adapters lazily; each is created once per client instance.
            If (Me.onBegingetDemoModelsDelegate Is Nothing) Then
                Me.onBegingetDemoModelsDelegate = AddressOf Me.OnBegingetDemoModels
            End If
            If (Me.onEndgetDemoModelsDelegate Is Nothing) Then
                Me.onEndgetDemoModelsDelegate = AddressOf Me.OnEndgetDemoModels
            End If
            If (Me.ongetDemoModelsCompletedDelegate Is Nothing) Then
                Me.ongetDemoModelsCompletedDelegate = AddressOf Me.OngetDemoModelsCompleted
            End If
            ' No argument array is passed; the completed event carries the table back.
            Me.InvokeAsync(Me.onBegingetDemoModelsDelegate, Nothing, Me.onEndgetDemoModelsDelegate, Me.ongetDemoModelsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getSearchKeywords() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchKeywords
            ' Blocking fetch of the keyword table; exceptions propagate to the caller.
            Return MyBase.Channel.getSearchKeywords
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchKeywords(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchKeywords
            ' Begin half of the getSearchKeywords pair; callback and asyncState are handed to the
            ' channel unchanged.
            Return MyBase.Channel.BegingetSearchKeywords(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchKeywords(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchKeywords
            ' End half; it returns the table once the reply is in.
            Return MyBase.Channel.EndgetSearchKeywords(result)
        End Function
        
        ''' <summary>
        ''' The unused inValues parameter keeps the signature that BeginOperationDelegate requires.
        ''' </summary>
        Private Function OnBegingetSearchKeywords(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetSearchKeywords(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The table returned here ends up as e.Results(0) for the completed event.
        ''' </summary>
        Private Function OnEndgetSearchKeywords(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchKeywords(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetSearchKeywordsCompleted(ByVal state As Object)
            ' No handler means no event and no typed arguments.
            If (Not (Me.getSearchKeywordsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getSearchKeywordsCompleted(Me, New getSearchKeywordsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchKeywordsAsync()
            Me.getSearchKeywordsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchKeywordsAsync(ByVal userState As Object)
            ' Same lazy binding as the other operations, keyed on each field being Nothing.
            If (Me.onBegingetSearchKeywordsDelegate Is Nothing) Then
                Me.onBegingetSearchKeywordsDelegate = AddressOf Me.OnBegingetSearchKeywords
            End If
            If (Me.onEndgetSearchKeywordsDelegate Is Nothing) Then
                Me.onEndgetSearchKeywordsDelegate = AddressOf Me.OnEndgetSearchKeywords
            End If
            If (Me.ongetSearchKeywordsCompletedDelegate Is Nothing) Then
                Me.ongetSearchKeywordsCompletedDelegate = AddressOf Me.OngetSearchKeywordsCompleted
            End If
            ' Starts the keyword request through the base class and returns at once.
            Me.InvokeAsync(Me.onBegingetSearchKeywordsDelegate, Nothing, Me.onEndgetSearchKeywordsDelegate, Me.ongetSearchKeywordsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getSearchManufacturers() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchManufacturers
            ' Blocking call for the manufacturer table.
            Return MyBase.Channel.getSearchManufacturers
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchManufacturers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchManufacturers
            ' Non-blocking start; pair it with EndgetSearchManufacturers.
            Return MyBase.Channel.BegingetSearchManufacturers(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchManufacturers(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchManufacturers
            ' Finishes the request and returns the manufacturer table.
            Return MyBase.Channel.EndgetSearchManufacturers(result)
        End Function
        
        ''' <summary>
        ''' getSearchManufacturersAsync passes no inputs, so only callback and asyncState are
        ''' forwarded.
        ''' </summary>
        Private Function OnBegingetSearchManufacturers(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetSearchManufacturers(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Places the reply at index 0, where the typed event arguments expect it.
        ''' </summary>
        Private Function OnEndgetSearchManufacturers(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchManufacturers(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetSearchManufacturersCompleted(ByVal state As Object)
            ' Raises getSearchManufacturersCompleted only if at least one handler is attached.
            If (Not (Me.getSearchManufacturersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getSearchManufacturersCompleted(Me, New getSearchManufacturersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchManufacturersAsync()
            Me.getSearchManufacturersAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSearchManufacturersAsync(ByVal userState As Object)
            ' Binds the three getSearchManufacturers adapters on first use.
            If (Me.onBegingetSearchManufacturersDelegate Is Nothing) Then
                Me.onBegingetSearchManufacturersDelegate = AddressOf Me.OnBegingetSearchManufacturers
            End If
            If (Me.onEndgetSearchManufacturersDelegate Is Nothing) Then
                Me.onEndgetSearchManufacturersDelegate = AddressOf Me.OnEndgetSearchManufacturers
            End If
            If (Me.ongetSearchManufacturersCompletedDelegate Is Nothing) Then
                Me.ongetSearchManufacturersCompletedDelegate = AddressOf Me.OngetSearchManufacturersCompleted
            End If
            ' InvokeAsync receives Nothing for the inputs and the user state from the caller.
            Me.InvokeAsync(Me.onBegingetSearchManufacturersDelegate, Nothing, Me.onEndgetSearchManufacturersDelegate, Me.ongetSearchManufacturersCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getModelNotes(ByVal modelID As System.Guid) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getModelNotes
            ' Blocking call that sends modelID to the service and returns its notes table.
            Return MyBase.Channel.getModelNotes(modelID)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetModelNotes(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetModelNotes
            ' Starts the notes request for modelID without blocking.
            Return MyBase.Channel.BegingetModelNotes(modelID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetModelNotes(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetModelNotes
            ' Completes the notes request, throwing any failure.
            Return MyBase.Channel.EndgetModelNotes(result)
        End Function
        
        Private Function OnBegingetModelNotes(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Element 0 holds a boxed Guid, and CType unboxes it back to the structure that the
            ' Begin method expects.
            Dim modelID As System.Guid = CType(inValues(0),System.Guid)
            Return Me.BegingetModelNotes(modelID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the notes table for InvokeAsync.
        ''' </summary>
        Private Function OnEndgetModelNotes(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetModelNotes(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetModelNotesCompleted(ByVal state As Object)
            ' Event backing field check; with no subscribers the outcome is discarded.
            If (Not (Me.getModelNotesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getModelNotesCompleted(Me, New getModelNotesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getModelNotesAsync(ByVal modelID As System.Guid)
            ' Leaves e.UserState as Nothing for handlers.
            Me.getModelNotesAsync(modelID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getModelNotesAsync(ByVal modelID As System.Guid, ByVal userState As Object)
            ' Lazily binds the getModelNotes adapters.
            If (Me.onBegingetModelNotesDelegate Is Nothing) Then
                Me.onBegingetModelNotesDelegate = AddressOf Me.OnBegingetModelNotes
            End If
            If (Me.onEndgetModelNotesDelegate Is Nothing) Then
                Me.onEndgetModelNotesDelegate = AddressOf Me.OnEndgetModelNotes
            End If
            If (Me.ongetModelNotesCompletedDelegate Is Nothing) Then
                Me.ongetModelNotesCompletedDelegate = AddressOf Me.OngetModelNotesCompleted
            End If
            ' modelID is boxed as the single array element, matching the index that
            ' OnBegingetModelNotes reads.
            Me.InvokeAsync(Me.onBegingetModelNotesDelegate, New Object() {modelID}, Me.onEndgetModelNotesDelegate, Me.ongetModelNotesCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function getModelDocuments(ByVal modelID As System.Guid) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getModelDocuments
            ' Blocking call that returns the documents table for modelID.
            Return MyBase.Channel.getModelDocuments(modelID)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetModelDocuments(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetModelDocuments
            ' Starts the documents request; finish it with EndgetModelDocuments.
            Return MyBase.Channel.BegingetModelDocuments(modelID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetModelDocuments(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetModelDocuments
            ' Returns the documents table or throws the request's error.
            Return MyBase.Channel.EndgetModelDocuments(result)
        End Function
        
        Private Function OnBegingetModelDocuments(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Unboxes the Guid stored at index 0 by getModelDocumentsAsync.
            Dim modelID As System.Guid = CType(inValues(0),System.Guid)
            Return Me.BegingetModelDocuments(modelID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Puts the documents table at index 0 of the result array.
        ''' </summary>
        Private Function OnEndgetModelDocuments(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetModelDocuments(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OngetModelDocumentsCompleted(ByVal state As Object)
            ' Raises getModelDocumentsCompleted only when someone listens.
            If (Not (Me.getModelDocumentsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getModelDocumentsCompleted(Me, New getModelDocumentsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getModelDocumentsAsync(ByVal modelID As System.Guid)
            ' Forwards with no user state.
            Me.getModelDocumentsAsync(modelID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getModelDocumentsAsync(ByVal modelID As System.Guid, ByVal userState As Object)
            ' Creates the getModelDocuments adapters on the first call.
            If (Me.onBegingetModelDocumentsDelegate Is Nothing) Then
                Me.onBegingetModelDocumentsDelegate = AddressOf Me.OnBegingetModelDocuments
            End If
            If (Me.onEndgetModelDocumentsDelegate Is Nothing) Then
                Me.onEndgetModelDocumentsDelegate = AddressOf Me.OnEndgetModelDocuments
            End If
            If (Me.ongetModelDocumentsCompletedDelegate Is Nothing) Then
                Me.ongetModelDocumentsCompletedDelegate = AddressOf Me.OngetModelDocumentsCompleted
            End If
            ' Single-element argument array; its layout must match OnBegingetModelDocuments.
            Me.InvokeAsync(Me.onBegingetModelDocumentsDelegate, New Object() {modelID}, Me.onEndgetModelDocumentsDelegate, Me.ongetModelDocumentsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub removeTempDocs(ByVal userName As String) Implements webconnect.ServiceReference.contentwebconnectSoap.removeTempDocs
            ' Sends userName to the service; the operation returns no value.
            MyBase.Channel.removeTempDocs(userName)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginremoveTempDocs(ByVal userName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginremoveTempDocs
            ' Begin half of removeTempDocs; the returned IAsyncResult must be passed to
            ' EndremoveTempDocs.
            Return MyBase.Channel.BeginremoveTempDocs(userName, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndremoveTempDocs(ByVal result As System.IAsyncResult) Implements webconnect.ServiceReference.contentwebconnectSoap.EndremoveTempDocs
            ' End half; it has nothing to return but still surfaces any error from the request.
            MyBase.Channel.EndremoveTempDocs(result)
        End Sub
        
        Private Function OnBeginremoveTempDocs(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Reads userName from index 0, as packed by removeTempDocsAsync.
            Dim userName As String = CType(inValues(0),String)
            Return Me.BeginremoveTempDocs(userName, callback, asyncState)
        End Function
        
        Private Function OnEndremoveTempDocs(ByVal result As System.IAsyncResult) As Object()
            ' Ending the call is still required so that errors reach InvokeAsync; since there is
            ' no reply, Nothing is returned and e.Results stays empty.
            Me.EndremoveTempDocs(result)
            Return Nothing
        End Function
        
        Private Sub OnremoveTempDocsCompleted(ByVal state As Object)
            ' No handler means the completion is dropped.
            If (Not (Me.removeTempDocsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' Uses the plain AsyncCompletedEventArgs because there is no result to carry, only
                ' Error, Cancelled and UserState.
                RaiseEvent removeTempDocsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub removeTempDocsAsync(ByVal userName As String)
            ' Defaults the user state to Nothing.
            Me.removeTempDocsAsync(userName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub removeTempDocsAsync(ByVal userName As String, ByVal userState As Object)
            ' Binds the removeTempDocs adapters on first use.
            If (Me.onBeginremoveTempDocsDelegate Is Nothing) Then
                Me.onBeginremoveTempDocsDelegate = AddressOf Me.OnBeginremoveTempDocs
            End If
            If (Me.onEndremoveTempDocsDelegate Is Nothing) Then
                Me.onEndremoveTempDocsDelegate = AddressOf Me.OnEndremoveTempDocs
            End If
            If (Me.onremoveTempDocsCompletedDelegate Is Nothing) Then
                Me.onremoveTempDocsCompletedDelegate = AddressOf Me.OnremoveTempDocsCompleted
            End If
            ' userName is the only element of the argument array.
            Me.InvokeAsync(Me.onBeginremoveTempDocsDelegate, New Object() {userName}, Me.onEndremoveTempDocsDelegate, Me.onremoveTempDocsCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function validateUser(ByVal username As String, ByVal password As String) As Object() Implements webconnect.ServiceReference.contentwebconnectSoap.validateUser
            ' Blocking call whose reply is an untyped Object array; this class passes it through
            ' without inspecting the elements.
            Return MyBase.Channel.validateUser(username, password)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginvalidateUser(ByVal username As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginvalidateUser
            ' Starts validateUser; username and password are forwarded to the channel unchanged.
            Return MyBase.Channel.BeginvalidateUser(username, password, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndvalidateUser(ByVal result As System.IAsyncResult) As Object() Implements webconnect.ServiceReference.contentwebconnectSoap.EndvalidateUser
            ' Returns the reply array from a started validateUser call.
            Return MyBase.Channel.EndvalidateUser(result)
        End Function
        
        Private Function OnBeginvalidateUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Index 0 is username and index 1 is password, the order used by validateUserAsync.
            Dim username As String = CType(inValues(0),String)
            Dim password As String = CType(inValues(1),String)
            Return Me.BeginvalidateUser(username, password, callback, asyncState)
        End Function
        
        Private Function OnEndvalidateUser(ByVal result As System.IAsyncResult) As Object()
            ' The reply is itself an Object array, so it is nested as element 0 of a new array. A
            ' reply {a, b} becomes Results {{a, b}}, and e.Results(0) is the whole reply.
            ' Returning retVal directly would spread its elements across Results.
            Dim retVal() As Object = Me.EndvalidateUser(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnvalidateUserCompleted(ByVal state As Object)
            ' Skips the event when no handler is attached.
            If (Not (Me.validateUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' The event arguments receive the outer array, whose element 0 is the service's
                ' reply.
                RaiseEvent validateUserCompleted(Me, New validateUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub validateUserAsync(ByVal username As String, ByVal password As String)
            ' Forwards with Nothing as the user state.
            Me.validateUserAsync(username, password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub validateUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            ' Binds the validateUser adapters lazily.
            If (Me.onBeginvalidateUserDelegate Is Nothing) Then
                Me.onBeginvalidateUserDelegate = AddressOf Me.OnBeginvalidateUser
            End If
            If (Me.onEndvalidateUserDelegate Is Nothing) Then
                Me.onEndvalidateUserDelegate = AddressOf Me.OnEndvalidateUser
            End If
            If (Me.onvalidateUserCompletedDelegate Is Nothing) Then
                Me.onvalidateUserCompletedDelegate = AddressOf Me.OnvalidateUserCompleted
            End If
            ' username and password are packed at indexes 0 and 1, matching OnBeginvalidateUser.
            Me.InvokeAsync(Me.onBeginvalidateUserDelegate, New Object() {username, password}, Me.onEndvalidateUserDelegate, Me.onvalidateUserCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub recordDownload(ByVal userName As String, ByVal modelId As String) Implements webconnect.ServiceReference.contentwebconnectSoap.recordDownload
            ' Sends userName and modelId with no return value; modelId is a String here, unlike
            ' the Guid that the notes and documents calls take.
            MyBase.Channel.recordDownload(userName, modelId)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginrecordDownload(ByVal userName As String, ByVal modelId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginrecordDownload
            ' Starts recordDownload; finish it with EndrecordDownload.
            Return MyBase.Channel.BeginrecordDownload(userName, modelId, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndrecordDownload(ByVal result As System.IAsyncResult) Implements webconnect.ServiceReference.contentwebconnectSoap.EndrecordDownload
            ' Completes recordDownload and rethrows any error.
            MyBase.Channel.EndrecordDownload(result)
        End Sub
        
        Private Function OnBeginrecordDownload(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Both inputs are Strings, read back by position from the array built in
            ' recordDownloadAsync.
            Dim userName As String = CType(inValues(0),String)
            Dim modelId As String = CType(inValues(1),String)
            Return Me.BeginrecordDownload(userName, modelId, callback, asyncState)
        End Function
        
        Private Function OnEndrecordDownload(ByVal result As System.IAsyncResult) As Object()
            ' Ends the call so that failures are reported, and returns Nothing because there is no
            ' reply value.
            Me.EndrecordDownload(result)
            Return Nothing
        End Function
        
        Private Sub OnrecordDownloadCompleted(ByVal state As Object)
            ' No subscribers means no event.
            If (Not (Me.recordDownloadCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' The plain AsyncCompletedEventArgs suffices since recordDownload has no result.
                RaiseEvent recordDownloadCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub recordDownloadAsync(ByVal userName As String, ByVal modelId As String)
            ' Forwards with no user state.
            Me.recordDownloadAsync(userName, modelId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub recordDownloadAsync(ByVal userName As String, ByVal modelId As String, ByVal userState As Object)
            ' Binds the recordDownload adapters on the first call.
            If (Me.onBeginrecordDownloadDelegate Is Nothing) Then
                Me.onBeginrecordDownloadDelegate = AddressOf Me.OnBeginrecordDownload
            End If
            If (Me.onEndrecordDownloadDelegate Is Nothing) Then
                Me.onEndrecordDownloadDelegate = AddressOf Me.OnEndrecordDownload
            End If
            If (Me.onrecordDownloadCompletedDelegate Is Nothing) Then
                Me.onrecordDownloadCompletedDelegate = AddressOf Me.OnrecordDownloadCompleted
            End If
            ' userName goes at index 0 and modelId at index 1.
            Me.InvokeAsync(Me.onBeginrecordDownloadDelegate, New Object() {userName, modelId}, Me.onEndrecordDownloadDelegate, Me.onrecordDownloadCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function createContentReport(ByVal startDate As Date, ByVal endDate As Date) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.createContentReport
            ' Blocking call that sends the two dates and returns the report table.
            Return MyBase.Channel.createContentReport(startDate, endDate)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegincreateContentReport(ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegincreateContentReport
            ' Starts the report request without blocking.
            Return MyBase.Channel.BegincreateContentReport(startDate, endDate, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndcreateContentReport(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndcreateContentReport
            ' Returns the report table once the reply is in, or throws.
            Return MyBase.Channel.EndcreateContentReport(result)
        End Function
        
        Private Function OnBegincreateContentReport(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Both elements are boxed Date values; index 0 is the start and index 1 is the end.
            Dim startDate As Date = CType(inValues(0),Date)
            Dim endDate As Date = CType(inValues(1),Date)
            Return Me.BegincreateContentReport(startDate, endDate, callback, asyncState)
        End Function
        
        Private Function OnEndcreateContentReport(ByVal result As System.IAsyncResult) As Object()
            ' Wraps the report table at index 0 for the completed event.
            Dim retVal As System.Data.DataTable = Me.EndcreateContentReport(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OncreateContentReportCompleted(ByVal state As Object)
            ' Raises createContentReportCompleted only when a handler is attached.
            If (Not (Me.createContentReportCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent createContentReportCompleted(Me, New createContentReportCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub createContentReportAsync(ByVal startDate As Date, ByVal endDate As Date)
            ' Forwards with Nothing as the user state.
            Me.createContentReportAsync(startDate, endDate, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub createContentReportAsync(ByVal startDate As Date, ByVal endDate As Date, ByVal userState As Object)
            ' Binds the createContentReport adapters on first use.
            If (Me.onBegincreateContentReportDelegate Is Nothing) Then
                Me.onBegincreateContentReportDelegate = AddressOf Me.OnBegincreateContentReport
            End If
            If (Me.onEndcreateContentReportDelegate Is Nothing) Then
                Me.onEndcreateContentReportDelegate = AddressOf Me.OnEndcreateContentReport
            End If
            If (Me.oncreateContentReportCompletedDelegate Is Nothing) Then
                Me.oncreateContentReportCompletedDelegate = AddressOf Me.OncreateContentReportCompleted
            End If
            ' startDate and endDate are boxed in this order; swapping them here without changing
            ' OnBegincreateContentReport would send them to the service reversed.
            Me.InvokeAsync(Me.onBegincreateContentReportDelegate, New Object() {startDate, endDate}, Me.onEndcreateContentReportDelegate, Me.oncreateContentReportCompletedDelegate, userState)
        End Sub
    End Class
End Namespace
