' Defines a WCF service contract with four request/response operations, each taking one wrapped
' request message and returning one response message; a proxy or channel built on this interface
' sends each call as a SOAP message tagged with that operation's Action string.
Option Strict Off
Option Explicit On


Namespace ADirectory
    
    ''' <summary>
    ''' ConfigurationName is the name a client endpoint's contract setting must match to bind to
    ''' this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ADirectory.ADirectorySoap")>  _
    Public Interface ADirectorySoap
        
        ''' <summary>
        ''' A ReplyAction of * lets the reply carry any action header; every operation here uses it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ValidaUsuario", ReplyAction:="*")>  _
        Function ValidaUsuario(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuarioRequest) As wsmmmonitoreo.ADirectory.ValidaUsuarioResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ValidaUsuario_Web", ReplyAction:="*")>  _
        Function ValidaUsuario_Web(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuario_WebRequest) As wsmmmonitoreo.ADirectory.ValidaUsuario_WebResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ValidaUsuario_ERP", ReplyAction:="*")>  _
        Function ValidaUsuario_ERP(ByVal request As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPRequest) As wsmmmonitoreo.ADirectory.ValidaUsuario_ERPResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ObtenerUsuario_AD", ReplyAction:="*")>  _
        Function ObtenerUsuario_AD(ByVal request As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADRequest) As wsmmmonitoreo.ADirectory.ObtenerUsuario_ADResponse
    End Interface
    
End Namespace
