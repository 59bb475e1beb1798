' Stand-in for the remote order receivers, which can't be had here: a SOAP 1.1 service on
' 127.0.0.1 that answers GetChallenge, Receive and ReceiveIgnoreMissing at /Receive.asmx (the
' general receiver) and GetChallenge and Receive at /SpotlessReceive.asmx (the Spotless receiver),
' checks the auth string against its password, and imports each order into its own SMS and PCS
' databases with this library.

Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Security.Cryptography

Public Class ReceiverStandIn
    Implements IDisposable

    Private Shared ReadOnly ms_xnsSoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly ms_xnsTempuri As XNamespace = "http://tempuri.org/"
    Private Shared ReadOnly ms_xnsInstance As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"

    Private ReadOnly m_strPassword As String
    Private ReadOnly m_strSmsConnection As String
    Private ReadOnly m_strPcsConnection As String
    ' Nonce -> challenge, for challenges handed out and not yet used.
    Private ReadOnly m_dicChallenges As New ConcurrentDictionary(Of String, String)
    Private m_hlListener As HttpListener

    Public ReadOnly Property Port As Integer

    Public Sub New(strPassword As String, strSmsConnection As String, strPcsConnection As String)
        m_strPassword = strPassword
        m_strSmsConnection = strSmsConnection
        m_strPcsConnection = strPcsConnection
    End Sub

    ''' <summary>The general receiver's address.</summary>
    Public ReadOnly Property ReceiveUrl As String
        Get
            Return $"http://127.0.0.1:{Port}/Receive.asmx"
        End Get
    End Property

    ''' <summary>The Spotless receiver's address.</summary>
    Public ReadOnly Property SpotlessReceiveUrl As String
        Get
            Return $"http://127.0.0.1:{Port}/SpotlessReceive.asmx"
        End Get
    End Property

    Public Sub Start(intPort As Integer)
        _Port = intPort
        m_hlListener = New HttpListener()
        m_hlListener.Prefixes.Add($"http://127.0.0.1:{intPort}/")
        m_hlListener.Start()
        Task.Run(AddressOf ListenLoop)
    End Sub

    Public Sub [Stop]()
        m_hlListener?.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Private Async Function ListenLoop() As Task
        Do
            Dim hlcContext As HttpListenerContext
            Try
                hlcContext = Await m_hlListener.GetContextAsync()
            Catch ex As Exception
                Return
            End Try
            Dim tHandle As Task = Task.Run(Sub() Handle(hlcContext))
        Loop
    End Function

    Private Sub Handle(hlcContext As HttpListenerContext)
        Dim xeResponse As XElement
        Try
            Dim xdRequest As XDocument = XDocument.Load(hlcContext.Request.InputStream)
            Dim xeOperation As XElement = xdRequest.Root.Element(ms_xnsSoap + "Body").Elements().First()
            Dim blnSpotless As Boolean = hlcContext.Request.Url.AbsolutePath.EndsWith("/SpotlessReceive.asmx", StringComparison.OrdinalIgnoreCase)
            Select Case xeOperation.Name.LocalName
                Case "GetChallenge"
                    Dim strNonce As String = Guid.NewGuid().ToString("N")
                    Dim strChallenge As String = Convert.ToBase64String(RandomNumberGenerator.GetBytes(24))
                    m_dicChallenges(strNonce) = strChallenge
                    xeResponse = New XElement(ms_xnsTempuri + "GetChallengeResponse",
                                              New XElement(ms_xnsTempuri + "GetChallengeResult",
                                                           New XElement(ms_xnsTempuri + "Nonce", strNonce),
                                                           New XElement(ms_xnsTempuri + "Challenge", strChallenge)))
                Case "Receive", "ReceiveIgnoreMissing"
                    Dim xeResult As XElement = Receive(xeOperation, blnSpotless, xeOperation.Name.LocalName = "ReceiveIgnoreMissing" AndAlso Not blnSpotless)
                    xeResponse = New XElement(ms_xnsTempuri + (xeOperation.Name.LocalName & "Response"), xeResult)
                Case Else
                    Throw New NotSupportedException($"Operation {xeOperation.Name.LocalName} is not served here.")
            End Select
        Catch ex As Exception
            hlcContext.Response.StatusCode = 500
            xeResponse = New XElement(ms_xnsSoap + "Fault", New XElement("faultcode", "s:Server"), New XElement("faultstring", ex.Message))
        End Try
        Dim abBody As Byte() = Encoding.UTF8.GetBytes(New XElement(ms_xnsSoap + "Envelope", New XAttribute(XNamespace.Xmlns + "s", ms_xnsSoap), New XElement(ms_xnsSoap + "Body", xeResponse)).ToString(SaveOptions.DisableFormatting))
        hlcContext.Response.ContentType = "text/xml; charset=utf-8"
        hlcContext.Response.OutputStream.Write(abBody, 0, abBody.Length)
        hlcContext.Response.Close()
    End Sub

    ''' <summary>Authenticates, imports, and answers with an UploadResult element.</summary>
    Private Function Receive(xeOperation As XElement, blnSpotless As Boolean, blnIgnoreMissing As Boolean) As XElement
        Dim strNonce As String = CStr(xeOperation.Element(ms_xnsTempuri + "strNonce"))
        Dim strAuth As String = CStr(xeOperation.Element(ms_xnsTempuri + "strAuth"))
        Dim strChallenge As String = Nothing
        If strNonce Is Nothing OrElse Not m_dicChallenges.TryRemove(strNonce, strChallenge) OrElse
           Not String.Equals(strAuth, Hash(strChallenge & m_strPassword), StringComparison.Ordinal) Then
            Return UploadResult(False, 0, "AuthenticationFailure", "Authentication failed.", Nothing)
        End If

        Dim soOrder As New SMSOrder
        Fill(soOrder, xeOperation.Element(ms_xnsTempuri + "soOrder"))
        Try
            Using scSms As New SqlConnection(m_strSmsConnection), scPcs As New SqlConnection(m_strPcsConnection)
                scSms.Open()
                scPcs.Open()
                Dim intOrderID As Integer
                Dim lstSkipped As List(Of SMSOrderItem) = Nothing
                If blnSpotless Then
                    intOrderID = SMSImport.ImportSpotless(scSms, scPcs, soOrder, CStr(xeOperation.Element(ms_xnsTempuri + "strRequestPayloadID")),
                                                          CStr(xeOperation.Element(ms_xnsTempuri + "strSpotlessBranchID")), CStr(xeOperation.Element(ms_xnsTempuri + "strMincomAxis")))
                ElseIf blnIgnoreMissing Then
                    Dim irResult As SMSImport.ImportResult = SMSImport.ImportIgnoreMissing(scSms, scPcs, soOrder)
                    intOrderID = irResult.OrderID
                    lstSkipped = irResult.FailedItems
                Else
                    intOrderID = SMSImport.Import(scSms, scPcs, soOrder)
                End If
                Return UploadResult(True, intOrderID, "GeneralFailure", Nothing, ProductKeys(lstSkipped))
            End Using
        Catch ex As SMSImportCustomerNotFoundException
            Return UploadResult(False, 0, "CustomerNotFound", ex.Message, Nothing)
        Catch ex As SMSImportProductsNotFoundException
            Return UploadResult(False, 0, "ProductNotFound", ex.Message, ProductKeys(If(ex.OrderItems, ex.FailedItems.Select(Function(fi) fi.OrderLine).ToList())))
        Catch ex As SMSImportPayloadAlreadyProcessedException
            Return UploadResult(False, 0, "PayloadAlreadyProcessed", ex.Message, Nothing)
        Catch ex As Exception
            Return UploadResult(False, 0, "GeneralFailure", ex.Message, Nothing)
        End Try
    End Function

    ''' <summary>Each line's product code, or "ID:" and its ProductID where it has no code.</summary>
    Private Shared Function ProductKeys(lstItems As List(Of SMSOrderItem)) As List(Of String)
        If lstItems Is Nothing OrElse lstItems.Count = 0 Then Return Nothing
        Return lstItems.Select(Function(soi) If(String.IsNullOrEmpty(soi.ProductCode), "ID:" & soi.ProductID, soi.ProductCode)).ToList()
    End Function

    ''' <summary>The UploadResult data contract, its members in their declared order.</summary>
    Private Shared Function UploadResult(blnSuccessful As Boolean, intOrderID As Integer, strErrorType As String, strMessage As String, lstFailedProducts As List(Of String)) As XElement
        Dim xeResult As New XElement(ms_xnsTempuri + "ReceiveResult",
                                     New XElement(ms_xnsTempuri + "Successful", XmlConvert.ToString(blnSuccessful)),
                                     New XElement(ms_xnsTempuri + "OrderID", intOrderID),
                                     New XElement(ms_xnsTempuri + "ErrorType", strErrorType))
        If strMessage IsNot Nothing Then xeResult.Add(New XElement(ms_xnsTempuri + "ErrorMessage", strMessage))
        If lstFailedProducts IsNot Nothing Then xeResult.Add(New XElement(ms_xnsTempuri + "FailedProducts", lstFailedProducts.Select(Function(strKey) New XElement(ms_xnsTempuri + "string", strKey))))
        Return xeResult
    End Function

    ''' <summary>SHA-256 of the text, UTF-8 encoded, as upper-case hex.</summary>
    Private Shared Function Hash(strText As String) As String
        Return Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(strText)))
    End Function

    ''' <summary>
    ''' Copies a data contract element into an object: each child element sets the public property
    ''' of its name; lists and nested contracts are filled the same way; nil elements are skipped.
    ''' </summary>
    Private Shared Sub Fill(objTarget As Object, xeSource As XElement)
        If xeSource Is Nothing Then Return
        For Each xeChild As XElement In xeSource.Elements()
            Dim piProperty As PropertyInfo = objTarget.GetType().GetProperty(xeChild.Name.LocalName)
            If piProperty Is Nothing OrElse piProperty.GetSetMethod() Is Nothing OrElse CStr(xeChild.Attribute(ms_xnsInstance + "nil")) = "true" Then Continue For
            Dim tType As Type = piProperty.PropertyType
            If tType.IsGenericType AndAlso tType.GetGenericTypeDefinition() Is GetType(List(Of )) Then
                Dim ilItems As IList = CType(Activator.CreateInstance(tType), IList)
                For Each xeItem As XElement In xeChild.Elements()
                    Dim objItem As Object = Activator.CreateInstance(tType.GetGenericArguments()(0))
                    Fill(objItem, xeItem)
                    ilItems.Add(objItem)
                Next
                piProperty.SetValue(objTarget, ilItems)
            ElseIf tType.IsClass AndAlso tType IsNot GetType(String) Then
                Dim objNested As Object = Activator.CreateInstance(tType)
                Fill(objNested, xeChild)
                piProperty.SetValue(objTarget, objNested)
            Else
                Dim tBase As Type = If(Nullable.GetUnderlyingType(tType), tType)
                Dim objValue As Object
                If tBase Is GetType(Date) Then
                    objValue = XmlConvert.ToDateTime(xeChild.Value, XmlDateTimeSerializationMode.RoundtripKind)
                ElseIf tBase Is GetType(Boolean) Then
                    objValue = XmlConvert.ToBoolean(xeChild.Value)
                Else
                    objValue = System.Convert.ChangeType(xeChild.Value, tBase, CultureInfo.InvariantCulture)
                End If
                piProperty.SetValue(objTarget, objValue)
            End If
        Next
    End Sub
End Class
