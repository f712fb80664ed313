' Stand-in for a vendor's field-device driver (COM DTM) of a control valve. It requires the
' protocol FIELDBUS, so it sits under a channel. Its simulated device stands at a position of its own.
<System.Runtime.InteropServices.ProgId("PWDrivers.ValveDTM")> _
Public Class clsValveDTM
    Inherits clsDtmBase

    Protected Overrides ReadOnly Property Nicname() As String
        Get
            Return "pw-valve"
        End Get
    End Property

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return "Stellventil (Stellvertreter)"
        End Get
    End Property

    Public Overrides Sub SetDefaultParameters()
        m_Parameters.Clear()
        m_Parameters.Add("Address", 2)
        m_Parameters.Add("Tag", "FV 200")
        m_Parameters.Add("Position", 0.0)
    End Sub

    Protected Overrides Sub InitDevice(ByVal values As Dictionary(Of String, Object))
        values("Position") = 35.0
    End Sub
End Class
