' Carries the reply of the challenge operation: two optional strings, a nonce and a challenge
' value, read from XML with unknown elements kept in ExtensionData and with PropertyChanged raised
' when a setter stores a new instance.
Option Strict On
Option Explicit On


Namespace Receiver_General
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Challenge", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class Challenge
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Skipped by the [Serializable] formatters; holds XML elements the contract does not
        ''' declare.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NonceField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ChallengeMemberField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With EmitDefaultValue:=false a Nothing nonce is omitted; having no Order, it is written
        ''' before Challenge.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Friend Property Nonce() As String
            Get
                Return Me.NonceField
            End Get
            Set
                ' Compares instances, so an equal string held in a new object still raises the
                ' event.
                If (Object.ReferenceEquals(Me.NonceField, value) <> true) Then
                    Me.NonceField = value
                    Me.RaisePropertyChanged("Nonce")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The XML element is named Challenge while the property is ChallengeMember, so renaming
        ''' the property leaves the wire format unchanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Name:="Challenge", EmitDefaultValue:=false, Order:=1)>  _
        Friend Property ChallengeMember() As String
            Get
                Return Me.ChallengeMemberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ChallengeMemberField, value) <> true) Then
                    Me.ChallengeMemberField = value
                    Me.RaisePropertyChanged("ChallengeMember")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The property name is passed as a literal string and must be kept in step with the
        ''' property's name.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
