' Stand-in for what every vendor's device driver (a COM server implementing
' WelraTo.PACTwareConfigDTM) does for the device object: it keeps its parameters and its child
' drivers, answers connect, upload and download against a simulated device (modSimulation) and
' reports through the DTMEvent it is given. RemoveChild is not supported (error 445), so the device
' object removes a child driver and its nodes itself. Members the device object does not call do
' nothing.
Public MustInherit Class clsDtmBase
    Implements PACTwareConfigDTM

    Protected m_Parameters As PACTwareParameters = New clsParameters
    Protected m_Children As PACTwareConfigDTMs = New clsDtmCollection
    Private m_Event As QuaneVelEvent
    Private m_Connected As Boolean
    Private m_DtmType As Integer

    ''' <summary>
    ''' The name under which the driver is registered (resource 201); child drivers are matched to
    ''' catalogue entries by it.
    ''' </summary>
    Protected MustOverride ReadOnly Property Nicname() As String
    Protected MustOverride ReadOnly Property Description() As String
    Public MustOverride Sub SetDefaultParameters() Implements _QuaneVelConfigDTM.SetDefaultParameters

    ''' <summary>
    ''' Values a simulated device holds of its own when it is first connected.
    ''' </summary>
    Protected Overridable Sub InitDevice(ByVal values As Dictionary(Of String, Object))
    End Sub

    ''' <summary>
    ''' The simulated device: nickname and the first parameter (the address).
    ''' </summary>
    Private Function Device() As Dictionary(Of String, Object)
        Dim key As String = Nicname & ":" & CStr(m_Parameters.Item(1).value)
        If Not Devices.ContainsKey(key) Then
            Devices(key) = New Dictionary(Of String, Object)
            For Each par As PACTwareParameter In m_Parameters
                Devices(key)(par.name) = par.value
            Next
            InitDevice(Devices(key))
        End If
        Return Devices(key)
    End Function

    Private Sub Report(ByVal typ As ProtocollID, ByVal text As String)
        If Not m_Event Is Nothing Then m_Event.Protocoll(Me, typ, Nicname & ": " & text)
    End Sub

    Public Overridable Function Create(ByVal parent As PACTwareConfigDTM) As Boolean Implements _QuaneVelConfigDTM.Create
        Return True
    End Function

    Public Function AddChild(ByVal classname As String, ByVal typename As String, ByRef pars As PACTwareParameters) As PACTwareConfigDTM Implements _QuaneVelConfigDTM.AddChild
        Dim child As PACTwareConfigDTM = CType(CreateObject(classname), PACTwareConfigDTM)
        child.typename = typename
        If Not pars Is Nothing Then
            For Each par As PACTwareParameter In pars
                If Not child.Parameter.Item(par.name) Is Nothing Then child.Parameter.Item(par.name).value = par.value
            Next
        End If
        child.ParentDTM = Me
        m_Children.Add(child)
        Return child
    End Function

    Public Function RemoveChild(ByVal dtm As PACTwareConfigDTM) As Boolean Implements _QuaneVelConfigDTM.RemoveChild
        Err.Raise(445)
        Return False
    End Function

    Public Function Connect(ByVal ctrl As PACTwareConfigDTM) As Boolean Implements _QuaneVelConfigDTM.Connect
        Device()
        m_Connected = True
        Report(ProtocollID.PW_COMM_INFORMATION, "verbunden")
        Return True
    End Function

    Public Function DisConnect(ByVal ctrl As PACTwareConfigDTM) As Boolean Implements _QuaneVelConfigDTM.DisConnect
        m_Connected = False
        Report(ProtocollID.PW_COMM_INFORMATION, "getrennt")
        Return True
    End Function

    Public Sub UploadParameter(ByVal ctrl As PACTwareConfigDTM, ByVal pars As PACTwareParameters) Implements _QuaneVelConfigDTM.UploadParameter
        If Not m_Connected Then
            Report(ProtocollID.PW_COMM_ERROR, "Upload ohne Verbindung")
            Exit Sub
        End If
        For Each par As PACTwareParameter In pars
            If Device().ContainsKey(par.name) Then par.value = Device()(par.name)
        Next
        Report(ProtocollID.PW_COMM_INFORMATION, "Upload")
        If Not m_Event Is Nothing Then m_Event.Change(Me)
    End Sub

    Public Sub DownloadParameter(ByVal ctrl As PACTwareConfigDTM, ByVal pars As PACTwareParameters) Implements _QuaneVelConfigDTM.DownloadParameter
        If Not m_Connected Then
            Report(ProtocollID.PW_COMM_ERROR, "Download ohne Verbindung")
            Exit Sub
        End If
        For Each par As PACTwareParameter In pars
            Device()(par.name) = par.value
        Next
        Report(ProtocollID.PW_COMM_INFORMATION, "Download")
    End Sub

    Public Function LoadResString(ByVal id As Integer) As String Implements _QuaneVelConfigDTM.LoadResString
        Select Case id
            Case 200
                Return CType(Me.GetType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), False)(0), System.Runtime.InteropServices.ProgIdAttribute).Value
            Case 201
                Return Nicname
            Case 202
                Return Description
        End Select
        Return ""
    End Function

    Public Function LoadResPicture(ByVal id As Integer, ByVal format As Short) As stdole.StdPicture Implements _QuaneVelConfigDTM.LoadResPicture
        Return Nothing
    End Function

    Public Overridable Function Escape(ByVal ctrl As PACTwareConfigDTM, ByVal action As String, ByVal data As Object) As Object Implements _QuaneVelConfigDTM.Escape
        Return Nothing
    End Function

    Public WriteOnly Property typename() As String Implements _QuaneVelConfigDTM.typename
        Set(ByVal Value As String)
        End Set
    End Property

    Public WriteOnly Property Language() As Integer Implements _QuaneVelConfigDTM.Language
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Property Parameter() As PACTwareParameters Implements _QuaneVelConfigDTM.Parameter
        Get
            Return m_Parameters
        End Get
        Set(ByVal Value As PACTwareParameters)
            m_Parameters = Value
        End Set
    End Property

    Public WriteOnly Property DTMEvent() As QuaneVelEvent Implements _QuaneVelConfigDTM.DTMEvent
        Set(ByVal Value As QuaneVelEvent)
            m_Event = Value
        End Set
    End Property

    Public Property ChildDTMs() As PACTwareConfigDTMs Implements _QuaneVelConfigDTM.ChildDTMs
        Get
            Return m_Children
        End Get
        Set(ByVal Value As PACTwareConfigDTMs)
            m_Children = Value
        End Set
    End Property

    Public WriteOnly Property ParentDTM() As PACTwareConfigDTM Implements _QuaneVelConfigDTM.ParentDTM
        Set(ByVal Value As PACTwareConfigDTM)
        End Set
    End Property

    Public ReadOnly Property Connected() As Boolean Implements _QuaneVelConfigDTM.Connected
        Get
            Return m_Connected
        End Get
    End Property

    Public Property dtmtype() As Integer Implements _QuaneVelConfigDTM.dtmtype
        Get
            Return m_DtmType
        End Get
        Set(ByVal Value As Integer)
            m_DtmType = Value
        End Set
    End Property

    Public Function DTMTypeClass(ByVal dtmtype As Object) As String Implements _QuaneVelConfigDTM.DTMTypeClass
        Return ""
    End Function

    Public Function QueryContextMenue(ByVal dtmtype As Object) As QuaneVelContextMenue Implements _QuaneVelConfigDTM.QueryContextMenue
        Return Nothing
    End Function

    Public Sub LoadParameter() Implements _QuaneVelConfigDTM.LoadParameter
    End Sub

    Public Sub Refresh() Implements _QuaneVelConfigDTM.Refresh
    End Sub

    Public Sub SaveParameter() Implements _QuaneVelConfigDTM.SaveParameter
    End Sub

    Public Function AsyncDownloadParameter(ByVal ctrl As PACTwareConfigDTM, ByVal par As PACTwareParameters) As Integer Implements _QuaneVelConfigDTM.AsyncDownloadParameter
        Return 0
    End Function

    Public Function AsyncUploadParameter(ByVal ctrl As PACTwareConfigDTM, ByVal par As PACTwareParameters) As Integer Implements _QuaneVelConfigDTM.AsyncUploadParameter
        Return 0
    End Function

    Public Sub AsyncCallback(ByVal ctrl As PACTwareConfigDTM, ByVal id As Integer, ByVal par As PACTwareParameters) Implements _QuaneVelConfigDTM.AsyncCallback
    End Sub

    Public Sub AsyncAbort(ByVal ctrl As PACTwareConfigDTM, ByVal id As Integer) Implements _QuaneVelConfigDTM.AsyncAbort
    End Sub

    Public Function ValidateChildParameter(ByVal child As PACTwareConfigDTM, ByVal par As PACTwareParameter) As Boolean Implements _QuaneVelConfigDTM.ValidateChildParameter
        Return True
    End Function

    Public Sub Analyse() Implements _QuaneVelConfigDTM.Analyse
    End Sub

    Public Sub PrintParameter(ByVal hdc As Integer) Implements _QuaneVelConfigDTM.PrintParameter
    End Sub

    Public Event Change As __PACTwareConfigDTM_ChangeEventHandler Implements __PACTwareConfigDTM_Event.Change
    Public Event Busy As __PACTwareConfigDTM_BusyEventHandler Implements __PACTwareConfigDTM_Event.Busy
    Public Event Protocoll As __PACTwareConfigDTM_ProtocollEventHandler Implements __PACTwareConfigDTM_Event.Protocoll
    Public Event ConnectRequest As __PACTwareConfigDTM_ConnectRequestEventHandler Implements __PACTwareConfigDTM_Event.ConnectRequest

    Public Sub New()
        SetDefaultParameters()
    End Sub
End Class
