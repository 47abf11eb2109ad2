''' <summary>
''' Creates a FlowerHumidSystem when the form loads and runs its startup checks, which print and
''' log.
''' </summary>
Public Class Form1

    Friend Shared Tnum As Integer = 0
    Friend Shared Cnum As Integer = 48

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim station As New FlowerHumidSystem()
        station.InitializeSystem()
    End Sub

End Class
