Public Class Form1

    ''' <summary>
    ''' These are Shared: one value per process, visible to any code in the assembly.
    ''' </summary>
    Friend Shared Tnum As Integer = 0
    Friend Shared Cnum As Integer = 48


End Class
