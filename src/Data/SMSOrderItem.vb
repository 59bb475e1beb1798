' Holds one order line's product, quantity, price and picking data as a serializable data contract
' that notifies listeners of changes. Most setters go through SetValue, which stores the value and
' raises PropertyChanged only when it differs. The WeightBased, AccuracyDigits and Taxable setters
' assign directly and raise nothing. The read-only totals form a chain that is recomputed on every
' read: SuppliedQuantity picks the weight or the count, LineTotalExTax multiplies by the price,
' LineTotalTax applies the tax rate and LineTotalIncTax adds the two. The totals stay Nothing
' until WeightBased, the matching picked value and, for tax, Taxable are set.
Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace Data

    <Serializable(), DebuggerStepThrough(), DataContract(Name:="SMSOrderItem", [Namespace]:="http://valtatia.com/SMSOrders/Data")>
    Public Class SMSOrderItem
        Implements INotifyPropertyChanged

        Public Sub New()

            m_strItemType = String.Empty
            m_strItemNotes = String.Empty
            m_intSpotlessLineNum = -1

        End Sub

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Private m_intProductID As Integer = -1
        Private m_strProductCode As String
        Private m_strProductDescription As String
        Private m_strItemType As String
        Private m_decQty As Decimal
        Private m_strItemNotes As String
        Private m_decPriceExTax As Decimal
        Private m_intSpotlessLineNum As Integer
        Private m_blnHasBeenPicked As Boolean
        ''' <summary>
        ''' Nothing means no picked count or weight has been recorded, and SuppliedQuantity then
        ''' returns Nothing.
        ''' </summary>
        Private m_decPickedCount As Decimal?
        Private m_decPickedWeight As Decimal?
        Private m_strPriceChangeReason As String
        Private m_intOrderDetailsID As Integer?
        ''' <summary>
        ''' Nullable, so a line can be neither weight- nor count-based; while it is Nothing,
        ''' SuppliedQuantity and every total derived from it return Nothing.
        ''' </summary>
        Private m_blnWeightBased As Boolean?
        Private m_OrdersDetailOnlineLineID As String
        Private m_intAccuracyDigits As Integer?
        Private m_blnTaxable As Boolean?
        Private m_strExternalOrderLineID As String

        <DataMember()> Public Property ProductID() As Integer
            Get
                Return m_intProductID
            End Get
            Set(value As Integer)
                SetValue(m_intProductID, value, NameOf(ProductID))
            End Set
        End Property

        <DataMember()> Public Property ProductCode() As String
            Get
                Return m_strProductCode
            End Get
            Set(value As String)
                SetValue(m_strProductCode, value, NameOf(ProductCode))
            End Set
        End Property

        <DataMember()> Public Property ProductDescription() As String
            Get
                Return m_strProductDescription
            End Get
            Set(value As String)
                SetValue(m_strProductDescription, value, NameOf(ProductDescription))
            End Set
        End Property

        <DataMember()> Public Property ItemType() As String
            Get
                Return m_strItemType
            End Get
            Set(value As String)
                SetValue(m_strItemType, value, NameOf(ItemType))
            End Set
        End Property

        <DataMember()> Public Property Qty() As Decimal
            Get
                Return m_decQty
            End Get
            Set(value As Decimal)
                SetValue(m_decQty, value, NameOf(Qty))
            End Set
        End Property

        <DataMember()> Public Property ItemNotes() As String
            Get
                Return m_strItemNotes
            End Get
            Set(value As String)
                SetValue(m_strItemNotes, value, NameOf(ItemNotes))
            End Set
        End Property

        <DataMember()> Public Property PriceExTax() As Decimal
            Get
                Return m_decPriceExTax
            End Get
            Set(value As Decimal)
                SetValue(m_decPriceExTax, value, NameOf(PriceExTax))
            End Set
        End Property

        <DataMember()> Public Property SpotlessLineNum() As Integer
            Get
                Return m_intSpotlessLineNum
            End Get
            Set(value As Integer)
                SetValue(m_intSpotlessLineNum, value, NameOf(SpotlessLineNum))
            End Set
        End Property

        <DataMember()> Public Property HasBeenPicked() As Boolean
            Get
                Return m_blnHasBeenPicked
            End Get
            Set(value As Boolean)
                SetValue(m_blnHasBeenPicked, value, NameOf(HasBeenPicked))
            End Set
        End Property

        <DataMember()> Public Property PickedCount() As Decimal?
            Get
                Return m_decPickedCount
            End Get
            Set(value As Decimal?)
                SetValue(m_decPickedCount, value, NameOf(PickedCount))
            End Set
        End Property

        <DataMember()> Public Property PickedWeight() As Decimal?
            Get
                Return m_decPickedWeight
            End Get
            Set(value As Decimal?)
                SetValue(m_decPickedWeight, value, NameOf(PickedWeight))
            End Set
        End Property

        <DataMember()> Public Property PriceChangeReason() As String
            Get
                Return m_strPriceChangeReason
            End Get
            Set(value As String)
                SetValue(m_strPriceChangeReason, value, NameOf(PriceChangeReason))
            End Set
        End Property

        <DataMember()> Public Property OrderDetailsID() As Integer?
            Get
                Return m_intOrderDetailsID
            End Get
            Set(value As Integer?)
                SetValue(m_intOrderDetailsID, value, NameOf(OrderDetailsID))
            End Set
        End Property

        <DataMember()> Public Property WeightBased() As Boolean?
            Get
                Return m_blnWeightBased
            End Get
            Set(value As Boolean?)
                m_blnWeightBased = value
            End Set
        End Property

        <DataMember()> Public Property AccuracyDigits() As Integer?
            Get
                Return m_intAccuracyDigits
            End Get
            Set(value As Integer?)
                m_intAccuracyDigits = value
            End Set
        End Property

        <DataMember()> Public Property Taxable() As Boolean?
            Get
                Return m_blnTaxable
            End Get
            Set(value As Boolean?)
                m_blnTaxable = value
            End Set
        End Property

        ''' <summary>
        ''' Computed on each read and never announced through PropertyChanged, so bound listeners
        ''' have to re-read it after the picked values, price or flags change.
        ''' </summary>
        <DataMember()> Public ReadOnly Property SuppliedQuantity() As Decimal?
            Get
                ' Comparing a Nothing Boolean? with True yields Nothing, which If treats as false,
                ' so an unset WeightBased falls through both branches to Nothing. A weight-based
                ' line ignores PickedCount and a count-based line ignores PickedWeight.
                If m_blnWeightBased = True Then
                    If m_decPickedWeight IsNot Nothing Then
                        ' Rounds to AccuracyDigits places, defaulting to 3: 1.23456 with no digits
                        ' set gives 1.235. Math.Round on Decimal uses banker's rounding, so an
                        ' exact midpoint such as 1.2345 gives 1.234.
                        Return Math.Round(m_decPickedWeight.Value, m_intAccuracyDigits.GetValueOrDefault(3))
                    End If
                End If
                If m_blnWeightBased = False Then
                    If m_decPickedCount IsNot Nothing Then
                        ' Count-based quantities are returned unrounded.
                        Return m_decPickedCount
                    End If
                End If
                Return Nothing
            End Get
        End Property

        <DataMember()> Public ReadOnly Property LineTotalExTax() As Decimal?
            Get
                Dim decSuppliedQuantity As Decimal? = SuppliedQuantity
                If decSuppliedQuantity IsNot Nothing Then
                    ' Example: 1.235 supplied at a price of 4.99 gives 6.16265, returned as 6.16.
                    Return Math.Round(decSuppliedQuantity.Value * m_decPriceExTax, 2)
                End If
                Return Nothing
            End Get
        End Property

        <DataMember()> Public ReadOnly Property LineTotalTax() As Decimal?
            Get
                Dim decLineTotalExTax As Decimal? = LineTotalExTax
                If decLineTotalExTax IsNot Nothing AndAlso m_blnTaxable IsNot Nothing Then
                    ' Tax is a flat 10% when Taxable is True and zero when it is False; an unset
                    ' Taxable gives Nothing rather than zero. Continuing the example, 6.16 x 0.1 =
                    ' 0.616, which rounds to 0.62.
                    Return Math.Round(decLineTotalExTax.Value * If(m_blnTaxable.Value, 0.1D, 0.0D), 2)
                End If
                Return Nothing
            End Get
        End Property

        <DataMember()> Public ReadOnly Property LineTotalIncTax() As Decimal?
            Get
                Dim decLineTotalExTax As Decimal? = LineTotalExTax
                Dim decLineTotalTax As Decimal? = LineTotalTax
                If decLineTotalExTax IsNot Nothing AndAlso decLineTotalTax IsNot Nothing Then
                    ' Adds the already rounded parts, so the inclusive total always equals ex-tax
                    ' plus tax exactly: 6.16 + 0.62 = 6.78. Each read recomputes SuppliedQuantity
                    ' twice, once through each part.
                    Return decLineTotalExTax + decLineTotalTax
                End If
                Return Nothing
            End Get
        End Property

        <DataMember()> Public Property OrdersDetailOnlineLineID() As String
            Get
                Return m_OrdersDetailOnlineLineID
            End Get
            Set(value As String)
                SetValue(m_OrdersDetailOnlineLineID, value, NameOf(OrdersDetailOnlineLineID))
            End Set
        End Property

        ''' <summary>
        ''' Has no DataMember attribute, so the data contract serializer leaves it out while
        ''' including the other marked properties.
        ''' </summary>
        Public Property ExternalOrderLineID() As String
            Get
                Return m_strExternalOrderLineID
            End Get
            Set(value As String)
                SetValue(m_strExternalOrderLineID, value, NameOf(ExternalOrderLineID))
            End Set
        End Property

        Public Function Clone() As SMSOrderItem

            Dim soiRetVal As New SMSOrderItem

            soiRetVal.m_intProductID = Me.m_intProductID
            soiRetVal.m_strProductCode = Me.m_strProductCode
            soiRetVal.m_strItemType = Me.m_strItemType
            soiRetVal.m_decQty = Me.m_decQty
            soiRetVal.m_strItemNotes = Me.m_strItemNotes
            soiRetVal.m_decPriceExTax = Me.m_decPriceExTax
            soiRetVal.m_intSpotlessLineNum = Me.m_intSpotlessLineNum
            soiRetVal.m_strPriceChangeReason = Me.m_strPriceChangeReason
            soiRetVal.m_intOrderDetailsID = Me.m_intOrderDetailsID
            soiRetVal.m_strExternalOrderLineID = Me.m_strExternalOrderLineID

            Return soiRetVal
        End Function

        Public Overrides Function ToString() As String

            ' Gives product ID, quantity and code, then the price in the current culture's
            ' currency format. For example, ID 12, Qty 3 and code ABC give "12: 3 x ABC @ "
            ' followed by the formatted price.
            Return String.Format("{0}: {1} x {2} @ {3:C}", m_intProductID, m_decQty, m_strProductCode, m_decPriceExTax)
        End Function

        ''' <summary>
        ''' Protected so derived classes can raise notifications without going through SetValue.
        ''' </summary>
        Protected Sub RaisePropertyChanged(strProperty As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
        End Sub

        ''' <summary>
        ''' Lets ProductResolver fill in the description from the SMS product while still raising
        ''' PropertyChanged for ProductDescription.
        ''' </summary>
        Friend Sub SetProductDescription(strProductDescription As String)

            SetValue(m_strProductDescription, strProductDescription, NameOf(ProductDescription))

        End Sub

        ''' <summary>
        ''' Takes the backing field ByRef so one generic helper serves every property type; returns
        ''' True only when the stored value was replaced.
        ''' </summary>
        Protected Function SetValue(Of T)(ByRef tStore As T, tValue As T, strProperty As String) As Boolean

            ' Object.Equals treats two Nothing values as equal and compares by value, so setting
            ' the same string or number again raises nothing. Decimal equality ignores scale, so
            ' changing 1.0 to 1.00 keeps the stored 1.0 and stays silent.
            If Not Object.Equals(tStore, tValue) Then
                tStore = tValue
                RaisePropertyChanged(strProperty)
                Return True
            End If

            Return False
        End Function

    End Class

End Namespace
