' Acts as a SOAP client for two remote operations, IsAlive and InstromenAanvraag. Each can be
' called synchronously through the base Invoke or asynchronously through InvokeAsync, whose
' callback raises a typed Completed event. The request argument is an object graph rooted at
' MachtigingsaanvraagInstroomType, which XmlSerializer turns into the message body according to
' the attributes on each class. The constructor takes the endpoint URL from application settings.
' The shadowed Url and UseDefaultCredentials properties share a private flag that decides whether
' default credentials are switched off when the endpoint moves away from a local address. Set Url
' and credentials before calling, and read async outcomes only through the event arguments, which
' rethrow errors.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MachtigingInstroomServiceWebReference
    
    ''' <summary>
    ''' The proxy class: public calls pass through the inherited Invoke or InvokeAsync, which build
    ''' the SOAP message from the method attributes below. DebuggerStepThrough makes the debugger
    ''' step over its members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SoapBinding_MachtigingenZorgverlenerInstroomService", [Namespace]:="http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService")>  _
    Public Class MachtigingenZorgverlenerInstroomController
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for IsAliveAsync, created on the first async call and reused for
        ''' later ones.
        ''' </summary>
        Private IsAliveOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for InstromenAanvraagAsync, created lazily in the same way as the
        ''' IsAlive one.
        ''' </summary>
        Private InstromenAanvraagOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself turned on default credentials for a local URL. It
        ''' becomes true when the constructor finds a non-local URL or a caller assigns
        ''' UseDefaultCredentials through this class. The Url setter reads it to decide whether to
        ''' undo the constructor's choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' This assignment runs through the shadowed Url setter below, not straight into the
            ' base property, and the setting value is the only source of the endpoint.
            Me.Url = Global.VecozoMachtigingen.My.MySettings.Default.VecozoMachtigingen_MachtigingInstroomServiceWebReference_MachtigingenZorgverlenerInstroomController
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter, which marks the flag true, so the next
                ' line must reset it to false to record that the proxy, not the caller, made this
                ' choice.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only when accessed through this type. Code holding a
        ''' SoapHttpClientProtocol reference reaches the base Url directly and skips the credential
        ''' check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: built with a localhost:8080 URL, credentials are true and the flag is
                ' false. Setting Url to a remote address makes all three tests true, so
                ' credentials are turned off. If the caller had set UseDefaultCredentials at any
                ' time, the flag is true and their choice stays.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The check reads MyBase.Url before the new value is stored, so it compares
                    ' the old endpoint with the new one.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment made through this class also marks the
        ''' choice as explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Marking the choice explicit stops a later Url change from switching credentials
                ' off behind the caller's back.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event IsAliveCompleted As IsAliveCompletedEventHandler
        
        Public Event InstromenAanvraagCompleted As InstromenAanvraagCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped binding. The action and namespaces here must match the service
        ''' contract exactly, because the request and response elements are matched by these names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomServ"& _ 
            "ice/IsAlive", RequestNamespace:="http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService", ResponseNamespace:="http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsAlive(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://schemas.vecozo.nl/messages/machtigingen/zorgverlener/instroomservice/v1", IsNullable:=true)> ByRef Reason As String) As <System.Xml.Serialization.XmlElementAttribute("IsAliveAndReady", [Namespace]:="http://schemas.vecozo.nl/messages/machtigingen/zorgverlener/instroomservice/v1")> Boolean
            ' IsAlive sends no parameters, so it passes an empty array. Invoke returns the return
            ' value at index 0 followed by the ByRef output at index 1. A SOAP fault or transport
            ' failure surfaces as an exception from Invoke before either is read.
            Dim results() As Object = Me.Invoke("IsAlive", New Object(-1) {})
            ' Reason is a ByRef output filled from the response. Its element is nillable, so it
            ' can come back as Nothing.
            Reason = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload with no user state. A call started this way is identified by
        ''' Nothing when passed to CancelAsync.
        ''' </summary>
        Public Overloads Sub IsAliveAsync()
            Me.IsAliveAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsAliveAsync(ByVal userState As Object)
            ' The delegate is created once and kept in a field, so repeated async calls share the
            ' same callback instance.
            If (Me.IsAliveOperationCompleted Is Nothing) Then
                Me.IsAliveOperationCompleted = AddressOf Me.OnIsAliveOperationCompleted
            End If
            ' Returns at once. When the call ends, the base class passes an
            ' InvokeCompletedEventArgs carrying userState to OnIsAliveOperationCompleted.
            Me.InvokeAsync("IsAlive", New Object(-1) {}, Me.IsAliveOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridge from the untyped base callback to the public typed IsAliveCompleted event.
        ''' </summary>
        Private Sub OnIsAliveOperationCompleted(ByVal arg As Object)
            ' The event's backing field is tested so the arguments are built only when a handler
            ' is attached. With no handler, the outcome, including any error, is discarded.
            If (Not (Me.IsAliveCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands this callback an InvokeCompletedEventArgs. Its Results, Error,
                ' Cancelled and UserState are copied into the typed event arguments unchanged.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsAliveCompleted(Me, New IsAliveCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same binding style as IsAlive. The single request parameter is wrapped in an element
        ''' whose name and namespace come from this attribute and the parameter attribute.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomServ"& _ 
            "ice/InstromenAanvraag", RequestNamespace:="http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService", ResponseNamespace:="http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InstromenAanvraag(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://schemas.vecozo.nl/messages/machtigingen/zorgverlener/instroomservice/v1")> ByVal Machtigingsaanvraag As MachtigingsaanvraagInstroomType) As <System.Xml.Serialization.XmlElementAttribute("InstroomId", [Namespace]:="http://schemas.vecozo.nl/messages/machtigingen/zorgverlener/instroomservice/v1")> Long
            ' The request object is the only argument. XmlSerializer walks its whole graph, so
            ' every nested object is serialized from its current property values at this moment.
            Dim results() As Object = Me.Invoke("InstromenAanvraag", New Object() {Machtigingsaanvraag})
            ' The single return value is the InstroomId element, unboxed to Long from index 0.
            Return CType(results(0),Long)
        End Function
        
        ''' <summary>
        ''' Convenience overload with Nothing as the user state.
        ''' </summary>
        Public Overloads Sub InstromenAanvraagAsync(ByVal Machtigingsaanvraag As MachtigingsaanvraagInstroomType)
            Me.InstromenAanvraagAsync(Machtigingsaanvraag, Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors IsAliveAsync: the completion delegate is created lazily and userState travels to
        ''' the completion event.
        ''' </summary>
        Public Overloads Sub InstromenAanvraagAsync(ByVal Machtigingsaanvraag As MachtigingsaanvraagInstroomType, ByVal userState As Object)
            If (Me.InstromenAanvraagOperationCompleted Is Nothing) Then
                ' Cached after the first call, so later async calls reuse the same delegate.
                Me.InstromenAanvraagOperationCompleted = AddressOf Me.OnInstromenAanvraagOperationCompleted
            End If
            ' The request object is captured in the argument array now but serialized later by the
            ' base class. Changing it before the call completes can therefore affect what is sent.
            Me.InvokeAsync("InstromenAanvraag", New Object() {Machtigingsaanvraag}, Me.InstromenAanvraagOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridge from the untyped base callback to the typed InstromenAanvraagCompleted event.
        ''' </summary>
        Private Sub OnInstromenAanvraagOperationCompleted(ByVal arg As Object)
            ' The result is built and raised only when a handler is attached. Otherwise the
            ' returned id, or any error, is dropped.
            If (Not (Me.InstromenAanvraagCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InstromenAanvraagCompleted(Me, New InstromenAanvraagCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Pass the same userState given to an Async call. That call's Completed event then reports
        ''' Cancelled, and reading its Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local, so the Uri constructor below is never reached
            ' with Nothing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws UriFormatException for a relative or malformed string. A
            ' bad URL therefore fails here, in the constructor or the Url setter, before any
            ' request is made.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Root of the request body for InstromenAanvraag. Every nested type below is reached from
    ''' here, and each property becomes a child element in the namespace given on the class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class MachtigingsaanvraagInstroomType
        
        ''' <summary>
        ''' Verzekerde and Aanvrager carry no IsNullable attribute, so leaving them Nothing omits
        ''' the element rather than sending a nil marker.
        ''' </summary>
        Private verzekerdeField As VerzekerdeType
        
        Private aanvragerField As AanvragerType
        
        Private uitvoerderField As UitvoerderType
        
        Private verwijzerField As VerwijzerType
        
        ''' <summary>
        ''' Array fields hold whatever array the caller assigns; no copy is taken.
        ''' </summary>
        Private aangevraagdePrestatiesField() As Prestatie
        
        Private bestandenField() As Bestand
        
        ''' <summary>
        ''' Date is a value type, so this element is always sent. If never set, it carries
        ''' Date.MinValue.
        ''' </summary>
        Private begindatumField As Date
        
        ''' <summary>
        ''' Always sent; an unset value goes out as 0.
        ''' </summary>
        Private zorgsoortField As Integer
        
        Private specialismeField As String
        
        Private soortVerstrekkingField As String
        
        Private referentieCodeZorgverlenerField As String
        
        Private beoordelingscriteriaAanvraagXMLField As String
        
        Public Property Verzekerde() As VerzekerdeType
            Get
                Return Me.verzekerdeField
            End Get
            Set
                Me.verzekerdeField = value
            End Set
        End Property
        
        Public Property Aanvrager() As AanvragerType
            Get
                Return Me.aanvragerField
            End Get
            Set
                Me.aanvragerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsNullable=true makes Nothing serialize as an empty element marked xsi:nil="true"
        ''' instead of being left out.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Uitvoerder() As UitvoerderType
            Get
                Return Me.uitvoerderField
            End Get
            Set
                Me.uitvoerderField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Verwijzer() As VerwijzerType
            Get
                Return Me.verwijzerField
            End Get
            Set
                Me.verwijzerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The wrapper element is nil when the array is Nothing and empty when it has zero items.
        ''' Each item is written as an AangevraagdePrestatie element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
         System.Xml.Serialization.XmlArrayItemAttribute("AangevraagdePrestatie", IsNullable:=false)>  _
        Public Property AangevraagdePrestaties() As Prestatie()
            Get
                Return Me.aangevraagdePrestatiesField
            End Get
            Set
                Me.aangevraagdePrestatiesField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same wrapper pattern as AangevraagdePrestaties, but items use the Bestand type name as
        ''' their element name.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
         System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public Property Bestanden() As Bestand()
            Get
                Return Me.bestandenField
            End Get
            Set
                Me.bestandenField = value
            End Set
        End Property
        
        Public Property Begindatum() As Date
            Get
                Return Me.begindatumField
            End Get
            Set
                Me.begindatumField = value
            End Set
        End Property
        
        Public Property Zorgsoort() As Integer
            Get
                Return Me.zorgsoortField
            End Get
            Set
                Me.zorgsoortField = value
            End Set
        End Property
        
        Public Property Specialisme() As String
            Get
                Return Me.specialismeField
            End Get
            Set
                Me.specialismeField = value
            End Set
        End Property
        
        Public Property SoortVerstrekking() As String
            Get
                Return Me.soortVerstrekkingField
            End Get
            Set
                Me.soortVerstrekkingField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property ReferentieCodeZorgverlener() As String
            Get
                Return Me.referentieCodeZorgverlenerField
            End Get
            Set
                Me.referentieCodeZorgverlenerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Typed as a plain String, so any XML text placed here is escaped as character data, not
        ''' embedded as markup.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property BeoordelingscriteriaAanvraagXML() As String
            Get
                Return Me.beoordelingscriteriaAanvraagXMLField
            End Get
            Set
                Me.beoordelingscriteriaAanvraagXMLField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Identifies the person the request concerns. Geboortedatum is a Date and always sent, while
    ''' the three string members go out nil when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class VerzekerdeType
        
        Private bSNField As String
        
        ''' <summary>
        ''' An unset birth date is sent as Date.MinValue, because the Date value type cannot be
        ''' Nothing.
        ''' </summary>
        Private geboortedatumField As Date
        
        Private patientnummerField As String
        
        Private verzekerdenNummerField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property BSN() As String
            Get
                Return Me.bSNField
            End Get
            Set
                Me.bSNField = value
            End Set
        End Property
        
        Public Property Geboortedatum() As Date
            Get
                Return Me.geboortedatumField
            End Get
            Set
                Me.geboortedatumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Patientnummer() As String
            Get
                Return Me.patientnummerField
            End Get
            Set
                Me.patientnummerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property VerzekerdenNummer() As String
            Get
                Return Me.verzekerdenNummerField
            End Get
            Set
                Me.verzekerdenNummerField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One attached document. Nothing in this class ties FileSize to the length of Data, so the
    ''' caller must keep them consistent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class Bestand
        
        Private dataField() As Byte
        
        Private fileSizeField As Integer
        
        Private naamField As String
        
        Private omschrijvingField As String
        
        ''' <summary>
        ''' Bytes are sent base64 encoded, so each 3 bytes become 4 characters; for example, a 300
        ''' KB file adds about 400 KB of text to the message.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property Data() As Byte()
            Get
                Return Me.dataField
            End Get
            Set
                Me.dataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored as an Integer and never derived from Data. The setter accepts any value,
        ''' including 0 or a negative number.
        ''' </summary>
        Public Property FileSize() As Integer
            Get
                Return Me.fileSizeField
            End Get
            Set
                Me.fileSizeField = value
            End Set
        End Property
        
        Public Property Naam() As String
            Get
                Return Me.naamField
            End Get
            Set
                Me.naamField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Omschrijving() As String
            Get
                Return Me.omschrijvingField
            End Get
            Set
                Me.omschrijvingField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class Prestatie
        
        Private aanduidingPrestatieCodeLijstField As String
        
        Private prestatiecodeField As String
        
        ''' <summary>
        ''' Integer, so always sent, as 0 when unset.
        ''' </summary>
        Private soortPrestatieField As Integer
        
        Private declaratiecodeField As String
        
        ''' <summary>
        ''' XmlSerializer writes Aantal only when AantalSpecified is True. Setting Aantal = 2.5
        ''' without AantalSpecified = True leaves the element out. With the flag True and Aantal
        ''' Nothing, a nil element is sent.
        ''' </summary>
        Private aantalField As System.Nullable(Of Decimal)
        
        Private aantalFieldSpecified As Boolean
        
        ''' <summary>
        ''' Same Specified rule as Aantal: BedragSpecified must be True for any Bedrag element to
        ''' appear.
        ''' </summary>
        Private bedragField As System.Nullable(Of Integer)
        
        Private bedragFieldSpecified As Boolean
        
        Private eenheidField As String
        
        Private zorgtrajectnummerField As String
        
        Private beoordelingscriteriaPrestatieXMLField As String
        
        Public Property AanduidingPrestatieCodeLijst() As String
            Get
                Return Me.aanduidingPrestatieCodeLijstField
            End Get
            Set
                Me.aanduidingPrestatieCodeLijstField = value
            End Set
        End Property
        
        Public Property Prestatiecode() As String
            Get
                Return Me.prestatiecodeField
            End Get
            Set
                Me.prestatiecodeField = value
            End Set
        End Property
        
        Public Property SoortPrestatie() As Integer
            Get
                Return Me.soortPrestatieField
            End Get
            Set
                Me.soortPrestatieField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Declaratiecode() As String
            Get
                Return Me.declaratiecodeField
            End Get
            Set
                Me.declaratiecodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Aantal() As System.Nullable(Of Decimal)
            Get
                Return Me.aantalField
            End Get
            Set
                Me.aantalField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. The serializer only reads it to decide
        ''' whether Aantal is written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AantalSpecified() As Boolean
            Get
                Return Me.aantalFieldSpecified
            End Get
            Set
                Me.aantalFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Bedrag() As System.Nullable(Of Integer)
            Get
                Return Me.bedragField
            End Get
            Set
                Me.bedragField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Controls whether Bedrag is written. It is not itself serialized and is not set
        ''' automatically when Bedrag is assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property BedragSpecified() As Boolean
            Get
                Return Me.bedragFieldSpecified
            End Get
            Set
                Me.bedragFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Eenheid() As String
            Get
                Return Me.eenheidField
            End Get
            Set
                Me.eenheidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Zorgtrajectnummer() As String
            Get
                Return Me.zorgtrajectnummerField
            End Get
            Set
                Me.zorgtrajectnummerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Plain String, so any XML content is sent escaped as text.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property BeoordelingscriteriaPrestatieXML() As String
            Get
                Return Me.beoordelingscriteriaPrestatieXMLField
            End Get
            Set
                Me.beoordelingscriteriaPrestatieXMLField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class VerwijzerType
        
        Private zorgverlenerField As ZorgverlenerType
        
        Private instantieField As InstantieType
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Zorgverlener() As ZorgverlenerType
            Get
                Return Me.zorgverlenerField
            End Get
            Set
                Me.zorgverlenerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Instantie() As InstantieType
            Get
                Return Me.instantieField
            End Get
            Set
                Me.instantieField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class ZorgverlenerType
        
        Private aGBField As AGB
        
        Public Property AGB() As AGB
            Get
                Return Me.aGBField
            End Get
            Set
                Me.aGBField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class AGB
        
        ''' <summary>
        ''' Integer, so leading zeros cannot be kept. For example, a code written as 01234567 is
        ''' sent as 1234567.
        ''' </summary>
        Private agbCodeField As Integer
        
        ''' <summary>
        ''' If never set, this holds the enum's first member, Praktijk, because an enum field
        ''' defaults to 0.
        ''' </summary>
        Private agbTypeField As AgbType
        
        Public Property AgbCode() As Integer
            Get
                Return Me.agbCodeField
            End Get
            Set
                Me.agbCodeField = value
            End Set
        End Property
        
        Public Property AgbType() As AgbType
            Get
                Return Me.agbTypeField
            End Get
            Set
                Me.agbTypeField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class InstantieType
        
        Private aGBField As AGB
        
        Public Property AGB() As AGB
            Get
                Return Me.aGBField
            End Get
            Set
                Me.aGBField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class UitvoerderType
        
        Private zorgverlenerField As ZorgverlenerType
        
        Private instantieField As InstantieType
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Zorgverlener() As ZorgverlenerType
            Get
                Return Me.zorgverlenerField
            End Get
            Set
                Me.zorgverlenerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Instantie() As InstantieType
            Get
                Return Me.instantieField
            End Get
            Set
                Me.instantieField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class Emailadres
        
        ''' <summary>
        ''' Carries no IsNullable attribute, so a Nothing address leaves the element out.
        ''' </summary>
        Private adresField As String
        
        Public Property Adres() As String
            Get
                Return Me.adresField
            End Get
            Set
                Me.adresField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Class AanvragerType
        
        Private instantieField As InstantieType
        
        Private zorgverlenerField As ZorgverlenerType
        
        Private emailadressenField() As Emailadres
        
        Public Property Instantie() As InstantieType
            Get
                Return Me.instantieField
            End Get
            Set
                Me.instantieField = value
            End Set
        End Property
        
        Public Property Zorgverlener() As ZorgverlenerType
            Get
                Return Me.zorgverlenerField
            End Get
            Set
                Me.zorgverlenerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
         System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public Property Emailadressen() As Emailadres()
            Get
                Return Me.emailadressenField
            End Get
            Set
                Me.emailadressenField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the IsAlive outcome delivered to IsAliveCompleted. Its results array follows the same
    ''' layout as the synchronous call: the flag at index 0 and Reason at index 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsAliveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion callback, can
        ''' create these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws if the call failed or was cancelled: a TargetInvocationException wrapping
                ' Error, or an InvalidOperationException on cancellation. This happens before the
                ' array is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property Reason() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guard as Result, so reading Reason after a failed call throws instead of
                ' returning Nothing.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the InstromenAanvraag outcome delivered to InstromenAanvraagCompleted, with the
    ''' returned id at index 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InstromenAanvraagCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                ' Same guard as in IsAliveCompletedEventArgs: an error or cancellation
                ' throws before the id is read.
                Me.RaiseExceptionIfNecessary
                ' This is the same InstroomId value that the synchronous InstromenAanvraag
                ' returns.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' XmlSerializer writes the member name as text, so renaming a member changes the value sent.
    ''' An unknown name in a response fails deserialization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.vecozo.nl/types/machtigingen/zorgverlener/instroomservice/v1")>  _
    Public Enum AgbType
        
        Praktijk
        
        Zorgverlener
    End Enum
    
    ''' <summary>
    ''' The handler signature for IsAliveCompleted; the sender is the proxy instance that raised it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub IsAliveCompletedEventHandler(ByVal sender As Object, ByVal e As IsAliveCompletedEventArgs)
    
    ''' <summary>
    ''' The handler signature for InstromenAanvraagCompleted, receiving the typed arguments that
    ''' carry the returned id.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub InstromenAanvraagCompletedEventHandler(ByVal sender As Object, ByVal e As InstromenAanvraagCompletedEventArgs)
End Namespace
