' Models a climate and stock controller for stored flowers. The constructor seeds the humidity,
' temperature, tank level, fan speed, pump state and flower inventory fields, and the control
' methods then read or nudge them. Most methods report through Console, and many also append a
' timestamped line to a text log via LogEvent, so calls have file side effects. Several private
' helpers return fixed tables or random numbers, and lookups into those tables throw
' KeyNotFoundException for names they lack. Some routines block the calling thread with
' Thread.Sleep for seconds or minutes, and two make HTTP calls through WebClient.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Security.Cryptography

Public Class FlowerHumidSystem
    Dim humidityLevel As Double
    Dim temperature As Double
    ''' <summary>
    ''' Keyed by flower name with the default comparer, so lookups are case-sensitive: "roses" does
    ''' not match "Roses".
    ''' </summary>
    Dim flowerInventory As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Reported as liters; after the constructor sets it, only CheckWaterTankLevel,
    ''' GetWaterTankLevel and GetAvailableResourceAmount read it.
    ''' </summary>
    Dim waterTankLevel As Integer
    Dim fanSpeed As Integer
    Dim pumpStatus As Boolean
    ''' <summary>
    ''' A relative path, so the log lands in the process's current working directory.
    ''' </summary>
    Dim logFile As String

    ''' <summary>
    ''' Runs the startup checks in order: tank, humidity, temperature, then a log entry. With the
    ''' constructor defaults (1000 liters, 50%, 25°C), each check takes its normal branch and
    ''' changes nothing.
    ''' </summary>
    Public Sub InitializeSystem()
        Console.WriteLine("Initializing Flower Distribution and Humid System...")
        CheckWaterTankLevel()
        AdjustHumidity()
        MonitorTemperature()
        LogEvent("System Initialized")
    End Sub

    Public Sub CheckWaterTankLevel()
        ' The low-water boundary is strict: 199 liters warns and logs, while 200 prints the level
        ' and writes no log entry.
        If waterTankLevel < 200 Then
            Console.WriteLine("Warning: Water tank level is low. Please refill.")
            LogEvent("Water tank level is low.")
        Else
            Console.WriteLine($"Water tank level is {waterTankLevel} liters.")
        End If
    End Sub

    ''' <summary>
    ''' Starts every value inside the "normal" bands that AdjustHumidity (40–70) and
    ''' MonitorTemperature (20–30) test for, with the pump off.
    ''' </summary>
    Public Sub New()
        humidityLevel = 50
        temperature = 25
        flowerInventory = New Dictionary(Of String, Integer) From {
            {"Roses", 100},
            {"Lilies", 50},
            {"Tulips", 75},
            {"Orchids", 30}
        }
        waterTankLevel = 1000
        fanSpeed = 50
        pumpStatus = False
        logFile = "FlowerSystemLog.txt"
    End Sub

    ''' <summary>
    ''' Makes one fixed 10-point step per call rather than moving straight to a target. For example,
    ''' 35% becomes 45% and turns the pump on, while 75% becomes 65% and turns it off. Both 40 and
    ''' 70 count as optimal.
    ''' </summary>
    Public Sub AdjustHumidity()
        If humidityLevel < 40 Then
            Console.WriteLine("Humidity is low. Increasing humidity...")
            humidityLevel += 10
            ActivateWaterPump()
        ElseIf humidityLevel > 70 Then
            Console.WriteLine("Humidity is high. Decreasing humidity...")
            humidityLevel -= 10
            DeactivateWaterPump()
        Else
            Console.WriteLine($"Humidity level is optimal at {humidityLevel}%.")
        End If
    End Sub

    ''' <summary>
    ''' Makes one 5-degree step per call toward the 20–30°C band and writes no log entry. For
    ''' example, 18°C becomes 23°C, and 33°C becomes 28°C.
    ''' </summary>
    Public Sub MonitorTemperature()
        If temperature < 20 Then
            Console.WriteLine("Temperature is low. Heating up...")
            temperature += 5
        ElseIf temperature > 30 Then
            Console.WriteLine("Temperature is high. Cooling down...")
            temperature -= 5
        Else
            Console.WriteLine($"Temperature is optimal at {temperature}°C.")
        End If
    End Sub

    ''' <summary>
    ''' Only an actual state change is logged, so repeated calls while the pump is on just print a
    ''' notice.
    ''' </summary>
    Public Sub ActivateWaterPump()
        If Not pumpStatus Then
            pumpStatus = True
            Console.WriteLine("Water pump activated.")
            LogEvent("Water pump activated.")
        Else
            Console.WriteLine("Water pump is already active.")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ActivateWaterPump: only a real change from on to off writes to the log.
    ''' </summary>
    Public Sub DeactivateWaterPump()
        If pumpStatus Then
            pumpStatus = False
            Console.WriteLine("Water pump deactivated.")
            LogEvent("Water pump deactivated.")
        Else
            Console.WriteLine("Water pump is already inactive.")
        End If
    End Sub

    ''' <summary>
    ''' Unknown flower types and short stock both leave the inventory untouched and log a failure.
    ''' For example, with 30 Orchids, requesting 30 leaves 0, while requesting 31 fails.
    ''' </summary>
    Public Sub DistributeFlowers(flowerType As String, quantity As Integer)
        If flowerInventory.ContainsKey(flowerType) Then
            If flowerInventory(flowerType) >= quantity Then
                flowerInventory(flowerType) -= quantity
                Console.WriteLine($"{quantity} {flowerType} distributed. Remaining: {flowerInventory(flowerType)}")
                LogEvent($"{quantity} {flowerType} distributed.")
            Else
                Console.WriteLine($"Insufficient {flowerType} in inventory.")
                LogEvent($"Failed to distribute {flowerType}. Insufficient stock.")
            End If
        Else
            Console.WriteLine($"Flower type {flowerType} not found in inventory.")
            LogEvent($"Failed to distribute {flowerType}. Not in inventory.")
        End If
    End Sub

    ''' <summary>
    ''' The range is inclusive at both ends. Out-of-range speeds keep the previous fanSpeed and,
    ''' unlike a successful change, write nothing to the log.
    ''' </summary>
    Public Sub RegulateFan(speed As Integer)
        If speed >= 0 And speed <= 100 Then
            fanSpeed = speed
            Console.WriteLine($"Fan speed adjusted to {fanSpeed}%.")
            LogEvent($"Fan speed adjusted to {fanSpeed}%.")
        Else
            Console.WriteLine("Invalid fan speed. Speed must be between 0% and 100%.")
        End If
    End Sub

    ''' <summary>
    ''' Opens the file in append mode for each message, creating it if it is absent, and closes it
    ''' again through Using. DateTime.Now is formatted with the current culture.
    ''' </summary>
    Public Sub LogEvent(logMessage As String)
        Using writer As New StreamWriter(logFile, True)
            writer.WriteLine($"{DateTime.Now}: {logMessage}")
        End Using
        Console.WriteLine($"Logged: {logMessage}")
    End Sub

    Public Function GetHumidityLevel() As Double
        Return humidityLevel
    End Function

    Public Function GetTemperature() As Double
        Return temperature
    End Function

    Public Function GetWaterTankLevel() As Integer
        Return waterTankLevel
    End Function

    Public Function GetPumpStatus() As Boolean
        Return pumpStatus
    End Function

    Public Function GetFanSpeed() As Integer
        Return fanSpeed
    End Function

    ''' <summary>
    ''' Returns the class's own dictionary, not a copy, so a caller that edits it changes the stock
    ''' seen by DistributeFlowers and AllocateResources.
    ''' </summary>
    Public Function GetFlowerInventory() As Dictionary(Of String, Integer)
        Return flowerInventory
    End Function

    ''' <summary>
    ''' Random.Next excludes its upper bound, so readings fall from 30 to 79. The reading overwrites
    ''' humidityLevel, so later AdjustHumidity calls act on it.
    ''' </summary>
    Public Function SimulateHumiditySensor() As Double
        Dim rand As New Random()
        humidityLevel = rand.Next(30, 80)
        Console.WriteLine($"Simulated humidity sensor reading: {humidityLevel}%")
        Return humidityLevel
    End Function

    ''' <summary>
    ''' Produces whole degrees from 15 to 34 and stores them in temperature for MonitorTemperature
    ''' and the health report.
    ''' </summary>
    Public Function SimulateTemperatureSensor() As Double
        Dim rand As New Random()
        temperature = rand.Next(15, 35)
        Console.WriteLine($"Simulated temperature sensor reading: {temperature}°C")
        Return temperature
    End Function

    ''' <summary>
    ''' Pauses half a second for each key, so the four default flowers take about two seconds.
    ''' </summary>
    Private Sub IterateFlowerInventory()
        For Each flower As String In flowerInventory.Keys
            Console.WriteLine($"Processing {flower}...")
            Thread.Sleep(500)
        Next
    End Sub

    ''' <summary>
    ''' Calls AdjustHumidity ten times, one second apart. Starting from 20%, humidity reaches 40%
    ''' after two calls, and the remaining calls report optimal.
    ''' </summary>
    Private Sub LoopWaterPumpCheck()
        For i As Integer = 1 To 10
            AdjustHumidity()
            Thread.Sleep(1000)
        Next
    End Sub

    ''' <summary>
    ''' Operating hours take precedence, so the humidity readings are examined only when hours are
    ''' 500 or fewer. With GetOperationalHours returning 600, the first branch is the one taken.
    ''' </summary>
    Public Function HumidifierRequiresMaintenance() As Boolean
        Dim maintenanceNeeded As Boolean = False

        Dim operationalHours As Integer = GetOperationalHours()
        Dim humidityReadings As List(Of Double) = GetRecentHumidityReadings()

        ' Check operational hours first, then humidity spike/drop events
        If operationalHours > 500 Then
            Console.WriteLine("Humidifier has exceeded 500 operational hours. Maintenance required.")
            maintenanceNeeded = True
        ElseIf humidityReadings.Exists(Function(reading) reading < 30 Or reading > 80) Then
            Console.WriteLine("Abnormal humidity readings detected. Maintenance recommended.")
            maintenanceNeeded = True
        Else
            Console.WriteLine("Humidifier is operating within normal parameters.")
        End If

        Return maintenanceNeeded
    End Function

    ''' <summary>
    ''' Only reports an order size and returns a flag; the inventory is not changed. A flower type
    ''' missing from the dictionary throws KeyNotFoundException.
    ''' </summary>
    Public Function ShouldReplenishInventory(flowerType As String, minimumThreshold As Integer) As Boolean
        Dim replenishmentNeeded As Boolean = False
        Dim currentStock As Integer = GetFlowerInventory()(flowerType)

        If currentStock < minimumThreshold Then
            ' Orders enough to reach twice the threshold. For example, a threshold of 50 with a
            ' stock of 30 gives 2×50−30 = 70 units.
            Dim orderQuantity As Integer = (minimumThreshold * 2) - currentStock
            Console.WriteLine($"Replenishing {flowerType} stock by ordering {orderQuantity} units.")
            replenishmentNeeded = True
        Else
            Console.WriteLine($"{flowerType} stock is sufficient. No replenishment needed.")
        End If

        Return replenishmentNeeded
    End Function

    ''' <summary>
    ''' Steps a local copy in 0.5° increments, so the temperature field keeps its value. The result
    ''' stops within 0.5° of the target, not exactly on it.
    ''' </summary>
    Public Function AdjustTemperatureTo(targetTemperature As Double) As Double
        Dim currentTemp As Double = GetTemperature()
        Dim adjustmentStep As Double = 0.5

        ' For example, going from 25 to 27 prints 25.5, 26 and 26.5. At 26.5 the gap is exactly
        ' 0.5, which is not greater than the step, so the loop stops there.
        While Math.Abs(currentTemp - targetTemperature) > adjustmentStep
            If currentTemp > targetTemperature Then
                currentTemp -= adjustmentStep
                Console.WriteLine($"Cooling down... Current temperature: {currentTemp}°C")
            Else
                currentTemp += adjustmentStep
                Console.WriteLine($"Heating up... Current temperature: {currentTemp}°C")
            End If
            Thread.Sleep(500)
        End While

        Console.WriteLine($"Temperature stabilized at {currentTemp}°C")
        Return currentTemp
    End Function

    ''' <summary>
    ''' Collects one random value from 0 to 99 per second until the duration has elapsed. A duration
    ''' of 3 yields about three points, and 0 or less returns an empty list.
    ''' </summary>
    Public Function StreamSensorData(sensorName As String, duration As Integer) As List(Of Double)
        Dim dataPoints As New List(Of Double)
        Dim rand As New Random()
        Dim endTime As DateTime = DateTime.Now.AddSeconds(duration)

        Console.WriteLine($"Streaming {sensorName} data for {duration} seconds...")

        ' The time is checked before each sleep, so one extra reading can be taken just before
        ' endTime.
        While DateTime.Now < endTime
            Dim dataPoint As Double = rand.Next(0, 100)
            dataPoints.Add(dataPoint)
            Console.WriteLine($"{sensorName} reading: {dataPoint}")
            Thread.Sleep(1000)
        End While

        Return dataPoints
    End Function

    ''' <summary>
    ''' Pressure is tested first, so only one fault message is printed even if both values are out
    ''' of range. With the helper values 75 and 3.5, the result is "No Faults".
    ''' </summary>
    Public Function DetectFault() As String
        Dim faultDetected As Boolean = False
        Dim pumpPressure As Double = GetPumpPressure()
        Dim pumpVibration As Double = GetPumpVibration()

        ' The pressure band 10–100 is inclusive: only values outside it count as abnormal.
        If pumpPressure < 10 Or pumpPressure > 100 Then
            faultDetected = True
            Console.WriteLine("Fault detected: Abnormal pump pressure.")
        ElseIf pumpVibration > 5 Then
            faultDetected = True
            Console.WriteLine("Fault detected: Excessive pump vibration.")
        End If

        Return If(faultDetected, "Fault Detected", "No Faults")
    End Function

    ''' <summary>
    ''' The parameters shadow the fields of the same names, so this uses only the caller's values
    ''' and neither reads nor changes the stored state or fanSpeed.
    ''' </summary>
    Public Function OptimizeFanSpeed(humidityLevel As Double, temperature As Double) As Integer
        Dim optimalFanSpeed As Integer = 50 ' Default speed

        ' Example: Higher humidity and temperature require higher fan speed
        Dim humidityFactor As Double = humidityLevel / 100
        Dim temperatureFactor As Double = temperature / 50

        ' The sum is converted to Integer when it is stored. For example, 30% and 10°C give (0.3 +
        ' 0.2) × 100 = 50, while 60% and 25°C give 110, which the next step clamps to 100.
        optimalFanSpeed = (humidityFactor + temperatureFactor) * 100

        ' Ensure fan speed is within valid range
        optimalFanSpeed = Math.Min(Math.Max(optimalFanSpeed, 0), 100)
        Console.WriteLine($"Optimized fan speed: {optimalFanSpeed}% based on humidity {humidityLevel}% and temperature {temperature}°C.")

        Return optimalFanSpeed
    End Function

    ''' <summary>
    ''' The locals shadow the fields, so the report reflects the getters' values at the moment of
    ''' the call. The same text is both printed and returned.
    ''' </summary>
    Public Function GenerateSystemHealthReport() As String
        Dim reportBuilder As New StringBuilder()

        Dim humidityLevel As Double = GetHumidityLevel()
        Dim temperature As Double = GetTemperature()
        Dim waterTankLevel As Integer = GetWaterTankLevel()
        Dim pumpStatus As Boolean = GetPumpStatus()
        Dim fanSpeed As Integer = GetFanSpeed()

        reportBuilder.AppendLine("=== System Health Report ===")
        reportBuilder.AppendLine($"Current Humidity: {humidityLevel}%")
        reportBuilder.AppendLine($"Current Temperature: {temperature}°C")
        reportBuilder.AppendLine($"Water Tank Level: {waterTankLevel} liters")
        reportBuilder.AppendLine($"Pump Status: {If(pumpStatus, "Active", "Inactive")}")
        reportBuilder.AppendLine($"Fan Speed: {fanSpeed}%")
        reportBuilder.AppendLine("============================")

        Console.WriteLine(reportBuilder.ToString())
        Return reportBuilder.ToString()
    End Function

    ''' <summary>
    ''' Uses the mean daily sales scaled by the day count plus a 20% margin; with no history, the
    ''' result is 0.
    ''' </summary>
    Public Function PredictInventoryDemand(flowerType As String, forecastDays As Integer) As Integer
        Dim predictedDemand As Integer = 0

        Dim historicalSalesData As List(Of Integer) = GetHistoricalSalesData(flowerType)

        If historicalSalesData.Count > 0 Then
            Dim averageDailySales As Double = historicalSalesData.Average()
            ' With the fixed history {10, 15, 20, 25, 30}, the average is 20, so 7 days gives 20 ×
            ' 7 × 1.2 = 168. The product is converted to Integer when it is assigned.
            predictedDemand = averageDailySales * forecastDays * 1.2 ' Adding a 20% buffer

            Console.WriteLine($"Forecasted demand for {flowerType} in {forecastDays} days: {predictedDemand} units.")
        Else
            Console.WriteLine($"No historical data available for {flowerType}.")
        End If

        Return predictedDemand
    End Function

    ''' <summary>
    ''' The return value is always True whatever the severity. A severity that is Nothing makes
    ''' ToLower throw before any notification is sent.
    ''' </summary>
    Public Function GenerateAlert(alertType As String, severity As String) As Boolean
        ' For simplicity, we assume alerts are always successfully generated
        Dim alertMessage As String = $"ALERT: {alertType} - Severity: {severity}"
        Console.WriteLine(alertMessage)

        ' Critical alerts trigger additional notifications
        Dim notificationLevel As String = severity.ToLower()
        ' The levels are cumulative: low only notifies, medium also logs, and high also runs the
        ' emergency routine. Any other severity text just prints the alert.
        Select Case notificationLevel
            Case "low"
                SendNotification("Low Priority: " & alertType)
            Case "medium"
                SendNotification("Medium Priority: " & alertType)
                LogEvent(alertMessage)
            Case "high"
                SendNotification("High Priority: " & alertType)
                LogEvent(alertMessage)
                TriggerEmergencyProtocol()
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Looks up the device's draw first, so an unknown name throws before any waiting starts. The
    ''' loop then blocks for whole minutes.
    ''' </summary>
    Public Function MonitorEnergyConsumption(deviceName As String, monitoringDuration As Integer) As Double
        Dim totalEnergyUsed As Double = 0.0

        Dim powerConsumption As Double = GetDevicePowerConsumption(deviceName)

        Dim endTime As DateTime = DateTime.Now.AddMinutes(monitoringDuration)
        Console.WriteLine($"Monitoring energy consumption for {deviceName} over {monitoringDuration} minutes...")

        While DateTime.Now < endTime
            ' Each pass adds the draw times one minute expressed in hours, which matches the
            ' 60-second sleep. For example, WaterPump at 2 over 3 minutes accumulates about 0.10.
            totalEnergyUsed += powerConsumption * 0.01667
            Thread.Sleep(60000)
        End While

        Console.WriteLine($"Total energy consumed by {deviceName}: {totalEnergyUsed:F2} kWh")
        Return totalEnergyUsed
    End Function

    ''' <summary>
    ''' Returns a constant, which decides the outcome of HumidifierRequiresMaintenance.
    ''' </summary>
    Private Function GetOperationalHours() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' These readings all lie within 30–80, so they never trigger the abnormal-reading branch.
    ''' </summary>
    Private Function GetRecentHumidityReadings() As List(Of Double)
        Return New List(Of Double) From {45.0, 50.0, 55.0}
    End Function

    Private Function GetPumpPressure() As Double
        Return 75.0
    End Function

    Private Function GetPumpVibration() As Double
        Return 3.5
    End Function

    ''' <summary>
    ''' Ignores flowerType and returns the same five values for every flower.
    ''' </summary>
    Private Function GetHistoricalSalesData(flowerType As String) As List(Of Integer)
        Return New List(Of Integer) From {10, 15, 20, 25, 30}
    End Function

    Private Function GetDevicePowerConsumption(deviceName As String) As Double
        Dim powerConsumptions As New Dictionary(Of String, Double) From {
            {"WaterPump", 2},
            {"Fan", 0.5},
            {"Humidifier", 1}
        }
        ' Only WaterPump, Fan and Humidifier are known; any other name throws
        ' KeyNotFoundException.
        Return powerConsumptions(deviceName)
    End Function

    Private Sub SendNotification(message As String)
        Console.WriteLine($"Notification Sent: {message}")
    End Sub

    Private Sub TriggerEmergencyProtocol()
        Console.WriteLine("Emergency protocol triggered!")
    End Sub

    ''' <summary>
    ''' Runs a PID loop on a local copy of humidity, so the humidityLevel field is unchanged.
    ''' Returns True if, after ten steps, the copy is within 1 point of the target.
    ''' </summary>
    Public Function AdjustHumidityLevel(targetHumidity As Double) As Boolean
        Dim kP As Double = 0.8
        Dim kI As Double = 0.2
        Dim kD As Double = 0.1

        Dim currentHumidity As Double = GetHumidityLevel()
        Dim [error] As Double = 0
        Dim integral As Double = 0
        Dim derivative As Double = 0
        Dim previousError As Double = 0
        Dim controlSignal As Double = 0

        ' Trace from 50 toward 60: the first step has error 10, integral 10 and derivative 10,
        ' giving a signal of 8 + 2 + 1 = 11, which moves humidity to 61. The second step has error
        ' −1, integral 9 and derivative −11, giving a signal of −0.1, which moves it to 60.9.
        For i As Integer = 1 To 10 ' Simulating 10 control iterations
            [error] = targetHumidity - currentHumidity
            integral += [error]
            derivative = [error] - previousError
            controlSignal = kP * [error] + kI * integral + kD * derivative

            ' Adjust humidity (positive control signal increases humidity, negative decreases)
            If controlSignal > 0 Then
                Console.WriteLine($"Increasing humidity by {controlSignal:F2}%")
                currentHumidity += controlSignal
            Else
                Console.WriteLine($"Decreasing humidity by {-controlSignal:F2}%")
                currentHumidity -= Math.Abs(controlSignal)
            End If

            previousError = [error]
            Thread.Sleep(500) ' Simulate time for the system to respond
        Next


        ' Final validation of humidity
        If Math.Abs(currentHumidity - targetHumidity) <= 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Computes the average, maximum and minimum in parallel tasks over the same list, which they
    ''' only read. An empty list makes each aggregate throw, and WaitAll then surfaces the errors as
    ''' an AggregateException.
    ''' </summary>
    Public Function ProcessSensorData(sensorData As List(Of Double)) As Dictionary(Of String, Double)
        Dim resultMap As New Dictionary(Of String, Double)

        Dim averageTask As Task(Of Double) = Task.Run(Function()
                                                          Return sensorData.Average()
                                                      End Function)
        Dim maxTask As Task(Of Double) = Task.Run(Function()
                                                      Return sensorData.Max()
                                                  End Function)
        Dim minTask As Task(Of Double) = Task.Run(Function()
                                                      Return sensorData.Min()
                                                  End Function)

        ' Waiting on all three tasks ensures every Result below is ready before the dictionary is
        ' built.
        Task.WaitAll(averageTask, maxTask, minTask)

        resultMap.Add("Average", averageTask.Result)
        resultMap.Add("Maximum", maxTask.Result)
        resultMap.Add("Minimum", minTask.Result)

        Console.WriteLine($"Processed Sensor Data: Avg={resultMap("Average")}, Max={resultMap("Maximum")}, Min={resultMap("Minimum")}")

        Return resultMap
    End Function

    ''' <summary>
    ''' The price is the base price times (1 + factor). For example, Roses at 10 with a factor of
    ''' 0.2 give 12, and a factor of −0.5 halves the price. An unknown flower throws.
    ''' </summary>
    Public Function CalculateDynamicFlowerPrice(flowerType As String, supplyDemandFactor As Double) As Double
        Dim basePrice As Double = GetBasePrice(flowerType)

        Dim priceAdjustment As Double = basePrice * supplyDemandFactor
        Dim dynamicPrice As Double = basePrice + priceAdjustment

        Console.WriteLine($"Dynamic price for {flowerType}: ${dynamicPrice:F2} (Base=${basePrice:F2}, Adjustment=${priceAdjustment:F2})")

        Return dynamicPrice
    End Function

    ''' <summary>
    ''' Flags indexes whose distance from the list average is strictly greater than the threshold.
    ''' For example, {10, 10, 10, 50} has an average of 20, so a threshold of 15 flags only index 3.
    ''' </summary>
    Public Function DetectAnomalies(sensorValues As List(Of Double), threshold As Double) As List(Of Integer)
        Dim anomalyIndices As New List(Of Integer)

        For i As Integer = 0 To sensorValues.Count - 1
            ' The average is recomputed on every pass; since the list is not modified, it stays
            ' the same value each time.
            If Math.Abs(sensorValues(i) - sensorValues.Average()) > threshold Then
                anomalyIndices.Add(i)
                Console.WriteLine($"Anomaly detected at index {i}: Value={sensorValues(i)}")
            End If
        Next

        Return anomalyIndices
    End Function

    ''' <summary>
    ''' Produces one entry per day starting today, with random amounts from 10 to 49 liters. A
    ''' daysAhead of 0 or less returns an empty schedule.
    ''' </summary>
    Public Function ScheduleRegularWatering(daysAhead As Integer) As Dictionary(Of Date, Integer)
        Dim wateringSchedule As New Dictionary(Of Date, Integer)

        Dim rnd As New Random()
        For dayOffset As Integer = 0 To daysAhead - 1
            ' Keys keep the current time of day, not midnight; each offset differs, so Add never
            ' meets a duplicate key.
            Dim scheduledDate As Date = DateTime.Now.AddDays(dayOffset)
            Dim wateringAmount As Integer = rnd.Next(10, 50)
            wateringSchedule.Add(scheduledDate, wateringAmount)
            Console.WriteLine($"Scheduled watering on {scheduledDate.ToShortDateString()}: {wateringAmount} liters")
        Next

        Return wateringSchedule
    End Function

    ''' <summary>
    ''' Requires a redundancy level above 1. With the fixed table, WaterPump (2) and Humidifier (3)
    ''' pass, Fan (1) fails, and unknown modules throw.
    ''' </summary>
    Public Function ImplementSystemFaultTolerance(moduleName As String) As Boolean
        Dim redundancyLevel As Integer = GetRedundancyLevel(moduleName)
        Dim isFaultTolerant As Boolean = False

        If redundancyLevel > 1 Then
            Console.WriteLine($"{moduleName} has redundancy level {redundancyLevel}. Fault tolerance enabled.")
            isFaultTolerant = True
        Else
            Console.WriteLine($"{moduleName} does not meet redundancy requirements. Fault tolerance disabled.")
        End If

        Return isFaultTolerant
    End Function

    ''' <summary>
    ''' Adds a linear drift to the average of the stored readings. The average of {45, 50, 55, 60,
    ''' 65} is 55, so 4 hours ahead gives 57.
    ''' </summary>
    Public Function PredictHumidityLevel(hoursAhead As Integer) As Double
        Dim humidityReadings As List(Of Double) = GetHistoricalHumidityReadings()

        Dim avgHumidity As Double = humidityReadings.Average()
        ' Assumes a rise of 0.5 points per hour; a negative hoursAhead lowers the prediction.
        Dim trendFactor As Double = hoursAhead * 0.5
        Dim predictedHumidity As Double = avgHumidity + trendFactor

        Console.WriteLine($"Predicted humidity in {hoursAhead} hours: {predictedHumidity:F2}%")
        Return predictedHumidity
    End Function

    ''' <summary>
    ''' Succeeds only if no peak slot (12:00 or 18:00) falls inside the inclusive window. For
    ''' example, 13:00–17:00 succeeds, but 11:00–12:00 fails.
    ''' </summary>
    Public Function ScheduleEnergyEfficientOperation(deviceName As String, peakHourStart As TimeSpan, peakHourEnd As TimeSpan) As Boolean
        Dim operationSuccessful As Boolean = False

        Dim energyDemandHours As List(Of TimeSpan) = GetPeakEnergyHours()

        ' If start is later than end, no slot can satisfy both comparisons, so the operation is
        ' scheduled.
        If Not energyDemandHours.Any(Function(timeSlot) timeSlot >= peakHourStart AndAlso timeSlot <= peakHourEnd) Then
            Console.WriteLine($"{deviceName} scheduled for energy-efficient operation between {peakHourStart} and {peakHourEnd}")
            operationSuccessful = True
        Else
            Console.WriteLine($"{deviceName} cannot operate during peak hours. Reschedule required.")
        End If

        Return operationSuccessful
    End Function

    ''' <summary>
    ''' Scores start at 100 and lose 0.5 per simulated minute, with a real one-minute sleep each
    ''' time. A monitoring duration of 0 returns True at once.
    ''' </summary>
    Public Function MonitorFlowerQuality(flowerType As String, monitoringDurationMinutes As Integer) As Boolean
        Dim qualityThreshold As Double = GetFlowerQualityThreshold(flowerType)
        Dim currentQualityScore As Double = 100.0 ' Start with perfect quality
        Dim qualityDecayRatePerMinute As Double = 0.5

        For minute As Integer = 1 To monitoringDurationMinutes
            currentQualityScore -= qualityDecayRatePerMinute
            Console.WriteLine($"Monitoring {flowerType} quality... Current score: {currentQualityScore:F2}")

            ' The comparison is strict. For Roses (threshold 90), 20 minutes ends at exactly 90
            ' and passes, while the 21st minute reaches 89.5 and fails. The check runs before the
            ' sleep, so a failure returns without waiting.
            If currentQualityScore < qualityThreshold Then
                Console.WriteLine($"{flowerType} quality dropped below threshold ({qualityThreshold}). Action required!")
                Return False
            End If
            Thread.Sleep(60000) ' Simulate 1-minute interval
        Next

        Console.WriteLine($"{flowerType} quality maintained above threshold.")
        Return True
    End Function

    ''' <summary>
    ''' Prices cover the same four flowers as the constructor's inventory; any other name throws.
    ''' </summary>
    Private Function GetBasePrice(flowerType As String) As Double
        Dim basePrices As New Dictionary(Of String, Double) From {
            {"Roses", 10},
            {"Lilies", 8},
            {"Tulips", 6},
            {"Orchids", 15}
        }
        Return basePrices(flowerType)
    End Function

    Private Function GetHistoricalHumidityReadings() As List(Of Double)
        Return New List(Of Double) From {45.0, 50.0, 55.0, 60.0, 65.0}
    End Function

    Private Function GetRedundancyLevel(moduleName As String) As Integer
        Dim redundancyLevels As New Dictionary(Of String, Integer) From {
            {"WaterPump", 2},
            {"Fan", 1},
            {"Humidifier", 3}
        }
        Return redundancyLevels(moduleName)
    End Function

    ''' <summary>
    ''' Peak hours are single instants, not ranges, which is why ScheduleEnergyEfficientOperation
    ''' checks whether they fall inside the window.
    ''' </summary>
    Private Function GetPeakEnergyHours() As List(Of TimeSpan)
        Return New List(Of TimeSpan) From {
            New TimeSpan(12, 0, 0),
            New TimeSpan(18, 0, 0)
        }
    End Function

    ''' <summary>
    ''' A higher threshold fails sooner under the fixed decay. Orchids at 95 drop below after 11
    ''' minutes (94.5).
    ''' </summary>
    Private Function GetFlowerQualityThreshold(flowerType As String) As Double
        Dim qualityThresholds As New Dictionary(Of String, Double) From {
            {"Roses", 90},
            {"Lilies", 85},
            {"Tulips", 80},
            {"Orchids", 95}
        }
        Return qualityThresholds(flowerType)
    End Function

    ''' <summary>
    ''' Returns False both when the service's reply lacks "SUCCESS" and when the request throws,
    ''' because the exception is caught and only printed.
    ''' </summary>
    Public Function LogTransactionBlockchain(flowerType As String, quantity As Integer, price As Double) As Boolean
        Dim transactionHash As String = GenerateTransactionHash(flowerType, quantity, price)

        ' The BLOCKCHAIN_API_URL environment variable takes precedence; the built-in address is
        ' used only when the variable is unset.
        Dim blockchainApiUrl As String = If(Environment.GetEnvironmentVariable("BLOCKCHAIN_API_URL"), "http://blockchain-node.example.com")

        Dim logSuccessful As Boolean = False
        Try
            Using client As New Net.WebClient()
                Dim postData As Specialized.NameValueCollection = New Specialized.NameValueCollection()
                postData.Add("transactionHash", transactionHash)
                postData.Add("flowerType", flowerType)
                postData.Add("quantity", quantity.ToString())
                ' Double.ToString uses the current culture, so the decimal separator sent depends
                ' on the machine's settings.
                postData.Add("price", price.ToString())

                Dim responseBytes As Byte() = client.UploadValues(blockchainApiUrl, "POST", postData)
                Dim response As String = Encoding.UTF8.GetString(responseBytes)

                ' This is a substring test, so any reply containing "SUCCESS" anywhere counts as
                ' logged.
                If response.Contains("SUCCESS") Then
                    Console.WriteLine($"Transaction logged successfully: {transactionHash}")
                    logSuccessful = True
                Else
                    Console.WriteLine($"Failed to log transaction: {response}")
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error logging transaction: {ex.Message}")
        End Try

        Return logSuccessful
    End Function

    ''' <summary>
    ''' Builds a one-hidden-layer network with fresh random weights on every call, so the same
    ''' history can give different predictions from call to call. ReLU keeps the result at 0 or
    ''' above.
    ''' </summary>
    Public Function PredictDemandUsingNeuralNetwork(flowerType As String, historicalData As List(Of Integer)) As Integer
        Dim inputLayerSize As Integer = historicalData.Count
        ' CInt uses banker's rounding. For example, 5 inputs give 3.75, which rounds to 4 hidden
        ' units, and 2 inputs give 1.5, which rounds to 2.
        Dim hiddenLayerSize As Integer = CInt(inputLayerSize * 0.75)
        Dim outputLayerSize As Integer = 1

        Dim inputToHiddenWeights As Double(,) = InitializeWeights(inputLayerSize, hiddenLayerSize)
        Dim hiddenToOutputWeights As Double(,) = InitializeWeights(hiddenLayerSize, outputLayerSize)
        Dim hiddenBiases As Double() = InitializeBiases(hiddenLayerSize)
        Dim outputBiases As Double() = InitializeBiases(outputLayerSize)

        ' Each history value feeds one input neuron, so the input length matches the weight matrix
        ' rows.
        Dim inputLayer As Double() = historicalData.Select(Function(x) CDbl(x)).ToArray()
        Dim hiddenLayer As Double() = FeedForward(inputLayer, inputToHiddenWeights, hiddenBiases)
        Dim predictedDemand As Double = FeedForward(hiddenLayer, hiddenToOutputWeights, outputBiases)(0)

        Console.WriteLine($"Predicted demand for {flowerType} using neural network: {CInt(predictedDemand)} units")
        Return CInt(predictedDemand)
    End Function

    ''' <summary>
    ''' Attempts every device even after a failure and returns True only if all succeed; an empty
    ''' list returns True.
    ''' </summary>
    Public Function SynchronizeDevices(deviceNames As List(Of String)) As Boolean
        Dim allDevicesSynced As Boolean = True

        For Each deviceName As String In deviceNames
            Dim syncSuccess As Boolean = SyncDevice(deviceName)
            If Not syncSuccess Then
                Console.WriteLine($"Failed to synchronize device: {deviceName}")
                allDevicesSynced = False
            Else
                Console.WriteLine($"Successfully synchronized device: {deviceName}")
            End If
        Next

        Return allDevicesSynced
    End Function

    ''' <summary>
    ''' Only compares amounts and reports the result; nothing is reserved or deducted. For example,
    ''' Roses with 100 in stock and 120 required fails.
    ''' </summary>
    Public Function AllocateResources(resourceType As String, requiredAmount As Integer) As Boolean
        Dim availableAmount As Integer = GetAvailableResourceAmount(resourceType)
        Dim allocationSuccess As Boolean = False

        If availableAmount >= requiredAmount Then
            Console.WriteLine($"{requiredAmount} units of {resourceType} allocated successfully.")
            allocationSuccess = True
        Else
            Console.WriteLine($"Insufficient {resourceType} available. Required: {requiredAmount}, Available: {availableAmount}")
        End If

        Return allocationSuccess
    End Function

    ''' <summary>
    ''' Writes UTF-8 bytes through GZipStream into memory and returns the gzip-format bytes.
    ''' </summary>
    Public Function CompressSensorLogs(logData As String) As Byte()
        Dim compressedData As Byte()
        Using outputStream As New MemoryStream()
            Using compressor As New Compression.GZipStream(outputStream, Compression.CompressionMode.Compress)
                Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(logData)
                compressor.Write(byteArray, 0, byteArray.Length)
            End Using
            ' Read only after the inner Using has closed the compressor, which flushes the final
            ' gzip block and footer. ToArray still works on the MemoryStream after that close.
            compressedData = outputStream.ToArray()
        End Using

        Console.WriteLine($"Compressed sensor logs size: {compressedData.Length} bytes")
        Return compressedData
    End Function

    ''' <summary>
    ''' Hashes the supplied password the same way the stored hashes are formatted, then looks up the
    ''' user. A missing user file or user name returns False before any comparison.
    ''' </summary>
    Public Function AuthenticateUser(username As String, password As String) As Boolean
        Dim hashedPassword As String = HashPassword(password)

        Dim correctHashedPassword As String = GetUserPasswordHash(username)
        If String.IsNullOrEmpty(correctHashedPassword) Then
            Console.WriteLine($"User {username} not found.")
            Return False
        End If

        ' Stored hex in either letter case matches, because PasswordsMatch ignores case.
        Dim authenticationSuccess As Boolean = PasswordsMatch(hashedPassword, correctHashedPassword)
        If authenticationSuccess Then
            Console.WriteLine($"Access granted for user {username}.")
            Return True
        Else
            Console.WriteLine($"Invalid credentials for user {username}.")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Scores come from AnalyzeFlowerQuality in the range 50–99. The pass mark is inclusive: 75
    ''' passes and 74 fails.
    ''' </summary>
    Public Function PerformFlowerQualityInspection(flowerType As String) As Boolean
        Dim qualityScore As Double = AnalyzeFlowerQuality(flowerType)

        Dim passThreshold As Double = 75.0

        If qualityScore >= passThreshold Then
            Console.WriteLine($"Flower quality inspection passed. Score: {qualityScore:F2}")
            Return True
        Else
            Console.WriteLine($"Flower quality inspection failed. Score: {qualityScore:F2}")
            Return False
        End If
    End Function

    Private Function GenerateTransactionHash(flowerType As String, quantity As Integer, price As Double) As String
        ' Adding DateTime.Now.Ticks makes repeated calls with identical arguments produce
        ' different hashes.
        Dim transactionData As String = $"{flowerType}{quantity}{price}{DateTime.Now.Ticks}"
        Using hasher As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = hasher.ComputeHash(Encoding.UTF8.GetBytes(transactionData))
            ' Produces 64 lowercase hex characters, because the dashes from BitConverter are
            ' removed.
            Return BitConverter.ToString(hashBytes).Replace("-", "").ToLower()
        End Using
    End Function

    ''' <summary>
    ''' Fills an inputSize × outputSize matrix, where row i is an input neuron and column j an
    ''' output neuron.
    ''' </summary>
    Private Function InitializeWeights(inputSize As Integer, outputSize As Integer) As Double(,)
        Dim rng As New Random()
        Dim weights(inputSize - 1, outputSize - 1) As Double

        For i As Integer = 0 To inputSize - 1
            For j As Integer = 0 To outputSize - 1
                ' NextDouble returns values in [0, 1), so each weight falls in [−1, 1).
                weights(i, j) = rng.NextDouble() * 2 - 1
            Next
        Next
        Return weights
    End Function

    ''' <summary>
    ''' Uses the same [−1, 1) range as the weights, one bias per neuron.
    ''' </summary>
    Private Function InitializeBiases(size As Integer) As Double()
        Dim rng As New Random()
        Dim biases(size - 1) As Double
        For i As Integer = 0 To size - 1
            biases(i) = rng.NextDouble() * 2 - 1
        Next
        Return biases
    End Function

    ''' <summary>
    ''' Each output is ReLU(bias_j + Σ input_i × weight(i, j)). The input must have at least as many
    ''' entries as the weight rows, and biases must cover every column.
    ''' </summary>
    Private Function FeedForward(inputLayer As Double(), weights As Double(,), biases As Double()) As Double()
        Dim outputLayer(weights.GetLength(1) - 1) As Double
        For j As Integer = 0 To weights.GetLength(1) - 1
            Dim sum As Double = biases(j)
            For i As Integer = 0 To weights.GetLength(0) - 1
                sum += inputLayer(i) * weights(i, j)
            Next
            ' Negative sums become 0. For example, inputs {1, 2}, weights {0.5, −1} and bias 0.2
            ' give −1.3, which becomes 0.
            outputLayer(j) = Math.Max(0, sum)
        Next

        Return outputLayer
    End Function

    Private Function SyncDevice(deviceName As String) As Boolean
        ' Appends the device name to the base URL from IOT_DEVICE_API_URL, or the built-in base
        ' when the variable is unset, as a /sync/ path segment.
        Dim syncApiUrl As String = $"{If(Environment.GetEnvironmentVariable("IOT_DEVICE_API_URL"), "http://iot-device-api.example.com")}/sync/{deviceName}"

        Dim syncSuccess As Boolean = False
        Try
            Using client As New Net.WebClient()
                Dim response As String = client.DownloadString(syncApiUrl)
                ' Success requires "SYNC_SUCCESS" to appear somewhere in the reply; errors are
                ' printed and yield False.
                If response.Contains("SYNC_SUCCESS") Then
                    syncSuccess = True
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error syncing device {deviceName}: {ex.Message}")
        End Try

        Return syncSuccess
    End Function

    ''' <summary>
    ''' This is a bitwise XOR built from And, Not and Or: 6 (110) and 3 (011) give 5 (101).
    ''' </summary>
    Friend Shared Function ExclusiveOr(first As Integer, second As Integer) As Integer
        Return (first And Not second) Or (Not first And second)
    End Function

    ''' <summary>
    ''' "Water" is checked before the inventory and is case-sensitive; any other unknown resource
    ''' reports 0 available.
    ''' </summary>
    Private Function GetAvailableResourceAmount(resourceType As String) As Integer
        If resourceType = "Water" Then
            Return waterTankLevel
        ElseIf flowerInventory.ContainsKey(resourceType) Then
            Return flowerInventory(resourceType)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Lowercase hex of the SHA-256 hash of the UTF-8 bytes, the same form GetUserPasswordHash
    ''' expects in its file.
    ''' </summary>
    Private Function HashPassword(password As String) As String
        Using hasher As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = hasher.ComputeHash(Encoding.UTF8.GetBytes(password))
            Return BitConverter.ToString(hashBytes).Replace("-", "").ToLower()
        End Using
    End Function

    ''' <summary>
    ''' Users.txt in the working directory holds one "username:sha256-hex-of-password" line per
    ''' user. A missing file or user returns Nothing.
    ''' </summary>
    Private Function GetUserPasswordHash(username As String) As String
        Dim usersFile As String = "Users.txt"
        If Not File.Exists(usersFile) Then Return Nothing
        For Each line As String In File.ReadAllLines(usersFile)
            ' A line with extra colons splits into more than two fields and is skipped. The first
            ' matching line wins, and user names are compared case-sensitively.
            Dim fields As String() = line.Split(":"c)
            If fields.Length = 2 AndAlso fields(0) = username Then Return fields(1)
        Next
        Return Nothing
    End Function

    Private Function PasswordsMatch(password1 As String, password2 As String) As Boolean
        ' Ordinal comparison with case ignored treats uppercase and lowercase hex digests as
        ' equal.
        Return String.Equals(password1, password2, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Random.Next excludes 100, so scores range from 50 to 99.
    ''' </summary>
    Private Function AnalyzeFlowerQuality(flowerType As String) As Double
        Dim rand As New Random()
        Return rand.Next(50, 100)
    End Function

End Class
