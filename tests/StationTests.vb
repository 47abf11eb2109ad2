Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports Xunit

' Tests that share FlowerSystemLog.txt, Users.txt or the console run one at a time in this collection.
<Collection("Station")>
Public Class StationTests
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test starts from the station's initial state:
    ''' humidity 50, temperature 25, tank 1000.
    ''' </summary>
    Private ReadOnly station As New FlowerHumidSystem()

    ''' <summary>
    ''' Runs before each test; deleting the log, which File.Delete allows even when it is absent,
    ''' means every log assertion sees only this test's lines.
    ''' </summary>
    Public Sub New()
        File.Delete("FlowerSystemLog.txt")
    End Sub

    ''' <summary>
    ''' Gives an empty string when nothing has been logged yet, so a test can assert that a step
    ''' logged nothing.
    ''' </summary>
    Private Function LogText() As String
        Return If(File.Exists("FlowerSystemLog.txt"), File.ReadAllText("FlowerSystemLog.txt"), "")
    End Function

    ''' <summary>
    ''' Console.Out is process-wide, so callers must be in the Station collection; Finally restores
    ''' the original writer even when the action throws.
    ''' </summary>
    Friend Shared Function CaptureOutput(action As Action) As String
        Dim original As TextWriter = Console.Out
        Dim output As New StringWriter()
        Console.SetOut(output)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        Return output.ToString()
    End Function

    <Fact>
    Public Sub ShowingForm1StartsTheStation()
        Using form As New Form1()
            form.Show()
        End Using
        Assert.Contains("System Initialized", LogText())
    End Sub

    <Fact>
    Public Sub ClimateStepsMoveOneStepAndSwitchThePumpOnce()
        station.CheckWaterTankLevel()
        station.AdjustHumidity()
        station.MonitorTemperature()
        Assert.Equal(50.0, station.GetHumidityLevel())
        Assert.Equal(25.0, station.GetTemperature())
        ' At humidity 50 and temperature 25 all three checks are in range, so none of them may
        ' write to the log.
        Assert.Equal("", LogText())

        ' Re-rolls the simulated sensor, which stores each reading, until humidity is below 40 so
        ' AdjustHumidity must act.
        Do : Loop Until station.SimulateHumiditySensor() < 40
        Dim lowHumidity As Double = station.GetHumidityLevel()
        station.AdjustHumidity()
        station.ActivateWaterPump()
        Assert.Equal(lowHumidity + 10, station.GetHumidityLevel())
        Assert.True(station.GetPumpStatus())
        ' Counting matches rather than using Contains checks that the pump switch is logged
        ' exactly once across AdjustHumidity and ActivateWaterPump.
        Assert.Equal(1, Regex.Matches(LogText(), "Water pump activated").Count)

        Do : Loop Until station.SimulateHumiditySensor() > 70
        Dim highHumidity As Double = station.GetHumidityLevel()
        station.AdjustHumidity()
        station.DeactivateWaterPump()
        ' Above 70 the step is reversed: humidity drops by 10 and the pump ends off.
        Assert.Equal(highHumidity - 10, station.GetHumidityLevel())
        Assert.False(station.GetPumpStatus())
        Assert.Equal(1, Regex.Matches(LogText(), "Water pump deactivated").Count)

        Do : Loop Until station.SimulateTemperatureSensor() < 20
        Dim lowTemperature As Double = station.GetTemperature()
        station.MonitorTemperature()
        ' Temperature moves by 5 per call: below 20 it rises, above 30 it falls.
        Assert.Equal(lowTemperature + 5, station.GetTemperature())
        Do : Loop Until station.SimulateTemperatureSensor() > 30
        Dim highTemperature As Double = station.GetTemperature()
        station.MonitorTemperature()
        Assert.Equal(highTemperature - 5, station.GetTemperature())
    End Sub

    <Fact>
    Public Sub DistributeFlowersTakesOnlyStockOfAKnownType()
        station.DistributeFlowers("Roses", 100)
        station.DistributeFlowers("Roses", 1)
        ' The first call takes all 100 Roses, so the second fails for stock; type names are
        ' case-sensitive, so roses counts as absent rather than short.
        station.DistributeFlowers("roses", 1)
        Assert.Equal(0, station.GetFlowerInventory()("Roses"))
        Dim log As String = LogText()
        Assert.Contains("100 Roses distributed.", log)
        Assert.Contains("Failed to distribute Roses. Insufficient stock.", log)
        Assert.Contains("Failed to distribute roses. Not in inventory.", log)
    End Sub

    <Fact>
    Public Sub FanSpeedStaysFrom0To100()
        station.RegulateFan(80)
        station.RegulateFan(101)
        station.RegulateFan(-1)
        ' 101 and -1 are outside 0 to 100 and are ignored, so the speed stays 80 and only one
        ' adjustment is logged.
        Assert.Equal(80, station.GetFanSpeed())
        Assert.Equal(1, Regex.Matches(LogText(), "Fan speed adjusted").Count)
        Assert.Equal(50, station.OptimizeFanSpeed(30, 10))
        Assert.Equal(100, station.OptimizeFanSpeed(90, 40))
        ' The optimized speed is clamped into 0 to 100 at both ends.
        Assert.Equal(0, station.OptimizeFanSpeed(-50, 0))
    End Sub

    <Fact>
    Public Sub LogEventAppendsALinePerCall()
        station.LogEvent("first")
        station.LogEvent("second")
        Dim lines As String() = File.ReadAllLines("FlowerSystemLog.txt")
        Assert.Equal(2, lines.Length)
        ' Each line carries a prefix before ': ', so only the end of the line is compared.
        Assert.EndsWith(": first", lines(0))
        Assert.EndsWith(": second", lines(1))
    End Sub

    <Fact>
    Public Sub HealthReportShowsTheCurrentState()
        station.RegulateFan(30)
        station.ActivateWaterPump()
        Dim report As String = station.GenerateSystemHealthReport()
        Assert.Contains("Current Humidity: 50%", report)
        Assert.Contains("Water Tank Level: 1000 liters", report)
        Assert.Contains("Pump Status: Active", report)
        Assert.Contains("Fan Speed: 30%", report)
    End Sub

    <Fact>
    Public Sub SimulatedSensorsStoreReadingsInRange()
        Dim humidity As Double = station.SimulateHumiditySensor()
        ' Humidity readings fall in 30 to 79 and temperature in 15 to 34, and each becomes the
        ' stored current value.
        Assert.InRange(humidity, 30, 79)
        Assert.Equal(humidity, station.GetHumidityLevel())
        Dim temperature As Double = station.SimulateTemperatureSensor()
        Assert.InRange(temperature, 15, 34)
        Assert.Equal(temperature, station.GetTemperature())
    End Sub

    <Fact>
    Public Sub SensorDataIsSummarisedCheckedAndCompressed()
        Dim summary As Dictionary(Of String, Double) = station.ProcessSensorData(New List(Of Double) From {10, 20, 60})
        ' (10 + 20 + 60) / 3 = 30; an empty list must fail with AggregateException.
        Assert.Equal(30.0, summary("Average"))
        Assert.Equal(60.0, summary("Maximum"))
        Assert.Equal(10.0, summary("Minimum"))
        Assert.Throws(Of AggregateException)(Function() station.ProcessSensorData(New List(Of Double)))
        ' With threshold 15, only the 40 at zero-based index 2 is flagged among 10, 10, 40.
        Assert.Equal(New Integer() {2}, station.DetectAnomalies(New List(Of Double) From {10, 10, 40}, 15))
        Dim compressed As Byte() = station.CompressSensorLogs("Humidity 50%")
        ' Decompressing the bytes must give back the exact input, so the result is a gzip stream.
        Using reader As New StreamReader(New GZipStream(New MemoryStream(compressed), CompressionMode.Decompress))
            Assert.Equal("Humidity 50%", reader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub HumidifierNeedsMaintenanceAndPumpHasNoFault()
        ' A fresh station must already need humidifier maintenance and report No Faults.
        Assert.True(station.HumidifierRequiresMaintenance())
        Assert.Equal("No Faults", station.DetectFault())
    End Sub

    <Fact>
    Public Sub AlertsOfMediumAndHighSeverityAreLogged()
        Assert.True(station.GenerateAlert("Tank", "HIGH"))
        ' Severity matching ignores case: medium is logged like HIGH, and low is not logged at
        ' all.
        station.GenerateAlert("Fan", "medium")
        station.GenerateAlert("Door", "low")
        Dim log As String = LogText()
        Assert.Contains("ALERT: Tank - Severity: HIGH", log)
        Assert.Contains("ALERT: Fan - Severity: medium", log)
        Assert.DoesNotContain("Door", log)
    End Sub

    <Fact>
    Public Sub InventoryIsReplenishedBelowThresholdAndDemandForecast()
        ' With threshold 50, Orchids needs replenishing and Roses at 100 does not; an unknown type
        ' throws.
        Assert.True(station.ShouldReplenishInventory("Orchids", 50))
        Assert.False(station.ShouldReplenishInventory("Roses", 50))
        Assert.Throws(Of KeyNotFoundException)(Function() station.ShouldReplenishInventory("Daisies", 1))
        ' 168 over 7 days is 24 Roses a day.
        Assert.Equal(168, station.PredictInventoryDemand("Roses", 7))
        Assert.True(station.PredictDemandUsingNeuralNetwork("Roses", New List(Of Integer) From {10, 15, 20, 25, 30}) >= 0)
    End Sub

    <Fact>
    Public Sub ClimateIsSteeredTowardTargetsOnACopy()
        ' These calls return results on a copy: after them temperature and humidity still read 25
        ' and 50.
        Assert.Equal(22.5, station.AdjustTemperatureTo(22))
        Assert.True(station.AdjustHumidityLevel(60))
        Assert.False(station.AdjustHumidityLevel(100))
        Assert.Equal(25.0, station.GetTemperature())
        Assert.Equal(50.0, station.GetHumidityLevel())
        Assert.Equal(60.0, station.PredictHumidityLevel(10))
    End Sub

    <Fact>
    Public Sub WateringAndEnergySchedules()
        Dim schedule As Dictionary(Of Date, Integer) = station.ScheduleRegularWatering(3)
        Assert.Equal(3, schedule.Count)
        Assert.All(schedule.Values, Sub(amount) Assert.InRange(amount, 10, 49))
        ' One dated entry per requested count, each amount 10 to 49; a count of zero gives an
        ' empty schedule.
        Assert.Empty(station.ScheduleRegularWatering(0))
        Assert.True(station.ScheduleEnergyEfficientOperation("Fan", New TimeSpan(13, 0, 0), New TimeSpan(17, 0, 0)))
        ' A 13:00 to 17:00 window is accepted for the Fan, while 11:00 to 12:00 is refused.
        Assert.False(station.ScheduleEnergyEfficientOperation("Fan", New TimeSpan(11, 0, 0), New TimeSpan(12, 0, 0)))
    End Sub

    <Fact>
    Public Sub QualityInspectionPassesFromAScoreOf75()
        Dim passed As Boolean
        Dim output As String = CaptureOutput(Sub() passed = station.PerformFlowerQualityInspection("Roses"))
        ' Group 2 holds the score printed on the console; scores range 50 to 99 and pass from 75.
        Dim score As Double = Double.Parse(Regex.Match(output, "inspection (passed|failed)\. Score: ([\d.]+)").Groups(2).Value)
        Assert.InRange(score, 50, 99)
        Assert.Equal(score >= 75, passed)
    End Sub
End Class
