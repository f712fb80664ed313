' Stand-in for a vendor's field-device driver (COM DTM) of a pressure sensor. It requires the
' protocol FIELDBUS, so it sits under a channel. Its simulated device measures a value of its own.
<System.Runtime.InteropServices.ProgId("PWDrivers.SensorDTM")> _
Public Class clsSensorDTM
    Inherits clsDtmBase

    Protected Overrides ReadOnly Property Nicname() As String
        Get
            Return "pw-sensor"
        End Get
    End Property

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return "Drucksensor (Stellvertreter)"
        End Get
    End Property

    Public Overrides Sub SetDefaultParameters()
        m_Parameters.Clear()
        m_Parameters.Add("Address", 1)
        m_Parameters.Add("Tag", "PT 100")
        m_Parameters.Add("Unit", "bar")
        m_Parameters.Add("RangeMax", 10.0)
        m_Parameters.Add("Value", 0.0)
    End Sub

    Protected Overrides Sub InitDevice(ByVal values As Dictionary(Of String, Object))
        values("Value") = 1.25
    End Sub
End Class
