' Stand-in for the field: the devices the stand-in drivers talk to. Each simulated device holds its
' own values, keyed by the driver's nickname and its address ("pw-sensor:1"). Connect creates it on
' first use from the driver's values and InitDevice; upload reads from it, download writes to it.
' Field holds, by channel number, the devices on a channel's bus that the project does not hold:
' a sensor and a valve on the first channel, which the channel names when the scan asks it.
Public Module modSimulation
    Public ReadOnly Devices As New Dictionary(Of String, Dictionary(Of String, Object))

    Public ReadOnly Field As New Dictionary(Of Integer, List(Of Object())) From {
        {1, New List(Of Object()) From {Row("PT 100", 1, "pw-sensor"), Row("FV 200", 2, "pw-valve")}},
        {2, New List(Of Object())}}

    ''' <summary>
    ''' A device's answer to the scan: tag, address, device type and manufacturer (as the catalogue
    ''' names its driver's type and vendor), hardware, software and command revision, device
    ''' revision level.
    ''' </summary>
    Public Function Row(ByVal tag As Object, ByVal address As Object, ByVal devicetype As String) As Object()
        Return New Object() {tag, address, devicetype, "PW Stand-in", 1, 1, 5, 1}
    End Function
End Module
