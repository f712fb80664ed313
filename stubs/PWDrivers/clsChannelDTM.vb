' Stand-in for a channel of a vendor's communication driver (COM DTM). It requires the protocol
' CHANNEL (it sits under the communication driver) and supports FIELDBUS (field devices sit under it).
<System.Runtime.InteropServices.ProgId("PWDrivers.ChannelDTM")> _
Public Class clsChannelDTM
    Inherits clsDtmBase

    Protected Overrides ReadOnly Property Nicname() As String
        Get
            Return "pw-channel"
        End Get
    End Property

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return "Kanal eines Kommunikationstreibers (Stellvertreter)"
        End Get
    End Property

    Public Overrides Sub SetDefaultParameters()
        m_Parameters.Clear()
        m_Parameters.Add("Channel", 1)
    End Sub
End Class
