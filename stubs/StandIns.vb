' Stand-ins, not the real services, for the two servers that FlowerHumidSystem calls and that
' can't be had here: the blockchain node that LogTransactionBlockchain posts sales to, and the IoT
' device API that SyncDevice asks for /sync/{deviceName}. Both serve on 127.0.0.1 only.
' Usage: mono Stubs.exe <blockchainPort> <devicePort> [deviceName ...]
Imports System.Net
Imports System.Text
Imports System.Threading

Public Module StandIns
    Private ReadOnly ledger As New Dictionary(Of String, String)
    Private knownDevices As New HashSet(Of String)

    Public Sub Main(args As String())
        Start(CInt(args(0)), CInt(args(1)), args.Skip(2))
        Console.WriteLine($"Blockchain node on 127.0.0.1:{args(0)}, device API on 127.0.0.1:{args(1)}. Ctrl+C stops.")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(blockchainPort As Integer, devicePort As Integer, deviceNames As IEnumerable(Of String))
        knownDevices = New HashSet(Of String)(deviceNames)
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{blockchainPort}/")
        listener.Prefixes.Add($"http://127.0.0.1:{devicePort}/")
        listener.Start()
        Dim server As New Thread(Sub() Serve(listener, blockchainPort)) With {.IsBackground = True}
        server.Start()
    End Sub

    Private Sub Serve(listener As HttpListener, blockchainPort As Integer)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim answer As String = If(context.Request.Url.Port = blockchainPort, LogTransaction(context.Request), SyncDevice(context))
            Dim answerBytes As Byte() = Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(answerBytes, 0, answerBytes.Length)
            context.Response.Close()
        End While
    End Sub

    ' Takes the form that LogTransactionBlockchain posts and appends an accepted sale to the ledger.
    Private Function LogTransaction(request As HttpListenerRequest) As String
        Dim form As Specialized.NameValueCollection
        Using reader As New IO.StreamReader(request.InputStream)
            form = Web.HttpUtility.ParseQueryString(reader.ReadToEnd())
        End Using
        Dim transactionHash As String = form("transactionHash")
        Dim quantity As Integer
        Dim price As Double

        If transactionHash Is Nothing OrElse Not RegularExpressions.Regex.IsMatch(transactionHash, "^[0-9a-fA-F]{64}$") Then
            Return "REJECTED: transactionHash must be 64 hex characters"
        ElseIf ledger.ContainsKey(transactionHash) Then
            Return "REJECTED: transactionHash is already in the ledger"
        ElseIf Not Integer.TryParse(form("quantity"), quantity) OrElse quantity <= 0 Then
            Return "REJECTED: quantity must be a positive whole number"
        ElseIf Not Double.TryParse(form("price"), price) Then
            Return "REJECTED: price must be a number"
        End If

        ledger.Add(transactionHash, $"{form("flowerType")} {quantity} {price}")
        Return "SUCCESS"
    End Function

    ' Answers GET /sync/{deviceName} for the devices named on the command line.
    Private Function SyncDevice(context As HttpListenerContext) As String
        Dim path As String = context.Request.Url.AbsolutePath
        If path.StartsWith("/sync/") AndAlso knownDevices.Contains(Uri.UnescapeDataString(path.Substring(6))) Then
            Return "SYNC_SUCCESS"
        End If
        context.Response.StatusCode = 404
        Return "ERROR: unknown device"
    End Function
End Module
