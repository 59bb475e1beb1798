' Carries two lists side by side, failed order lines and SMSOrder objects, both set once by the
' constructor and exposed through read-only properties.
Imports System.Collections.Generic

Namespace Data

Public Class SMSCompanyOrderSplitterResult

#Region "Member Variables"
    Private _FailedItems As List(Of SMSOrderFailedItem)
    Private _Orders As List(Of SMSOrder)
#End Region

    Public ReadOnly Property FailedItems() As List(Of SMSOrderFailedItem)
        Get
            Return Me._FailedItems
        End Get
    End Property

    Public ReadOnly Property Orders() As List(Of SMSOrder)
        Get
            Return Me._Orders
        End Get
    End Property

    ''' <summary>
    ''' Keeps the passed list references rather than copies, and checks neither, so either may be
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal lstFailedItems As List(Of SMSOrderFailedItem), ByVal lstOrders As List(Of SMSOrder))
        _FailedItems = lstFailedItems
        _Orders = lstOrders
    End Sub

End Class

End Namespace
