Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

''' <summary>
''' Shares the Station collection so that writing Users.txt and capturing the console never overlap
''' with the other classes' tests.
''' </summary>
<Collection("Station")>
Public Class HelperJobTests
    Private ReadOnly station As New FlowerHumidSystem()

    <Fact>
    Public Sub PriceIsBasePriceTimesOnePlusFactor()
        ' 12.0 is a Roses base price of 10 times 1 + 0.2; the check compares to six decimal
        ' places.
        Assert.Equal(12.0, station.CalculateDynamicFlowerPrice("Roses", 0.2), 6)
    End Sub

    <Fact>
    Public Sub UnknownTypesDevicesAndModulesThrow()
        ' Daisies and Heater are not known keys, so each call must throw instead of returning a
        ' default.
        Assert.Throws(Of KeyNotFoundException)(Function() station.CalculateDynamicFlowerPrice("Daisies", 0))
        Assert.Throws(Of KeyNotFoundException)(Function() station.MonitorFlowerQuality("Daisies", 1))
        Assert.Throws(Of KeyNotFoundException)(Function() station.MonitorEnergyConsumption("Heater", 1))
        Assert.Throws(Of KeyNotFoundException)(Function() station.ImplementSystemFaultTolerance("Heater"))
    End Sub

    <Fact>
    Public Sub FaultToleranceNeedsTwoRedundantUnits()
        Assert.True(station.ImplementSystemFaultTolerance("WaterPump"))
        Assert.False(station.ImplementSystemFaultTolerance("Fan"))
    End Sub

    <Fact>
    Public Sub ResourcesAreAllocatedFromTankAndStock()
        Assert.True(station.AllocateResources("Water", 300))
        Assert.True(station.AllocateResources("Roses", 100))
        ' Roses stock is 100, so 101 fails; an unknown resource such as Sand returns False rather
        ' than throwing.
        Assert.False(station.AllocateResources("Roses", 101))
        Assert.False(station.AllocateResources("Sand", 1))
    End Sub

    <Fact>
    Public Sub StreamedReadingsAreWholeNumbersFrom0To99()
        Dim readings As List(Of Double) = station.StreamSensorData("Humidity", 2)
        Assert.NotEmpty(readings)
        Assert.All(readings, Sub(reading)
                                 Assert.InRange(reading, 0, 99)
                                 ' Equality with Math.Floor proves each reading is a whole number.
                                 Assert.Equal(Math.Floor(reading), reading)
                             End Sub)
    End Sub

    <Fact>
    Public Sub UsersAreAuthenticatedFromUsersFile()
        Dim passwordHash As String
        Using hasher As SHA256 = SHA256.Create()
            ' BitConverter gives dash-separated uppercase hex; removing the dashes yields the form
            ' stored after the colon in each name:hash line.
            passwordHash = BitConverter.ToString(hasher.ComputeHash(Encoding.UTF8.GetBytes("s3cret"))).Replace("-", "")
            File.WriteAllLines("Users.txt", {"bob:0000", $"alice:{passwordHash}"})
        End Using
        Try
            Assert.True(station.AuthenticateUser("alice", "s3cret"))
            Assert.False(station.AuthenticateUser("alice", "wrong"))
            ' A user name that equals a password's hash is no account.
            Assert.False(station.AuthenticateUser(passwordHash, "s3cret"))
            ' An unknown user name must print this message to the console.
            Assert.Contains("User carol not found.", StationTests.CaptureOutput(Sub() station.AuthenticateUser("carol", "s3cret")))
        Finally
            ' Runs even when an assertion fails, so no other test finds this users file.
            File.Delete("Users.txt")
        End Try
    End Sub
End Class

' The two monitors take a minute each, so each has its own class and runs beside the others.
Public Class QualityMonitorTests
    <Fact>
    Public Sub QualityStaysAboveThresholdForAMinute()
        Assert.True(New FlowerHumidSystem().MonitorFlowerQuality("Roses", 1))
    End Sub
End Class

Public Class EnergyMonitorTests
    <Fact>
    Public Sub EnergyIsPowerTimesMinutesUsed()
        ' 0.01667 is one minute in hours, rounded, so with the Fan drawing 0.5 the expected energy
        ' is 0.008335.
        Assert.Equal(0.5 * 0.01667, New FlowerHumidSystem().MonitorEnergyConsumption("Fan", 1), 6)
    End Sub
End Class
