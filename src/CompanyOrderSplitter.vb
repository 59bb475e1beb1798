' Splits one SMS order into separate orders, one per target company, by matching each item's
' product against the filters configured for the ordering customer. The cached data is loaded once
' when the instance is created: active order groups keyed by source company, active group filters
' grouped per order group and sorted by priority, companies and products. A ProductResolver is
' built at the same time. Process first resolves products, then routes each item to the company of
' the first matching filter, or back to the customer. It then clones the order once per company
' that received items.
Imports Valtatia.SMSOrders.Data

Public Class CompanyOrderSplitter

	Private m_prResolver As ProductResolver

	''' <summary>
	''' Keyed by SourceCompanyID and filled through the indexer, so if two active groups share a
	''' source company, the one loaded last wins.
	''' </summary>
	Private m_dicCompanyOrderGroups As Dictionary(Of Integer, DbSmsCompanyOrderGroup) = New Dictionary(Of Integer, DbSmsCompanyOrderGroup)
	''' <summary>
	''' Keyed by CompanyOrderGroupID; each list is sorted ascending by CompanyOrderGroupPriority
	''' during initialization, and ApplyFilter depends on that order to pick the first match.
	''' </summary>
	Private m_dicCompanyOrderGroupFilters As Dictionary(Of Guid, List(Of DbSmsCompanyOrderGroupFilter)) = New Dictionary(Of Guid, List(Of DbSmsCompanyOrderGroupFilter))
	Private m_dicCompany As Dictionary(Of Integer, DbSmsCompany) = New Dictionary(Of Integer, DbSmsCompany)
	''' <summary>
	''' Products keyed by ProductID; an order item whose product is not in this cache is never
	''' filtered and stays with the ordering customer.
	''' </summary>
	Private m_dicProduct As Dictionary(Of Integer, DbSmsProduct) = New Dictionary(Of Integer, DbSmsProduct)

#Region " Public properties and methods "

	Public Property IgnoreInactiveProducts As Boolean
	''' <summary>
	''' When False, any failed item from product resolution stops the split and Process returns only
	''' the failed items; when True, the failed items are still returned alongside the split orders.
	''' </summary>
	Public Property IgnoreFailedItems As Boolean

	Public Shared Function Create(scPcsConnection As SqlClient.SqlConnection, scSmsConneciton As SqlClient.SqlConnection) As CompanyOrderSplitter
		Dim cos As CompanyOrderSplitter = New CompanyOrderSplitter
		cos.Initialize(scPcsConnection, Nothing, scSmsConneciton, Nothing)
		Return cos
	End Function

	Public Shared Function Create(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, scSmsConneciton As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As CompanyOrderSplitter
		Dim cos As CompanyOrderSplitter = New CompanyOrderSplitter
		cos.Initialize(scPcsConnection, stPcsTransaction, scSmsConneciton, stSmsTransaction)
		Return cos
	End Function

	''' <summary>
	''' Async counterpart of Create, needed because a constructor cannot await InitializeAsync.
	''' </summary>
	Public Shared Async Function CreateAsync(scPcsConnection As SqlClient.SqlConnection, scSmsConneciton As SqlClient.SqlConnection) As Task(Of CompanyOrderSplitter)
		Dim cos As CompanyOrderSplitter = New CompanyOrderSplitter
		Await cos.InitializeAsync(scPcsConnection, Nothing, scSmsConneciton, Nothing)
		Return cos
	End Function

	Public Shared Async Function CreateAsync(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, scSmsConneciton As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As Task(Of CompanyOrderSplitter)
		Dim cos As CompanyOrderSplitter = New CompanyOrderSplitter
		Await cos.InitializeAsync(scPcsConnection, stPcsTransaction, scSmsConneciton, stSmsTransaction)
		Return cos
	End Function

	''' <summary>
	''' Kept private so the factory methods can construct an empty instance and then run the
	''' synchronous or asynchronous initialization themselves.
	''' </summary>
	Private Sub New()

	End Sub

	Public Sub New(scPcsConnection As SqlClient.SqlConnection, scSmsConneciton As SqlClient.SqlConnection)
		Initialize(scPcsConnection, Nothing, scSmsConneciton, Nothing)
	End Sub

	Public Sub New(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, scSmsConneciton As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction)
		Initialize(scPcsConnection, stPcsTransaction, scSmsConneciton, stSmsTransaction)
	End Sub


	''' <summary>
	''' Fills every cache from the SMS connection; the PCS connection and transaction go only to the
	''' ProductResolver. Nothing is reloaded later, so database changes made after this call are not
	''' seen by Process.
	''' </summary>
	Private Sub Initialize(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, scSmsConneciton As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction)

		m_prResolver = ProductResolver.Create(scPcsConnection, stPcsTransaction, scSmsConneciton, stSmsTransaction)

		'init order group list
		For Each dcog As DbSmsCompanyOrderGroup In DbSmsCompanyOrderGroup.LoadAllActive(scSmsConneciton, stSmsTransaction)
			' Indexer assignment overwrites duplicate keys instead of throwing as Dictionary.Add
			' would.
			m_dicCompanyOrderGroups(dcog.SourceCompanyID) = dcog
		Next
		'init order group filters
		For Each dcogf As DbSmsCompanyOrderGroupFilter In DbSmsCompanyOrderGroupFilter.LoadAllActive(scSmsConneciton, stSmsTransaction)
			If m_dicCompanyOrderGroupFilters.ContainsKey(dcogf.CompanyOrderGroupID) Then
				m_dicCompanyOrderGroupFilters(dcogf.CompanyOrderGroupID).Add(dcogf)
			Else
				m_dicCompanyOrderGroupFilters(dcogf.CompanyOrderGroupID) = New List(Of DbSmsCompanyOrderGroupFilter) From {dcogf}
			End If
		Next
		'order filters by priority
		For Each kvp As KeyValuePair(Of Guid, List(Of DbSmsCompanyOrderGroupFilter)) In m_dicCompanyOrderGroupFilters
			' Sorting happens only after all filters are grouped; for example, priorities 3, 1, 2
			' become 1, 2, 3. List.Sort is not stable, so filters with equal priority may be tried
			' in any order.
			kvp.Value.Sort(Function(l As DbSmsCompanyOrderGroupFilter, r As DbSmsCompanyOrderGroupFilter) l.CompanyOrderGroupPriority.CompareTo(r.CompanyOrderGroupPriority))
		Next
		'init companies
		For Each dcoc As DbSmsCompany In DbSmsCompany.LoadAll(scSmsConneciton, stSmsTransaction)
			m_dicCompany(dcoc.CompanyID) = dcoc
		Next
		'init products
		For Each dp As DbSmsProduct In DbSmsProduct.LoadAll(scSmsConneciton, stSmsTransaction)
			m_dicProduct(dp.ProductID) = dp
		Next
	End Sub

	''' <summary>
	''' Same steps as Initialize, but it awaits the async loaders; the resolver is still created
	''' synchronously.
	''' </summary>
	Private Async Function InitializeAsync(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, scSmsConneciton As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As Task

		m_prResolver = ProductResolver.Create(scPcsConnection, stPcsTransaction, scSmsConneciton, stSmsTransaction)

		'init order group list
		For Each dcog As DbSmsCompanyOrderGroup In Await DbSmsCompanyOrderGroup.LoadAllActiveAsync(scSmsConneciton, stSmsTransaction)
			m_dicCompanyOrderGroups(dcog.SourceCompanyID) = dcog
		Next
		'init order group filters
		For Each dcogf As DbSmsCompanyOrderGroupFilter In Await DbSmsCompanyOrderGroupFilter.LoadAllActiveAsync(scSmsConneciton, stSmsTransaction)
			If m_dicCompanyOrderGroupFilters.ContainsKey(dcogf.CompanyOrderGroupID) Then
				m_dicCompanyOrderGroupFilters(dcogf.CompanyOrderGroupID).Add(dcogf)
			Else
				m_dicCompanyOrderGroupFilters(dcogf.CompanyOrderGroupID) = New List(Of DbSmsCompanyOrderGroupFilter) From {dcogf}
			End If
		Next
		'order filters by priority
		For Each kvp As KeyValuePair(Of Guid, List(Of DbSmsCompanyOrderGroupFilter)) In m_dicCompanyOrderGroupFilters
			kvp.Value.Sort(Function(l As DbSmsCompanyOrderGroupFilter, r As DbSmsCompanyOrderGroupFilter) l.CompanyOrderGroupPriority.CompareTo(r.CompanyOrderGroupPriority))
		Next
		'init companies
		For Each dcoc As DbSmsCompany In Await DbSmsCompany.LoadAllAsync(scSmsConneciton, stSmsTransaction)
			m_dicCompany(dcoc.CompanyID) = dcoc
		Next
		'init products
		For Each dp As DbSmsProduct In Await DbSmsProduct.LoadAllAsync(scSmsConneciton, stSmsTransaction)
			m_dicProduct(dp.ProductID) = dp
		Next
	End Function

	Public Function Process(soOrder As SmsOrder) As SMSCompanyOrderSplitterResult
		Dim lstFailedItems As List(Of SmsOrderFailedItem)
		'resolve products
		lstFailedItems = m_prResolver.ResolveProducts(soOrder, IgnoreInactiveProducts)

		'fail if there are any failed items (if configured to fail)
		If Not IgnoreFailedItems AndAlso lstFailedItems.Count > 0 Then
			Return New SMSCompanyOrderSplitterResult(lstFailedItems, Nothing)
		End If
		'company order group for source company
		Dim dcogGroup As DbSmsCompanyOrderGroup
		Dim lstFilters As List(Of DbSmsCompanyOrderGroupFilter)
		' A customer without an active order group gets Nothing instead of split orders, not a
		' list holding the original order.
		If m_dicCompanyOrderGroups.ContainsKey(soOrder.CustomerID) Then
			dcogGroup = m_dicCompanyOrderGroups(soOrder.CustomerID)
		Else
			Return New SMSCompanyOrderSplitterResult(lstFailedItems, Nothing)
		End If
		'company order groups filters 
		If m_dicCompanyOrderGroupFilters.ContainsKey(dcogGroup.CompanyOrderGroupID) Then
			lstFilters = m_dicCompanyOrderGroupFilters(dcogGroup.CompanyOrderGroupID)
		Else
			Return New SMSCompanyOrderSplitterResult(lstFailedItems, Nothing)
		End If
		Dim dicOrdersByCompanyID As Dictionary(Of Integer, List(Of SmsOrderItem)) = New Dictionary(Of Integer, List(Of SmsOrderItem))
		Dim soNewOrder As SmsOrder
		Dim lstSplitOrders As List(Of SmsOrder) = New List(Of SmsOrder)
		' Each item is placed in exactly one company's list: the filter's company when one
		' matches, otherwise the customer.
		For Each soi As SmsOrderItem In soOrder.OrderItems
			Dim dp As DbSmsProduct
			Dim iCompanyID As Integer?
			If Me.m_dicProduct.ContainsKey(soi.ProductID) Then
				dp = Me.m_dicProduct(soi.ProductID)
				iCompanyID = ApplyFilter(dp, lstFilters)
				If iCompanyID.HasValue Then
					AddProductToOrder(dicOrdersByCompanyID, iCompanyID.Value, soi)
				Else
					AddProductToOrder(dicOrdersByCompanyID, soOrder.CustomerID, soi)
				End If
			Else
				AddProductToOrder(dicOrdersByCompanyID, soOrder.CustomerID, soi)
			End If
		Next
		For Each kvp As KeyValuePair(Of Integer, List(Of SmsOrderItem)) In dicOrdersByCompanyID
			' Only CustomerID and OrderItems are replaced on the clone; every other field comes
			' from the source order as Clone supplies it. Example: customer 5 with items A, B and
			' C, where A and C match a filter for company 7, yields one order for 7 with A and C
			' and one for 5 with B.
			soNewOrder = soOrder.Clone()
			soNewOrder.CustomerID = kvp.Key
			soNewOrder.OrderItems = kvp.Value
			lstSplitOrders.Add(soNewOrder)
		Next

		Return New SMSCompanyOrderSplitterResult(lstFailedItems, lstSplitOrders)
	End Function

#End Region

#Region " Local methods "

	''' <summary>
	''' Walks the filters in priority order and returns the CompanyID of the first filter whose
	''' criteria all hold. A criterion left empty on the filter matches any product. A criterion set
	''' on the filter requires the product to have the same value, so a product with that field
	''' empty fails it. Example: a filter with only SpecieCode 4 matches every product whose
	''' SpecieCode is 4, whatever its category or area.
	''' </summary>
	Private Function ApplyFilter(dspProduct As DbSmsProduct, lstFilters As List(Of DbSmsCompanyOrderGroupFilter)) As Integer?
		For Each dcogf As DbSmsCompanyOrderGroupFilter In lstFilters
			'sprawdza wszystkie sortowane rosnąco wg prio, uznaje match za pierwsze dopasowanie
			'zakłada że wszystkie wartośći w filtrach sa uzupełnione - to nie musi być jakiś filtr
			'może być jakakolwiek kombinacja

			Dim blnMatch As Boolean?
			'group
			blnMatch = If(
				dcogf.ProductCategoryID.HasValue,
				If(dspProduct.ProductCategoryID.HasValue, dcogf.ProductCategoryID.Value = dspProduct.ProductCategoryID, False),
				True
			)
			'subgroup
			blnMatch = blnMatch AndAlso
				(Not dcogf.ProductGroupID.HasValue OrElse If(dspProduct.ProductGroupID.HasValue AndAlso dcogf.ProductGroupID.Value = dspProduct.ProductGroupID.Value, True, False))
			'specie
			blnMatch = blnMatch AndAlso
				(Not dcogf.SpecieCode.HasValue OrElse If(dspProduct.SpecieCode.HasValue AndAlso dcogf.SpecieCode.Value = dspProduct.SpecieCode.Value, True, False))
			'cyphertype
			blnMatch = blnMatch AndAlso
				(dcogf.CypherType Is Nothing OrElse If(dspProduct.CyhperType IsNot Nothing AndAlso dcogf.CypherType = dspProduct.CyhperType, True, False))
			'type
			blnMatch = blnMatch AndAlso
				(Not dcogf.ProductTypeID.HasValue OrElse If(dcogf.ProductTypeID.Value = dspProduct.ProductTypeID, True, False))
			'packaging
			blnMatch = blnMatch AndAlso
				(Not dcogf.ProductPackagingID.HasValue OrElse If(dcogf.ProductPackagingID.Value = dspProduct.ProductPackagingID, True, False))
			'location
			blnMatch = blnMatch AndAlso
				(Not dcogf.ProductLocationID.HasValue OrElse If(dspProduct.ProductLocationID.HasValue AndAlso dcogf.ProductLocationID.Value = dspProduct.ProductLocationID.Value, True, False))
			'area
			blnMatch = blnMatch AndAlso
				(Not dcogf.ProductAreaID.HasValue OrElse If(dspProduct.ProductAreaID.HasValue AndAlso dcogf.ProductAreaID.Value = dspProduct.ProductAreaID.Value, True, False))

			If blnMatch.Value Then
				Return dcogf.CompanyID
			End If
		Next
		' Returning Nothing from an Integer? function yields a value without HasValue, which
		' Process treats as keeping the item with the customer.
		Return Nothing
	End Function

	''' <summary>
	''' Appends the item to the company's list, creating the list on first use, so items keep their
	''' original order within each company.
	''' </summary>
	Private Sub AddProductToOrder(dicOrders As Dictionary(Of Integer, List(Of SmsOrderItem)), intCompanyID As Integer, soiItem As SmsOrderItem)
		If dicOrders.ContainsKey(intCompanyID) Then
			dicOrders(intCompanyID).Add(soiItem)
		Else
			dicOrders(intCompanyID) = New List(Of SmsOrderItem) From {soiItem}
		End If
	End Sub

#End Region

End Class
