Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports z6CMp3.Stubs

' Starts the stand-ins of stubs/ on free loopback ports and points the station's settings at them.
<Collection("Station")>
Public Class ConnectedJobTests
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets a fresh station.
    ''' </summary>
    Private ReadOnly station As New FlowerHumidSystem()

    Shared Sub New()
        Dim blockchainPort As Integer = FreePort()
        Dim devicePort As Integer = FreePort()
        StandIns.Start(blockchainPort, devicePort, {"WaterPump", "Fan"})
        Environment.SetEnvironmentVariable("BLOCKCHAIN_API_URL", $"http://127.0.0.1:{blockchainPort}")
        Environment.SetEnvironmentVariable("IOT_DEVICE_API_URL", $"http://127.0.0.1:{devicePort}")
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    <Fact>
    Public Sub TransactionIsLoggedAndANegativeQuantityRefused()
        Assert.True(station.LogTransactionBlockchain("Roses", 3, 10.0))
        Assert.False(station.LogTransactionBlockchain("Roses", -3, 10.0))
    End Sub

    <Fact>
    Public Sub DevicesSyncAndAnUnknownOneFailsTheList()
        Assert.True(station.SynchronizeDevices(New List(Of String) From {"WaterPump", "Fan"}))
        Dim output As String = StationTests.CaptureOutput(Sub() Assert.False(station.SynchronizeDevices(New List(Of String) From {"Heater", "Fan"})))
        Assert.Contains("Failed to synchronize device: Heater", output)
        Assert.Contains("Successfully synchronized device: Fan", output)
    End Sub
End Class
