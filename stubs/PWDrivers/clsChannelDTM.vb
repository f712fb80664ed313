' Stand-in for a channel of a vendor's communication driver (COM DTM). It requires the protocol
' CHANNEL (it sits under the communication driver) and supports FIELDBUS (field devices sit under it).
' Asked by the scan, it names the devices that answer on its bus.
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

    ''' <summary>
    ''' PACTWARE_SCAN: the devices on the channel's bus, a row each (modSimulation.Row): those of
    ''' its child drivers (the devices the project has under it), then the field's others at
    ''' addresses no child holds. Other actions are not known here (Nothing).
    ''' </summary>
    Public Overrides Function Escape(ByVal ctrl As PACTwareConfigDTM, ByVal action As String, ByVal data As Object) As Object
        If action <> "PACTWARE_SCAN" Then Return Nothing
        Dim rows As New List(Of Object())
        For Each child As PACTwareConfigDTM In m_Children
            rows.Add(Row(child.Parameter.Item("Tag").value, child.Parameter.Item("Address").value, child.LoadResString(201)))
        Next
        For Each device As Object() In Field(CInt(m_Parameters.Item("Channel").value))
            If Not rows.Exists(Function(r) CStr(r(1)) = CStr(device(1))) Then rows.Add(device)
        Next
        Return rows.ToArray
    End Function
End Class
