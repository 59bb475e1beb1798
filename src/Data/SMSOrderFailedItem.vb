' Pairs one SMSOrderItem with a text reason for its failure; both values are fixed by the
' constructor and can only be read afterwards.
Namespace Data

Public Class SMSOrderFailedItem

#Region "Member variables"
    Private _OrderLine As SMSOrderItem
    Private _FailureReason As String
#End Region

    Public ReadOnly Property OrderLine() As SMSOrderItem
        Get
            Return Me._OrderLine
        End Get
    End Property

    Public ReadOnly Property FailureReason() As String
        Get
            Return Me._FailureReason
        End Get
    End Property


    ''' <summary>
    ''' Neither argument is checked, so Nothing is stored as given.
    ''' </summary>
    Public Sub New(ByVal soiItem As SMSOrderItem, ByVal strFailureReason As String)
        Me._OrderLine = soiItem
        Me._FailureReason = strFailureReason
    End Sub

End Class


End Namespace
