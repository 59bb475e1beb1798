Option Strict On
Option Explicit On


Namespace AldaVel
    
    ''' <summary>
    ''' ConfigurationName ties this contract to the client endpoint entry of that exact name in
    ''' configuration, so renaming either side breaks channel creation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AldaVel.SpotlessReceiveSoap")>  _
    Friend Interface SpotlessReceiveSoap
        
        ''' <summary>
        ''' Action sets the SOAP action header sent with the request, and ReplyAction "*" accepts a
        ''' reply carrying any action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetChallenge", ReplyAction:="*")>  _
        Function GetChallenge(ByVal request As GetChallengeRequest) As GetChallengeResponse
        
        ''' <summary>
        ''' The request and reply travel as whole message objects, so their fields are declared on
        ''' ReceiveRequest and ReceiveResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Receive", ReplyAction:="*")>  _
        Function Receive(ByVal request As ReceiveRequest) As ReceiveResponse
    End Interface
    
    ''' <summary>
    ''' A distinct type from Receiver_General.UploadErrorEnum despite identical members. Converting
    ''' between them needs an explicit cast or mapping.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="UploadErrorEnum")>  _
    Friend Enum UploadErrorEnum
        
        ''' <summary>
        ''' Without a Value, EnumMember puts the member name on the wire rather than the number, so
        ''' renaming a member changes the serialized text.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        GeneralFailure = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        AuthenticationFailure = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        PayloadAlreadyProcessed = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CustomerNotFound = 3
        
        ''' <summary>
        ''' A name received that matches no member here makes deserialization fail.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ProductNotFound = 4
    End Enum
End Namespace
