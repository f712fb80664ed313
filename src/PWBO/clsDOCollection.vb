' Keeps device objects in a Visual Basic Collection keyed by each device's descriptor id. Code
' outside this assembly can read the collection through the device-collection interface, but only
' code inside the assembly can add to it. Count and Item trace entry and exit, and they report any
' exception rather than throw it, returning 0 or Nothing in that case.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil
Public Class clsDOCollection
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareDeviceCollection

    Private m_Collection As New Collection

    Friend Sub Add(ByVal doobj As IPACTwareDevice)
        Dim doprv As IPACTwareDescriptor

        doprv = doobj
        ' The key is the descriptor id, so adding a second device with the same id makes
        ' Collection.Add throw, and nothing here catches it; doobj must also expose
        ' IPACTwareDescriptor for the assignment above to work.
        m_Collection.Add(doobj, doprv.id)
    End Sub

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            IPACTwareDescriptor_id = "{F670AFB6-B6C9-4beb-8CAE-C5064DE6F3A0}"
        End Get
    End Property
    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            IPACTwareInfomation_Name = "PACTware Deviceobject collection"
        End Get
    End Property


    Public ReadOnly Property Count() As Integer Implements PWID.IPACTwareDeviceCollection.Count
        Get
            Count = 0
            Try
                Call modDebug.TraceIn()
                Count = m_Collection.Count
                Call modDebug.TraceOut()

            Catch GetCountErr As Exception
                Call modDebug.ShowExeption(GetCountErr)

            End Try
        End Get
    End Property

    Public Function Item(ByVal index As Object) As PWID.IPACTwareDevice Implements PWID.IPACTwareDeviceCollection.Item
        Item = Nothing
        Try
            Call modDebug.TraceIn()
            ' index may be a 1-based position or a descriptor id key, since Collection.Item
            ' accepts either; an unknown key or an out-of-range position is reported and the
            ' result stays Nothing.
            Item = m_Collection.Item(index)
            Call modDebug.TraceOut()

        Catch GetItemErr As Exception
            Call modDebug.ShowExeption(GetItemErr)

        End Try
    End Function
End Class
