' Stand-in for the field: the devices the stand-in drivers talk to. Each simulated device holds its
' own values, keyed by the driver's nickname and its address ("pw-sensor:1"). Connect creates it on
' first use from the driver's values and InitDevice; upload reads from it, download writes to it.
Public Module modSimulation
    Public ReadOnly Devices As New Dictionary(Of String, Dictionary(Of String, Object))
End Module
