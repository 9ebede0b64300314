Option Strict On
Option Explicit On


Namespace WebServiceEnvioUnico
    
''' <summary>
''' Request message for the consultarUsuario operation. IsWrapped places its members inside a single
''' consultarUsuario wrapper element rather than as separate body parts.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="consultarUsuario", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class consultarUsuarioRequest
    
    ''' <summary>
    ''' Order fixes each member's position in the message body, so changing these values changes the
    ''' format the service receives.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
    Public CodInstalacion As Integer
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
    Public nombre As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
    Public contraseña As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
    Public Usuario As Integer
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)>  _
    Public Pass As String
    
    ''' <summary>
    ''' The parameterless constructor lets the serializer create the object before filling the
    ''' public fields.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Copies the five arguments into the same-named fields, with Me. telling each field apart from
    ''' its parameter.
    ''' </summary>
    Public Sub New(ByVal CodInstalacion As Integer, ByVal nombre As String, ByVal contraseña As String, ByVal Usuario As Integer, ByVal Pass As String)
        MyBase.New
        Me.CodInstalacion = CodInstalacion
        Me.nombre = nombre
        Me.contraseña = contraseña
        Me.Usuario = Usuario
        Me.Pass = Pass
    End Sub
End Class

''' <summary>
''' Response message for the same operation, wrapped in a consultarUsuarioResponse element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="consultarUsuarioResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class consultarUsuarioResponse
    
    ''' <summary>
    ''' The Boolean outcome comes first, followed by nombre, contraseña and Usuario at body orders 1
    ''' to 3. Unlike the request, the response carries no CodInstalacion or Pass.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
    Public consultarUsuarioResult As Boolean
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
    Public nombre As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
    Public contraseña As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
    Public Usuario As Integer
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal consultarUsuarioResult As Boolean, ByVal nombre As String, ByVal contraseña As String, ByVal Usuario As Integer)
        MyBase.New
        Me.consultarUsuarioResult = consultarUsuarioResult
        Me.nombre = nombre
        Me.contraseña = contraseña
        Me.Usuario = Usuario
    End Sub
End Class

End Namespace
