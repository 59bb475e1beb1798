' Computes the price an SMS customer company pays for an SMS product. It starts from a standard or
' level price, then applies dated PCS specials, dated SMS exceptions, a company rebate, and
' optional customization and RetailReady overrides. Construction, through a constructor or a
' Create/CreateAsync factory, reads configuration first and writes any missing key back with its
' default. It then builds a ProductResolver and loads specials, exceptions, companies and retail
' records into lists once. Later lookups and PriceItem calls search only those in-memory lists and
' the resolver, so rows changed in either database after construction are not seen until a new
' instance is built.
Imports Valtatia.SMSOrders.Data

''' <summary>
''' Fields are filled only by Initialize or InitializeAsync, so an instance is usable only after one
''' of them has run from a constructor or factory.
''' </summary>
Public Class SMSPricing

    ''' <summary>
    ''' Resolves SMS product IDs and PLU codes to SMS and PCS product records for pricing, existence
    ''' checks and order resolution.
    ''' </summary>
    Private m_prResolver As ProductResolver

    ''' <summary>
    ''' Snapshots taken during initialization: specials and exceptions come from LoadAllActive,
    ''' companies and retail records from LoadAll. The lookup functions return the first match in
    ''' list order.
    ''' </summary>
    Private m_lstPcsSpecials As List(Of DbPcsProductRetailSpecial)
    Private m_lstSmsExceptions As List(Of DbSmsProductException)
    Private m_lstSmsCompanies As List(Of DbSmsCompany)
    Private m_lstPcsRetails As List(Of DbPcsProductRetail)

    ''' <summary>
    ''' Maps each config key to its text value. It is filled from the SMS config table and grows as
    ''' missing keys get defaults, so it must be loaded before any GetConfig call.
    ''' </summary>
    Private m_dicSmsConfig As Dictionary(Of String, String)

    ''' <summary>
    ''' Compared against "DBC" in PriceItem to switch on the group-based custom-text adjustment;
    ''' empty by default.
    ''' </summary>
    Private m_strCustomization As String
    ''' <summary>
    ''' When True, the first special lookup in PriceItem uses the caller's dNow; when False, it uses
    ''' the current clock.
    ''' </summary>
    Private m_blnSpecialsCheckoutDate As Boolean

    ''' <summary>
    ''' Enable turns on the RetailReady cost overrides, SpecialsOnly limits them to special costs,
    ''' and the CheckOutDate flag picks dNow or the current clock for the specials looked up in that
    ''' step.
    ''' </summary>
    Private m_blnRetailReadyEnable As Boolean
    Private m_blnRetailReadySpecialsOnly As Boolean
    Private m_blnRetailReadySpecialsCheckoutDate As Boolean

    Private m_strInvoiceNoPrefix As String

    ''' <summary>
    ''' Default employee and location for imported orders. When the key is missing, the first SMS
    ''' employee or product location is used and saved, or 0 if there is none.
    ''' </summary>
    Private m_intImportEmployeeID As Integer
    Private m_intImportLocationID As Integer

    ''' <summary>
    ''' Passed to the resolver on product lookups. Construction does not read it, so set it before
    ''' calling ResolveProducts or PriceItem.
    ''' </summary>
    Public Property IgnoreInactiveProducts As Boolean

    Public ReadOnly Property InvoiceNoPrefix() As String
        Get
            Return m_strInvoiceNoPrefix
        End Get
    End Property

    Public ReadOnly Property ImportEmployeeID() As Integer
        Get
            Return m_intImportEmployeeID
        End Get
    End Property

    Public ReadOnly Property ImportLocationID() As Integer
        Get
            Return m_intImportLocationID
        End Get
    End Property

    ''' <summary>
    ''' Synchronous factory without transactions; does the same work as the two-connection
    ''' constructor.
    ''' </summary>
    Public Shared Function Create(scPcsConnection As SqlClient.SqlConnection, scSmsConnection As SqlClient.SqlConnection) As SMSPricing
        Dim spNew As New SMSPricing
        spNew.Initialize(scPcsConnection, Nothing, scSmsConnection, Nothing)
        Return spNew
    End Function
    ''' <summary>
    ''' Overload that runs every initialization query and config write inside the given
    ''' transactions.
    ''' </summary>
    Public Shared Function Create(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction,
                                  scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As SMSPricing
        Dim spNew As New SMSPricing
        spNew.Initialize(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
        Return spNew
    End Function

    ''' <summary>
    ''' Private so that only the factories can allocate an instance and then run Initialize or
    ''' InitializeAsync themselves.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(scPcsConnection As SqlClient.SqlConnection, scSmsConnection As SqlClient.SqlConnection)
        Initialize(scPcsConnection, Nothing, scSmsConnection, Nothing)
    End Sub

    Public Sub New(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction,
                   scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction)
        Initialize(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
    End Sub

    ''' <summary>
    ''' The config dictionary is loaded first because every GetConfig call reads it and adds to it.
    ''' Reading a missing key also inserts a row into the SMS config table, so this step writes as
    ''' well as reads, inside stSmsTransaction when one is given.
    ''' </summary>
    Private Sub Initialize(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction,
                           scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction)
        m_dicSmsConfig = DbSmsConfig.GetConfigDictionary(scSmsConnection, stSmsTransaction)

        m_strCustomization = GetConfigString("DefaultCustomerCustomization", "", scSmsConnection, stSmsTransaction)

        m_blnSpecialsCheckoutDate = GetConfigBoolean("DefaultSpecialsCheckoutDate", True, scSmsConnection, stSmsTransaction)

        m_blnRetailReadyEnable = GetConfigBoolean("DefaultRetailReadyEnable", False, scSmsConnection, stSmsTransaction)
        m_blnRetailReadySpecialsOnly = GetConfigBoolean("DefaultRetailReadySpecialsOnly", False, scSmsConnection, stSmsTransaction)
        m_blnRetailReadySpecialsCheckoutDate = GetConfigBoolean("DefaultRetailReadySpecialsCheckOutDate", False, scSmsConnection, stSmsTransaction)

        m_strInvoiceNoPrefix = GetConfigString("InvoiceNoPrefix", "", scSmsConnection, stSmsTransaction)

        ' The fallback argument is evaluated before GetConfigInteger runs, so LoadFirst queries
        ' the SMS database even when the key already exists. The ?. operator with If turns a
        ' missing employee or location into 0.
        m_intImportEmployeeID = GetConfigInteger("DefaultOrderImportEmployeeID",
                                                 If(DbSmsEmployee.LoadFirst(scSmsConnection, stSmsTransaction)?.EmployeeID, 0),
                                                 scSmsConnection, stSmsTransaction)
        m_intImportLocationID = GetConfigInteger("DefaultOrderImportLocationID",
                                                 If(DbSmsProductLocation.LoadFirst(scSmsConnection, stSmsTransaction)?.ProductLocationID, 0),
                                                 scSmsConnection, stSmsTransaction)

        ' Built after the configuration, using both connections and their transactions.
        m_prResolver = ProductResolver.Create(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)

        ' These four lists are the only data that GetPcsSpecial, GetSmsException, GetSmsCompany
        ' and GetPcsRetail search, and each is read once here.
        m_lstPcsSpecials = DbPcsProductRetailSpecial.LoadAllActive(scPcsConnection, stPcsTransaction)
        m_lstSmsExceptions = DbSmsProductException.LoadAllActive(scSmsConnection, stSmsTransaction)
        m_lstSmsCompanies = DbSmsCompany.LoadAll(scSmsConnection, stSmsTransaction)
        m_lstPcsRetails = DbPcsProductRetail.LoadAll(scPcsConnection, stPcsTransaction)
    End Sub

    ''' <summary>
    ''' Reads a Boolean setting. A stored value goes through Boolean.Parse, so text other than
    ''' "True" or "False" (case-insensitive) throws FormatException. A missing key is added to the
    ''' dictionary and saved with the default, so later instances read the stored value.
    ''' </summary>
    Private Function GetConfigBoolean(strConfigName As String, blnDefault As Boolean, scSmsConnection As SqlClient.SqlConnection,
                                      Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim blnValue As Boolean
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            blnValue = Boolean.Parse(m_dicSmsConfig.Item(strConfigName))
        Else
            blnValue = blnDefault
            ' The Boolean is turned into text by the implicit conversion into the String-valued
            ' dictionary, and that text is the form Boolean.Parse reads back.
            m_dicSmsConfig.Add(strConfigName, blnDefault)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = blnValue
            objSmsConfig.Save(scSmsConnection, stSmsTransaction)
        End If
        Return blnValue
    End Function

    ''' <summary>
    ''' Same read-or-create pattern for integers. A stored value Integer.Parse cannot read, such as
    ''' an empty string or "12.5", throws FormatException.
    ''' </summary>
    Private Function GetConfigInteger(strConfigName As String, intDefault As Integer, scSmsConnection As SqlClient.SqlConnection,
                                      Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Integer
        Dim intValue As Integer
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            intValue = Integer.Parse(m_dicSmsConfig.Item(strConfigName))
        Else
            intValue = intDefault
            m_dicSmsConfig.Add(strConfigName, intDefault)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = intValue
            objSmsConfig.Save(scSmsConnection, stSmsTransaction)
        End If
        Return intValue
    End Function

    ''' <summary>
    ''' Same read-or-create pattern for text. Nothing is parsed, so any stored value, including an
    ''' empty one, is returned as it is.
    ''' </summary>
    Private Function GetConfigString(strConfigName As String, strDefault As String, scSmsConnection As SqlClient.SqlConnection,
                                     Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As String
        Dim strValue As String
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            strValue = m_dicSmsConfig.Item(strConfigName)
        Else
            strValue = strDefault
            m_dicSmsConfig.Add(strConfigName, strValue)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = strValue
            objSmsConfig.Save(scSmsConnection, stSmsTransaction)
        End If
        Return strValue
    End Function

    ''' <summary>
    ''' Reports separately whether the SMS product exists and whether its PLU code maps to a PCS
    ''' product. The SMS lookup honors IgnoreInactiveProducts, but the PCS lookup always passes
    ''' False.
    ''' </summary>
    Public Function PcsSmsProductIDExists(intSmsProductID As Integer) As PcsSmsProductIDExistsResult

        Dim objSmsProduct As DbSmsProduct = Nothing
        Dim objPcsProduct As DbPcsProduct = Nothing

        objSmsProduct = m_prResolver.GetSmsProductByID(intSmsProductID, IgnoreInactiveProducts)
        If objSmsProduct IsNot Nothing Then
            ' When the SMS product is missing, the PCS lookup is skipped and the PCS product is
            ' reported as not found.
            objPcsProduct = m_prResolver.GetPcsProduct(objSmsProduct.ProductPLUCode, False)
        End If

        Return New PcsSmsProductIDExistsResult(objSmsProduct IsNot Nothing, objPcsProduct IsNot Nothing)

    End Function

    ''' <summary>
    ''' Checks only the company list loaded at construction.
    ''' </summary>
    Public Function SmsCompanyExists(intSmsCompanyID As Integer) As Boolean
        Return GetSmsCompany(intSmsCompanyID) IsNot Nothing
    End Function

    ''' <summary>
    ''' Delegates to the resolver with the current IgnoreInactiveProducts and returns the items it
    ''' reports as failed.
    ''' </summary>
    Public Function ResolveProducts(soOrder As SMSOrder) As List(Of SMSOrderFailedItem)
        Return m_prResolver.ResolveProducts(soOrder, IgnoreInactiveProducts)
    End Function

    ''' <summary>
    ''' Builds the price in stages, and each stage can overwrite the one before: standard or level
    ''' price, special or exception, rebate, customization, RetailReady costs, and finally a
    ''' fallback to the product price when the result is 0. Throws ArgumentException when the
    ''' company, the SMS product or the PCS product for its PLU code is missing. SmsCompanyExists
    ''' and PcsSmsProductIDExists can check these first. The exception lookup always uses dNow;
    ''' specials use it only when the checkout-date flags are on.
    ''' </summary>
    Public Function PriceItem(intSmsCompanyID As Integer, intSmsProductID As Integer, dNow As Date) As Decimal

        '
        '   Load Company
        '

        Dim objSmsCompany As DbSmsCompany = GetSmsCompany(intSmsCompanyID)
        If objSmsCompany Is Nothing Then
            Throw New ArgumentException($"Company ID { intSmsCompanyID } not found in SMS")
        End If

        '
        '   Load Product
        '

        Dim objSmsProduct As DbSmsProduct = m_prResolver.GetSmsProductByID(intSmsProductID, IgnoreInactiveProducts)
        If objSmsProduct Is Nothing Then
            Throw New ArgumentException($"Product ID { intSmsProductID } not found in SMS")
        End If

        Dim objPcsProduct As DbPcsProduct = m_prResolver.GetPcsProduct(objSmsProduct.ProductPLUCode, IgnoreInactiveProducts)
        If objPcsProduct Is Nothing Then
            Throw New ArgumentException($"Product code '{ objSmsProduct.ProductPLUCode }' not found in PCS")
        End If

        Dim decResult As Decimal

        '
        '   Read standard price
        '

        If objSmsCompany.CompanyPricingLevel = 0 Then
            ' Pricing level 0 takes the plain product price; any other level is passed to
            ' PriceLvl.
            decResult = objSmsProduct.ProductPrice
        Else
            decResult = objSmsProduct.PriceLvl(objSmsCompany.CompanyPricingLevel)
        End If

        '
        '   Load exception
        '

        Dim objSmsProductException As DbSmsProductException = GetSmsException(intSmsCompanyID, intSmsProductID, dNow)

        '
        '   Load special
        '

        Dim objPcsProductRetailSpecial As DbPcsProductRetailSpecial

        If m_blnSpecialsCheckoutDate Then
            objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, dNow)
        Else
            objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, Date.Now)
        End If

        '
        '   Apply deals and exception
        '

        If objPcsProductRetailSpecial IsNot Nothing Then

            '
            '   This is a special
            '

            If objPcsProductRetailSpecial.ProductRetailSpecialPrice IsNot Nothing Then

                '
                '   This particular special is a fixed price
                '

                If objSmsProductException IsNot Nothing Then

                    '
                    '   There is an exception
                    '

                    If objSmsProductException.ExceptionPrice < objPcsProductRetailSpecial.ProductRetailSpecialPrice Then
                        ' With both a fixed-price special and an exception, the lower price wins.
                        ' A special of 8.00 and an exception of 7.50 gives 7.50; equal prices take
                        ' the special.
                        decResult = objSmsProductException.ExceptionPrice
                    Else
                        decResult = objPcsProductRetailSpecial.ProductRetailSpecialPrice
                    End If

                Else

                    decResult = objPcsProductRetailSpecial.ProductRetailSpecialPrice

                End If

            End If

        Else

            '
            '   Not a special, apply exception
            '

            If objSmsProductException IsNot Nothing Then
                ' The exception applies here only when no special matched. A matched special
                ' without a fixed price keeps the standard price and skips the exception entirely.
                decResult = objSmsProductException.ExceptionPrice
            End If

        End If

        '
        '   Apply full-price item rebate
        '

        Dim decRebate As Decimal
        Dim decFinalPrice As Decimal

        ' decFinalPrice keeps the price from before the rebate; the customization below starts
        ' from it rather than from the rebated result.
        decFinalPrice = decResult

        If objSmsCompany.CompanyRebate IsNot Nothing AndAlso objSmsCompany.CompanyRebate > 0 Then
            ' A positive rebate grosses the price up, so that taking the rebate off gives back the
            ' current price. For example, 90 with a rebate of 10 gives 90 × 100 / 90 = 100.
            decResult = (decResult * (100 / (100 - objSmsCompany.CompanyRebate.Value)))
        ElseIf objSmsCompany.CompanyRebate IsNot Nothing AndAlso objSmsCompany.CompanyRebate < 0 Then
            ' A negative rebate scales the price down: 90 with a rebate of -10 gives 90 × 0.9 =
            ' 81. A rebate of 0 or Nothing leaves the price unchanged.
            decResult = (decResult * ((objSmsCompany.CompanyRebate.Value / 100) + 1))
        End If

        '
        '   Apply customer customizations
        '

        If m_strCustomization = "DBC" Then
            ' With customization "DBC" and group 20, a numeric ProductCustomText5 replaces the
            ' rebated price. The number is added to the pre-rebate price and the sum is grossed up
            ' by the rebate: 90 + 5 = 95, divided by 0.9, gives about 105.56. Empty or non-numeric
            ' text leaves the rebated price.
            If objSmsCompany.GroupID IsNot Nothing Then
                If CType(objSmsCompany.GroupID, Integer) = 20 Then
                    If Not String.IsNullOrEmpty(objSmsProduct.ProductCustomText5) Then
                        If Decimal.TryParse(objSmsProduct.ProductCustomText5, decRebate) Then
                            decResult = (decFinalPrice + decRebate) / (1 - (objSmsCompany.CompanyRebate.GetValueOrDefault() / 100))
                        End If
                    End If
                End If
            End If
        End If

        '
        '   Apply RetailReady customizations
        '

        If m_blnRetailReadyEnable Then

            ' Each RetailReady override that finds a cost replaces everything computed so far,
            ' including the rebate and the customization.
            If m_blnRetailReadySpecialsOnly Then

                If m_blnRetailReadySpecialsCheckoutDate Then
                    ' Specials are looked up again here using the RetailReady date flag, which can
                    ' differ from the flag used for the first special lookup.
                    objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, dNow)
                Else
                    objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, Date.Now)
                End If

                If objPcsProductRetailSpecial IsNot Nothing Then
                    If objPcsProductRetailSpecial.fldProductRetailSpecialCost IsNot Nothing Then
                        ' Only a special that has a cost changes the price; otherwise the earlier
                        ' result stands.
                        decResult = objPcsProductRetailSpecial.fldProductRetailSpecialCost.Value
                    End If
                End If

            Else

                '
                '   Not set to use specials only. Override with RetailReady cost if the customer is RetailReady, or with PCS cost if the customer is non-RetailReady
                '

                Dim objPcsProductRetail As DbPcsProductRetail = GetPcsRetail(intSmsCompanyID)
                ' With no retail record for the company, no retail cost is applied, but the
                ' special cost below can still apply.
                If objPcsProductRetail IsNot Nothing Then

                    ' Levels 1 to 10 use the PCS retail cost only when the product has a value at
                    ' that level. Level 0 uses it whenever it is set, and any other level leaves
                    ' the price as it is.
                    If objPcsProductRetail.fldProductRetailLevel >= 1 AndAlso objPcsProductRetail.fldProductRetailLevel <= 10 Then

                        If objPcsProduct.fldPriceRetailCost IsNot Nothing Then

                            ' Reads the PCS product's default indexed property at the company's
                            ' retail level, only to check that a value is present. The price
                            ' applied is still fldPriceRetailCost.
                            If objPcsProduct(objPcsProductRetail.fldProductRetailLevel) IsNot Nothing Then

                                '
                                '   There is a RetailReady price
                                '

                                decResult = objPcsProduct.fldPriceRetailCost.Value

                            End If

                        End If

                    ElseIf objPcsProductRetail.fldProductRetailLevel = 0 Then

                        If objPcsProduct.fldPriceRetailCost IsNot Nothing Then

                            '
                            '   This customer is meant to use PCS costs
                            '

                            decResult = objPcsProduct.fldPriceRetailCost.Value
                        End If

                    End If

                End If

                '
                '   Apply specials again
                '

                If m_blnRetailReadySpecialsCheckoutDate Then
                    ' A special that has a cost overrides the retail cost just set, so a special
                    ' cost wins over both the level cost and the PCS cost.
                    objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, dNow)
                Else
                    objPcsProductRetailSpecial = GetPcsSpecial(intSmsCompanyID, objSmsProduct.ProductPLUCode, Date.Now)
                End If

                If objPcsProductRetailSpecial IsNot Nothing Then
                    If objPcsProductRetailSpecial.fldProductRetailSpecialCost IsNot Nothing Then
                        decResult = objPcsProductRetailSpecial.fldProductRetailSpecialCost.Value
                    End If
                End If

            End If

        End If

        '
        '   The item is a special and not on RetailReady, but it also doesn't have a special cost
        '

        If decResult = 0 AndAlso objSmsProduct.ProductPrice > 0 Then
            ' A result of 0, for example from a zero special cost or retail cost, falls back to
            ' the product price when that price is positive. A negative result is returned
            ' unchanged.
            decResult = objSmsProduct.ProductPrice
        End If

        Return decResult

    End Function

    ''' <summary>
    ''' The product a resolved line stands for. ResolveProducts has already applied
    ''' IgnoreInactiveProducts, so an inactive product it let through is found here too.
    ''' </summary>
    Friend Function GetSmsProduct(intSmsProductID As Integer) As DbSmsProduct

        Return m_prResolver.GetSmsProductByID(intSmsProductID, False)

    End Function

    ''' <summary>
    ''' Matches on company and PLU code. A date-dependent special applies from its start date,
    ''' inclusive, to its end date, exclusive, so a special ending on 1 April does not match a dNow
    ''' of 1 April 00:00. Specials that are not date-dependent always match, and with several
    ''' matches the first in list order wins.
    ''' </summary>
    Friend Function GetPcsSpecial(intSmsCompanyID As Integer, strProductPLU As String, dNow As Date) As DbPcsProductRetailSpecial

        Return (From pprs As DbPcsProductRetailSpecial In m_lstPcsSpecials
                Where pprs.fldProductRetailSpecialCompanyID = intSmsCompanyID AndAlso
                      pprs.fldProductCode = strProductPLU AndAlso
                      (Not pprs.fldProductRetailSpecialDateDependent OrElse
                       (dNow >= pprs.fldProductRetailSpecialStartDate AndAlso dNow < pprs.fldProductRetailSpecialEndDate))).FirstOrDefault

    End Function

    ''' <summary>
    ''' Uses the same matching rule for exceptions, keyed on company and SMS product ID, with
    ''' ExceptionDateRequired taking the place of the date-dependent flag.
    ''' </summary>
    Friend Function GetSmsException(intSmsCompanyID As Integer, intSmsProductID As Integer, dNow As Date) As DbSmsProductException

        Return (From dspe As DbSmsProductException In m_lstSmsExceptions
                Where dspe.CompanyID = intSmsCompanyID AndAlso
                      dspe.ProductID = intSmsProductID AndAlso
                      (Not dspe.ExceptionDateRequired OrElse
                       (dNow >= dspe.ExceptionStartDate AndAlso dNow < dspe.ExceptionEndDate))).FirstOrDefault

    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown ID; with duplicate IDs, the first one loaded wins.
    ''' </summary>
    Friend Function GetSmsCompany(intSmsCompanyID As Integer) As DbSmsCompany

        Return (From sc As DbSmsCompany In m_lstSmsCompanies
                Where sc.CompanyID = intSmsCompanyID).FirstOrDefault

    End Function

    ''' <summary>
    ''' Keyed on company only, so one retail record sets the RetailReady level for every product
    ''' that company buys.
    ''' </summary>
    Friend Function GetPcsRetail(intSmsCompanyID As Integer) As DbPcsProductRetail

        Return (From ppr As DbPcsProductRetail In m_lstPcsRetails
                Where ppr.fldProductRetailCompanyID = intSmsCompanyID).FirstOrDefault

    End Function

    ''' <summary>
    ''' Async counterpart of Create that runs InitializeAsync; the instance is returned only after
    ''' every field is filled.
    ''' </summary>
    Public Shared Async Function CreateAsync(scPcsConnection As SqlClient.SqlConnection, scSmsConnection As SqlClient.SqlConnection) As Task(Of SMSPricing)
        Dim spNew As New SMSPricing
        Await spNew.InitializeAsync(scPcsConnection, Nothing, scSmsConnection, Nothing)
        Return spNew
    End Function
    Public Shared Async Function CreateAsync(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction,
                                             scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As Task(Of SMSPricing)
        Dim spNew As New SMSPricing
        Await spNew.InitializeAsync(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
        Return spNew
    End Function

    ''' <summary>
    ''' Follows Initialize step for step with awaited loads and saves, and the config dictionary
    ''' must still be loaded first. The employee and location fallbacks below call the synchronous
    ''' LoadFirst.
    ''' </summary>
    Private Async Function InitializeAsync(scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction,
                                           scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction) As Task
        m_dicSmsConfig = Await DbSmsConfig.GetConfigDictionaryAsync(scSmsConnection, stSmsTransaction)

        m_strCustomization = Await GetConfigStringAsync("DefaultCustomerCustomization", "", scSmsConnection, stSmsTransaction)

        m_blnSpecialsCheckoutDate = Await GetConfigBooleanAsync("DefaultSpecialsCheckoutDate", True, scSmsConnection, stSmsTransaction)

        m_blnRetailReadyEnable = Await GetConfigBooleanAsync("DefaultRetailReadyEnable", False, scSmsConnection, stSmsTransaction)
        m_blnRetailReadySpecialsOnly = Await GetConfigBooleanAsync("DefaultRetailReadySpecialsOnly", False, scSmsConnection, stSmsTransaction)
        m_blnRetailReadySpecialsCheckoutDate = Await GetConfigBooleanAsync("DefaultRetailReadySpecialsCheckOutDate", False, scSmsConnection, stSmsTransaction)

        m_strInvoiceNoPrefix = Await GetConfigStringAsync("InvoiceNoPrefix", "", scSmsConnection, stSmsTransaction)

        m_intImportEmployeeID = Await GetConfigIntegerAsync("DefaultOrderImportEmployeeID",
                                                            If(DbSmsEmployee.LoadFirst(scSmsConnection, stSmsTransaction)?.EmployeeID, 0),
                                                            scSmsConnection, stSmsTransaction)
        m_intImportLocationID = Await GetConfigIntegerAsync("DefaultOrderImportLocationID",
                                                            If(DbSmsProductLocation.LoadFirst(scSmsConnection, stSmsTransaction)?.ProductLocationID, 0),
                                                            scSmsConnection, stSmsTransaction)

        m_prResolver = Await ProductResolver.CreateAsync(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)

        m_lstPcsSpecials = Await DbPcsProductRetailSpecial.LoadAllActiveAsync(scPcsConnection, stPcsTransaction)
        m_lstSmsExceptions = Await DbSmsProductException.LoadAllActiveAsync(scSmsConnection, stSmsTransaction)
        m_lstSmsCompanies = Await DbSmsCompany.LoadAllAsync(scSmsConnection, stSmsTransaction)
        m_lstPcsRetails = Await DbPcsProductRetail.LoadAllAsync(scPcsConnection, stPcsTransaction)
    End Function

    ''' <summary>
    ''' Async form of GetConfigBoolean with the same parsing and write-back rules, saving through
    ''' SaveAsync.
    ''' </summary>
    Private Async Function GetConfigBooleanAsync(strConfigName As String, blnDefault As Boolean, scSmsConnection As SqlClient.SqlConnection,
                                                 Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Boolean)
        Dim blnValue As Boolean
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            blnValue = Boolean.Parse(m_dicSmsConfig.Item(strConfigName))
        Else
            blnValue = blnDefault
            m_dicSmsConfig.Add(strConfigName, blnDefault)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = blnValue
            Await objSmsConfig.SaveAsync(scSmsConnection, stSmsTransaction)
        End If
        Return blnValue
    End Function

    ''' <summary>
    ''' Async form of GetConfigInteger; a stored value that cannot be parsed throws FormatException
    ''' here too.
    ''' </summary>
    Private Async Function GetConfigIntegerAsync(strConfigName As String, intDefault As Integer, scSmsConnection As SqlClient.SqlConnection,
                                                 Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Integer)
        Dim intValue As Integer
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            intValue = Integer.Parse(m_dicSmsConfig.Item(strConfigName))
        Else
            intValue = intDefault
            m_dicSmsConfig.Add(strConfigName, intDefault)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = intValue
            Await objSmsConfig.SaveAsync(scSmsConnection, stSmsTransaction)
        End If
        Return intValue
    End Function

    ''' <summary>
    ''' Async form of GetConfigString; the stored text is returned without parsing.
    ''' </summary>
    Private Async Function GetConfigStringAsync(strConfigName As String, strDefault As String, scSmsConnection As SqlClient.SqlConnection,
                                                Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of String)
        Dim strValue As String
        If m_dicSmsConfig.ContainsKey(strConfigName) Then
            strValue = m_dicSmsConfig.Item(strConfigName)
        Else
            strValue = strDefault
            m_dicSmsConfig.Add(strConfigName, strValue)
            Dim objSmsConfig As New DbSmsConfig
            objSmsConfig.fldConfigKey = strConfigName
            objSmsConfig.fldConfigValue = strValue
            Await objSmsConfig.SaveAsync(scSmsConnection, stSmsTransaction)
        End If
        Return strValue
    End Function

End Class
