Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization

Namespace ADirectory
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuarioRequest
        
        ''' <summary>
        ''' Because the contract is unwrapped, this Body element is the whole SOAP body, so its name
        ''' and namespace are what the service reads as the ValidaUsuario call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuarioRequestBody
        
        ''' <summary>
        ''' Body is left Nothing here, so a caller using this constructor must assign it before
        ''' sending, as the ValidaUsuario wrapper in ADirectorySoapClient does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Body holds the caller's instance by reference, so changes made to that object after
        ''' construction are still seen when the message is sent.
        ''' </summary>
        Public Sub New(ByVal Body As ValidaUsuarioRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuarioRequestBody
        
        ''' <summary>
        ''' Order fixes User1 before Password on the wire, and EmitDefaultValue:=false drops either
        ''' element when its value is Nothing rather than sending it empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public User1 As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Password As String
        
        ''' <summary>
        ''' Both fields start as Nothing, so a body sent without setting them goes out with no User1
        ''' or Password elements at all.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal User1 As String, ByVal Password As String)
            MyBase.New
            Me.User1 = User1
            Me.Password = Password
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuarioResponse
        
        ''' <summary>
        ''' The reply is matched against this element name; a different name in the service's answer
        ''' leaves Body unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuarioResponse", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuarioResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a response be built around an existing body, keeping that same instance rather than
        ''' a copy.
        ''' </summary>
        Public Sub New(ByVal Body As ValidaUsuarioResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuarioResponseBody
        
        ''' <summary>
        ''' A string result; if the reply omits this element, deserialization leaves it Nothing
        ''' rather than an empty string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ValidaUsuarioResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ValidaUsuarioResult As String)
            MyBase.New
            Me.ValidaUsuarioResult = ValidaUsuarioResult
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_WebRequest
        
        ''' <summary>
        ''' This element name is what identifies the web variant of the check to the service, as
        ''' opposed to the plain ValidaUsuario call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario_Web", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuario_WebRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The body is stored as given; nothing here checks it for Nothing.
        ''' </summary>
        Public Sub New(ByVal Body As ValidaUsuario_WebRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_WebRequestBody
        
        ''' <summary>
        ''' The user is sent as a base object rather than as name and password strings, and a
        ''' Nothing User is left out of the message by EmitDefaultValue:=false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public User As base
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal User As base)
            MyBase.New
            Me.User = User
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class base
        
        ''' <summary>
        ''' base declares no data members of its own here, so an instance of it carries no fields
        ''' onto the wire.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_WebResponse
        
        ''' <summary>
        ''' The web variant's reply must use this element name and namespace for Body to be filled
        ''' in.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario_WebResponse", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuario_WebResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ValidaUsuario_WebResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_WebResponseBody
        
        ''' <summary>
        ''' Like the plain check, the web check's outcome comes back as a string and is Nothing when
        ''' the element is absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ValidaUsuario_WebResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the result string unchanged, with no trimming or check for Nothing.
        ''' </summary>
        Public Sub New(ByVal ValidaUsuario_WebResult As String)
            MyBase.New
            Me.ValidaUsuario_WebResult = ValidaUsuario_WebResult
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_ERPRequest
        
        ''' <summary>
        ''' The ERP variant is told apart from the plain check only by this body element name, since
        ''' its body fields are the same.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario_ERP", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuario_ERPRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ValidaUsuario_ERPRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_ERPRequestBody
        
        ''' <summary>
        ''' Same layout as ValidaUsuarioRequestBody: User1 at order 0, omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public User1 As String
        
        ''' <summary>
        ''' Password follows User1 at order 1, and is also dropped from the message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Password As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal User1 As String, ByVal Password As String)
            MyBase.New
            Me.User1 = User1
            Me.Password = Password
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_ERPResponse
        
        ''' <summary>
        ''' Body is filled only when the reply element matches this name and namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario_ERPResponse", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuario_ERPResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ValidaUsuario_ERPResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ObtenerUsuario_ADResponseBody
        
        ''' <summary>
        ''' The looked-up value comes back as a single string, and stays Nothing when the service
        ''' sends no result element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ObtenerUsuario_ADResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Keeps the result as passed; no parsing of its contents happens in this class.
        ''' </summary>
        Public Sub New(ByVal ObtenerUsuario_ADResult As String)
            MyBase.New
            Me.ObtenerUsuario_ADResult = ObtenerUsuario_ADResult
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ValidaUsuario_ERPResponseBody
        
        ''' <summary>
        ''' With no EmitDefaultValue setting, a result of 0 is still written to the message. If the
        ''' element is missing from a response, this field keeps its default of 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public ValidaUsuario_ERPResult As Integer
        
        ''' <summary>
        ''' ValidaUsuario_ERPResult starts at 0 here, the same value the field keeps when a response
        ''' lacks the element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a caller build a body with a known Integer result, for example 1, without going
        ''' through the service.
        ''' </summary>
        Public Sub New(ByVal ValidaUsuario_ERPResult As Integer)
            MyBase.New
            Me.ValidaUsuario_ERPResult = ValidaUsuario_ERPResult
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ObtenerUsuario_ADRequest
        
        ''' <summary>
        ''' With IsWrapped:=false, this Name and Namespace form the body element on the wire. They
        ''' must match what the service expects, so renaming them breaks calls.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ObtenerUsuario_AD", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ObtenerUsuario_ADRequestBody
        
        ''' <summary>
        ''' Body starts as Nothing; ObtenerUsuario_AD in the client sets it before the call.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Wraps an already built body, keeping the same instance.
        ''' </summary>
        Public Sub New(ByVal Body As ObtenerUsuario_ADRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ObtenerUsuario_ADRequestBody
        
        ''' <summary>
        ''' EmitDefaultValue:=false means a Nothing User1 is left out of the message entirely rather
        ''' than sent as a nil element, so the service sees no user field at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public User1 As String
        
        ''' <summary>
        ''' User1 starts as Nothing, which would send a request with no user element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the user name as given; no trimming or empty-string check happens here.
        ''' </summary>
        Public Sub New(ByVal User1 As String)
            MyBase.New
            Me.User1 = User1
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class ObtenerUsuario_ADResponse
        
        ''' <summary>
        ''' Reading the response depends on this element name and namespace. If they differ from the
        ''' service's reply, Body is left Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ObtenerUsuario_ADResponse", Namespace:="http://tempuri.org/", Order:=0)>  _
        Public Body As ObtenerUsuario_ADResponseBody
        
        ''' <summary>
        ''' Body is Nothing until filled by deserialization or by the other constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes the caller's body instance directly.
        ''' </summary>
        Public Sub New(ByVal Body As ObtenerUsuario_ADResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class ADirectorySoapClient
        Inherits System.ServiceModel.ClientBase(Of wsmmmonitoreo.ADirectory.ADirectorySoap)
        Implements wsmmmonitoreo.ADirectory.ADirectorySoap
        
        ''' <summary>
        ''' This uses the only endpoint configured for this contract. If the configuration defines
        ''' several, ClientBase throws and a named overload is needed.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Picks one named endpoint from configuration, which is the way to choose among
            ' several endpoints for this contract.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The address given here replaces the one in the named endpoint configuration, while the
        ''' binding still comes from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Accepts an EndpointAddress, which can carry identity and headers as well as the URI,
            ' instead of a plain address string.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This needs no configuration file, because the binding and address are both supplied by
        ''' the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Each interface member passes the request message straight to Channel, the typed proxy
        ''' that ClientBase builds from this client's endpoint; the public string overloads below
        ''' wrap these members.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ValidaUsuario(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuarioRequest) As wsmmmonitoreo.ADirectory.ValidaUsuarioResponse Implements wsmmmonitoreo.ADirectory.ADirectorySoap.ValidaUsuario
            ' Service faults and transport failures surface from this call as exceptions, not as
            ' return values.
            Return MyBase.Channel.ValidaUsuario(request)
        End Function
        
        ''' <summary>
        ''' Builds the request around the two strings, sends it through the interface member, and
        ''' unwraps the string result; for example ValidaUsuario("u1", "p1") sends User1 "u1" and
        ''' Password "p1" and returns whatever string the service puts in ValidaUsuarioResult.
        ''' </summary>
        Public Function ValidaUsuario(ByVal User1 As String, ByVal Password As String) As String
            Dim inValue As wsmmmonitoreo.ADirectory.ValidaUsuarioRequest = New wsmmmonitoreo.ADirectory.ValidaUsuarioRequest()
            ' The body must be created before its fields are set, because the request's
            ' parameterless constructor leaves Body as Nothing.
            inValue.Body = New wsmmmonitoreo.ADirectory.ValidaUsuarioRequestBody()
            inValue.Body.User1 = User1
            inValue.Body.Password = Password
            ' The call goes through the interface so it reaches the implementing member whatever
            ' its name in this class, as with the renamed _Web and _AD members.
            Dim retVal As wsmmmonitoreo.ADirectory.ValidaUsuarioResponse = CType(Me,wsmmmonitoreo.ADirectory.ADirectorySoap).ValidaUsuario(inValue)
            ' If the reply carries no body, retVal.Body is Nothing and reading the result throws
            ' NullReferenceException.
            Return retVal.Body.ValidaUsuarioResult
        End Function
        
        ''' <summary>
        ''' The Implements clause binds this differently named member to
        ''' ADirectorySoap.ValidaUsuario_Web, leaving the public name ValidaUsuario_Web to the
        ''' wrapper that takes a base user.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ADirectory_ADirectorySoap_ValidaUsuario_Web(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuario_WebRequest) As wsmmmonitoreo.ADirectory.ValidaUsuario_WebResponse Implements wsmmmonitoreo.ADirectory.ADirectorySoap.ValidaUsuario_Web
            ' Passes the message through unchanged; any service fault or transport error is raised
            ' from here as an exception.
            Return MyBase.Channel.ValidaUsuario_Web(request)
        End Function
        
        ''' <summary>
        ''' Sends one base object as the user and returns the web check's string result, following
        ''' the same build, send and unwrap steps as ValidaUsuario.
        ''' </summary>
        Public Function ValidaUsuario_Web(ByVal User As wsmmmonitoreo.ADirectory.base) As String
            Dim inValue As wsmmmonitoreo.ADirectory.ValidaUsuario_WebRequest = New wsmmmonitoreo.ADirectory.ValidaUsuario_WebRequest()
            inValue.Body = New wsmmmonitoreo.ADirectory.ValidaUsuario_WebRequestBody()
            ' The base instance is sent as given, with no copy or check made here.
            inValue.Body.User = User
            ' Routing through the interface reaches the renamed
            ' ADirectory_ADirectorySoap_ValidaUsuario_Web member above.
            Dim retVal As wsmmmonitoreo.ADirectory.ValidaUsuario_WebResponse = CType(Me,wsmmmonitoreo.ADirectory.ADirectorySoap).ValidaUsuario_Web(inValue)
            ' The reply's Body is read with no check here either, so a reply without a body throws
            ' instead of returning Nothing.
            Return retVal.Body.ValidaUsuario_WebResult
        End Function
        
        ''' <summary>
        ''' This member and the Integer-returning wrapper share the name ValidaUsuario_ERP and are
        ''' told apart by their parameter lists, one request message versus two strings.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ValidaUsuario_ERP(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPRequest) As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPResponse Implements wsmmmonitoreo.ADirectory.ADirectorySoap.ValidaUsuario_ERP
            ' Faults and communication errors are thrown from this call rather than mapped to a
            ' result value.
            Return MyBase.Channel.ValidaUsuario_ERP(request)
        End Function
        
        ''' <summary>
        ''' This variant returns an Integer, unlike the plain and web checks, which return strings.
        ''' </summary>
        Public Function ValidaUsuario_ERP(ByVal User1 As String, ByVal Password As String) As Integer
            ' The request is built the same way as for ValidaUsuario; only the message types and
            ' element names differ.
            Dim inValue As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPRequest = New wsmmmonitoreo.ADirectory.ValidaUsuario_ERPRequest()
            inValue.Body = New wsmmmonitoreo.ADirectory.ValidaUsuario_ERPRequestBody()
            inValue.Body.User1 = User1
            inValue.Body.Password = Password
            ' Goes through the interface to reach the message-based overload rather than recursing
            ' into this two-string overload.
            Dim retVal As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPResponse = CType(Me,wsmmmonitoreo.ADirectory.ADirectorySoap).ValidaUsuario_ERP(inValue)
            ' Returns the Integer as received, so a 0 here may come from the service or from a
            ' reply that lacked the element.
            Return retVal.Body.ValidaUsuario_ERPResult
        End Function
        
        ''' <summary>
        ''' Bound by Implements to ADirectorySoap.ObtenerUsuario_AD under another name, so the
        ''' public ObtenerUsuario_AD can be the one-string wrapper below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ADirectory_ADirectorySoap_ObtenerUsuario_AD(ByVal request As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADRequest) As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADResponse Implements wsmmmonitoreo.ADirectory.ADirectorySoap.ObtenerUsuario_AD
            ' The response message is returned untouched; unwrapping its Body is left to the
            ' caller or the wrapper.
            Return MyBase.Channel.ObtenerUsuario_AD(request)
        End Function
        
        ''' <summary>
        ''' A Nothing User1 is sent with the user element left out, as set on
        ''' ObtenerUsuario_ADRequestBody.
        ''' </summary>
        Public Function ObtenerUsuario_AD(ByVal User1 As String) As String
            ' Takes a single user name and returns the service's string for it, using the same
            ' request, call and unwrap sequence as the other wrappers.
            Dim inValue As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADRequest = New wsmmmonitoreo.ADirectory.ObtenerUsuario_ADRequest()
            inValue.Body = New wsmmmonitoreo.ADirectory.ObtenerUsuario_ADRequestBody()
            inValue.Body.User1 = User1
            ' The interface cast reaches ADirectory_ADirectorySoap_ObtenerUsuario_AD, which
            ' forwards to Channel.
            Dim retVal As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADResponse = CType(Me,wsmmmonitoreo.ADirectory.ADirectorySoap).ObtenerUsuario_AD(inValue)
            ' A reply without a Body throws here, while a Body without a result element gives
            ' Nothing.
            Return retVal.Body.ObtenerUsuario_ADResult
        End Function
    End Class
End Namespace
