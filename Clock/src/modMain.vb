''' <summary>
''' Holds the shared Configuration that ConfigHelper.Load fills and Save writes out.
''' </summary>
Module modMain

    Public Config As New Configuration
End Module
