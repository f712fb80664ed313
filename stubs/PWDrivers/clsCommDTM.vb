' Stand-in for a vendor's communication driver (COM DTM): a PC interface with two channels. Create
' gives it two channel drivers; its child protocol CHANNEL lets channels sit under it.
<System.Runtime.InteropServices.ProgId("PWDrivers.CommDTM")> _
Public Class clsCommDTM
    Inherits clsDtmBase

    Protected Overrides ReadOnly Property Nicname() As String
        Get
            Return "pw-comm"
        End Get
    End Property

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return "Kommunikationstreiber mit zwei Kanälen (Stellvertreter)"
        End Get
    End Property

    Public Overrides Sub SetDefaultParameters()
        m_Parameters.Clear()
        m_Parameters.Add("Port", "COM1")
        m_Parameters.Add("Baudrate", 9600)
    End Sub

    Public Overrides Function Create(ByVal parent As PACTwareConfigDTM) As Boolean
        Dim channel As clsChannelDTM
        For i As Integer = 1 To 2
            channel = New clsChannelDTM
            channel.Parameter.Item("Channel").value = i
            channel.ParentDTM = Me
            m_Children.Add(channel)
        Next
        Return True
    End Function
End Class
