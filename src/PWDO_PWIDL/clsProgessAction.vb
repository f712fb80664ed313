''' <summary>
''' Runs the catalogue scan inside a progress window. The window's OnLoad starts the callback with
''' START and closes the window when it returns; UnloadValid asks the callback with STOPVALID.
''' </summary>
Public Class clsProgessAction
    Inherits clsPWBase
    Implements IPACTwareWindowEvents

    Private m_PWWindow As IPACTwareWindow
    Private m_MaxVal As Long
    Private m_Cancel As Boolean
    Private m_ActionCallback As ActionCallback
    Private m_CallbackData As Object
    Private m_Title As String

    Public Enum CALLBACK_TYPE
        START = 1
        STOPVALID
    End Enum

    Public Delegate Function ActionCallback(ByVal state As CALLBACK_TYPE, ByVal data As Object) As Boolean

    Public WriteOnly Property Max() As Long
        Set(ByVal Value As Long)
            m_MaxVal = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts the progress window; True when it was opened.
    ''' </summary>
    Public Function Start() As Boolean
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            blnRet = (PWPOUiKernel.ShowProgressWindow(Me, m_Title) <> "")
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Reports the progress; False once the user has cancelled.
    ''' </summary>
    Public Function SetState(ByVal lngValue As Long, ByVal strState As String) As Boolean
        Try
            TraceIn()
            If Not m_Cancel Then
                m_Cancel = Not m_PWWindow.OnProgress(CSng(lngValue / Math.Max(m_MaxVal, 1) * 100), strState)
            End If
            System.Windows.Forms.Application.DoEvents()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return Not m_Cancel
    End Function

    Public Sub OnLoad(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnLoad
        Try
            TraceIn()
            m_PWWindow = wnd
            m_ActionCallback.Invoke(CALLBACK_TYPE.START, m_CallbackData)
            ' The scan does not close the window itself
            wnd.Unload()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnUnload(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnUnload
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function UnloadValid(ByVal wnd As IPACTwareWindow) As Boolean Implements IPACTwareWindowEvents.UnloadValid
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            blnRet = m_ActionCallback.Invoke(CALLBACK_TYPE.STOPVALID, m_CallbackData)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Sub New(ByVal callback As ActionCallback, ByVal data As Object, ByVal title As String)
        MyBase.New()
        m_ActionCallback = callback
        m_CallbackData = data
        m_Title = title
    End Sub
End Class
