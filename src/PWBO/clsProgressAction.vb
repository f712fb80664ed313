' Runs a long action behind a progress window, with the work itself supplied as a callback. Start
' asks the UI kernel to show the window. When the window loads, OnLoad keeps a reference to it and
' calls the callback with START, and the work then reports its progress through SetState. The
' window may close only if the callback answers True to STOPVALID.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports PWID
Imports PWUtil

Public Class clsProgressAction
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareWindowEvents

    Private m_PWWindow As IPACTwareWindow

    Private m_MaxVal As Int64
    Private m_CurrentVal As Int64

    Private m_Cancel As Boolean

    Private m_ActionCallback As ActionCallback
    Private m_CallbackData As Object

    Private m_Title As String

    Public Enum CALLBACK_TYPE
        START = 1
        STOPVALID
    End Enum

    Public Delegate Function ActionCallback(ByVal state As CALLBACK_TYPE, ByVal data As Object) As Boolean

    Public ReadOnly Property CurrentValue() As Int64
        Get
            CurrentValue = m_CurrentVal
        End Get
    End Property

    Public ReadOnly Property PWWindow() As PWID.IPACTwareWindow
        Get
            PWWindow = m_PWWindow
        End Get
    End Property

    Public Function Start() As Boolean

        Start = False

        If PWPOUiKernel.ShowProgressWindow(Me, m_Title) <> "" Then

            Start = True

        End If

    End Function

    Public WriteOnly Property Max() As Int64
        Set(ByVal Value As Int64)
            m_MaxVal = Value
        End Set
    End Property

    ''' <summary>
    ''' Once cancelled it returns False on every later call. Otherwise the window gets Value / Max *
    ''' 100 as a percentage, so 30 of 120 gives 25; without a loaded window the first call cancels.
    ''' DoEvents lets the window process input, such as a cancel, while the work runs on this
    ''' thread.
    ''' </summary>
    Public Function SetState(ByRef Value As Long, ByRef statestr As String) As Boolean

        If m_Cancel Then
            Return (False)
        End If
        m_CurrentVal = Value

        If Not m_PWWindow Is Nothing Then
            m_Cancel = Not m_PWWindow.OnProgress(Value / m_MaxVal * 100, statestr)
        Else
            m_Cancel = True
        End If

        System.Windows.Forms.Application.DoEvents()

        Return (Not m_Cancel)
    End Function

    Public Sub OnLoad(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnLoad
        m_PWWindow = wnd

        m_ActionCallback.Invoke(CALLBACK_TYPE.START, m_CallbackData)
    End Sub

    Public Sub OnUnload(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnUnload

    End Sub

    Public Function UnloadValid(ByVal wnd As IPACTwareWindow) As Boolean Implements IPACTwareWindowEvents.UnloadValid
        UnloadValid = m_ActionCallback.Invoke(CALLBACK_TYPE.STOPVALID, m_CallbackData)
    End Function

    ''' <summary>
    ''' The callback runs with START inside OnLoad and with STOPVALID each time the window asks
    ''' whether it may unload; data is handed to it unchanged on every call.
    ''' </summary>
    Public Sub New(ByVal callback As ActionCallback, ByVal data As Object, ByVal title As String)
        MyBase.New()

        m_ActionCallback = callback
        m_CallbackData = data
        m_Title = title

    End Sub
End Class
