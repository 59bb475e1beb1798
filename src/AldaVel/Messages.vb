Option Strict On
Option Explicit On


Namespace AldaVel
    
    ''' <summary>
    ''' The service's string array. Each item travels as an element named string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString", [Namespace]:="http://tempuri.org/", ItemName:="string"),  _
     System.SerializableAttribute()>  _
    Friend Class ArrayOfString
        Inherits System.Collections.Generic.List(Of String)
    End Class
    
    ''' <summary>
    ''' Request message for the GetChallenge operation. With IsWrapped false, no wrapper element is
    ''' added, so the Body member's own element is the whole message body. That element is named
    ''' GetChallenge, in the contract namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetChallengeRequest
        
        ''' <summary>
        ''' The only body member, so Order 0 simply puts it first. It is written as the GetChallenge
        ''' element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChallenge", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetChallengeRequestBody
        
        ''' <summary>
        ''' Leaves Body as Nothing until a caller assigns it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the given body as it is. A Nothing argument leaves the message with no body
        ''' object.
        ''' </summary>
        Public Sub New(ByVal Body As GetChallengeRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' This data contract has no members, so the GetChallenge element carries no input values.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Friend Class GetChallengeRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Response message. As with the request, IsWrapped false makes the GetChallengeResponse
    ''' element the entire message body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetChallengeResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChallengeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetChallengeResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetChallengeResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Friend Class GetChallengeResponseBody
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing result is left out of the serialized XML rather
        ''' than written as a nil element. When a message is read, a missing element leaves the
        ''' field Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetChallengeResult As Challenge
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetChallengeResult As Challenge)
            MyBase.New
            Me.GetChallengeResult = GetChallengeResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for the Receive operation. It is unwrapped like GetChallengeRequest, so its
    ''' Body is written directly as the Receive element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class ReceiveRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Receive", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ReceiveRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ReceiveRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Response message for Receive. Its body element is ReceiveResponse, and that element holds
    ''' the UploadResult.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class ReceiveResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ReceiveResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ReceiveResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ReceiveResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Friend Class ReceiveResponseBody
        
        ''' <summary>
        ''' Follows the same rule as GetChallengeResult. A Nothing UploadResult is omitted when
        ''' serialized, and a missing element leaves the field Nothing when read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ReceiveResult As UploadResult
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Wraps an existing result. Pass the new body to the ReceiveResponse constructor to build
        ''' the full response message.
        ''' </summary>
        Public Sub New(ByVal ReceiveResult As UploadResult)
            MyBase.New
            Me.ReceiveResult = ReceiveResult
        End Sub
    End Class
End Namespace
