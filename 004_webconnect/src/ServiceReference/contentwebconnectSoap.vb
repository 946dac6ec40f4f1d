Option Strict On
Option Explicit On


Namespace ServiceReference
    
    ''' <summary>
    ''' The ConfigurationName is the contract name a client endpoint in configuration must give to
    ''' bind to this interface, and every Action below is the contract namespace followed by the
    ''' operation name, so these strings must match the service exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://content.example/", ConfigurationName:="ServiceReference.contentwebconnectSoap")>  _
    Public Interface contentwebconnectSoap
        
        ''' <summary>
        ''' Each operation appears twice, as this blocking call and as a Begin/End pair that share
        ''' one Action, so both forms send the same SOAP request; XmlSerializerFormat with
        ''' SupportFaults makes SOAP faults come back as FaultException instead of a serializer
        ''' error.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getSearchResults", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String) As System.Data.DataTable
        
        ''' <summary>
        ''' The callback runs once the reply arrives or the call fails, and asyncState is handed
        ''' back unchanged as the IAsyncResult's AsyncState, so callers can carry context such as
        ''' the form to update.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getSearchResults", ReplyAction:="*")>  _
        Function BegingetSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' End has no attribute of its own because WCF pairs it with the Begin method by name; it
        ''' must receive the IAsyncResult from the matching Begin, waits if the call is still
        ''' running, and either returns the table or rethrows the fault or communication error.
        ''' </summary>
        Function EndgetSearchResults(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Takes no arguments, so the result depends only on what the service holds when it is
        ''' called.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getlatestResults", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getlatestResults() As System.Data.DataTable
        
        ''' <summary>
        ''' Same pairing rule as the search call: the callback and state pass through, and the
        ''' result is collected only by EndgetlatestResults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getlatestResults", ReplyAction:="*")>  _
        Function BegingetlatestResults(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetlatestResults(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Parameterless, like the latest-results call, and returns its rows as a DataTable whose
        ''' columns are set by the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getDemoModels", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getDemoModels() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getDemoModels", ReplyAction:="*")>  _
        Function BegingetDemoModels(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetDemoModels(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Returns the keyword list as a table, which makes it usable as a source of values for the
        ''' searchKeywords argument of getSearchResults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getSearchKeywords", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchKeywords() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getSearchKeywords", ReplyAction:="*")>  _
        Function BegingetSearchKeywords(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetSearchKeywords(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Returns the manufacturer list as a table, which makes it usable as a source of values
        ''' for the modelManufacturer search filter.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getSearchManufacturers", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchManufacturers() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getSearchManufacturers", ReplyAction:="*")>  _
        Function BegingetSearchManufacturers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetSearchManufacturers(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' The model is identified by a Guid here, and XmlSerializer writes it in its standard text
        ''' form on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getModelNotes", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getModelNotes(ByVal modelID As System.Guid) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getModelNotes", ReplyAction:="*")>  _
        Function BegingetModelNotes(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetModelNotes(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Uses the same Guid key as getModelNotes, so one model identifier serves both lookups.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/getModelDocuments", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getModelDocuments(ByVal modelID As System.Guid) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/getModelDocuments", ReplyAction:="*")>  _
        Function BegingetModelDocuments(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetModelDocuments(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Although it is a Sub, the operation is not marked one-way, so the client still waits for
        ''' an empty reply and any fault raised by the service reaches the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/removeTempDocs", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub removeTempDocs(ByVal userName As String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/removeTempDocs", ReplyAction:="*")>  _
        Function BeginremoveTempDocs(ByVal userName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns nothing, but it must still be called with the Begin result so that a failure of
        ''' the call is observed rather than lost.
        ''' </summary>
        Sub EndremoveTempDocs(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' ServiceKnownType for Object() lets the serializer accept an untyped object array as the
        ''' reply; callers must cast each element themselves because the contract gives no element
        ''' types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/validateUser", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function validateUser(ByVal username As String, ByVal password As String) As Object()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/validateUser", ReplyAction:="*")>  _
        Function BeginvalidateUser(ByVal username As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndvalidateUser(ByVal result As System.IAsyncResult) As Object()
        
        ''' <summary>
        ''' Unlike getModelNotes and getModelDocuments, the model key here is a String, so the
        ''' caller decides what text form of the identifier to send.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/recordDownload", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Sub recordDownload(ByVal userName As String, ByVal modelId As String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/recordDownload", ReplyAction:="*")>  _
        Function BeginrecordDownload(ByVal userName As String, ByVal modelId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndrecordDownload(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The report covers the span between the two Date values, which are serialized as XML
        ''' dateTime values.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://content.example/createContentReport", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function createContentReport(ByVal startDate As Date, ByVal endDate As Date) As System.Data.DataTable
        
        ''' <summary>
        ''' Both dates travel in the same request as in the blocking form, and the finished table is
        ''' collected through EndcreateContentReport.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://content.example/createContentReport", ReplyAction:="*")>  _
        Function BegincreateContentReport(ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndcreateContentReport(ByVal result As System.IAsyncResult) As System.Data.DataTable
    End Interface
    
End Namespace
