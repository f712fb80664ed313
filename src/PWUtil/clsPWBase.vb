' Base class giving default descriptor and information values. Each interface property forwards to
' an Overridable counterpart named after the interface, so derived types change behaviour by
' overriding that counterpart. clsProtocolCollection builds on it to keep protocols keyed by
' descriptor id.
Imports System.Drawing
Imports PWID

Public Class clsPWBase
    Implements IPACTwareDescriptor
    Implements IPACTwareInfomation

    ''' <summary>
    ''' Empty until id is first read.
    ''' </summary>
    Private m_Id As String

    Public Overridable ReadOnly Property id() As String Implements IPACTwareDescriptor.id
        Get
            Return IPACTwareDescriptor_id
        End Get
    End Property

    ''' <summary>
    ''' The id that id reports; derived types override this one.
    ''' </summary>
    Public Overridable ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            ' The GUID is made on first read and kept, so an instance reports the same id for its
            ' whole life.
            If m_Id = "" Then
                m_Id = clsGuid.GetGuid()
            End If
            Return m_Id
        End Get

    End Property

    Public Overridable ReadOnly Property typ() As PWID.PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
        Get
            Return IPACTwareDescriptor_typ
        End Get
    End Property

    Public Overridable ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            Return PWID.PACTwareEnumObjectTyp.PWGeneral
        End Get
    End Property

    Public Overridable ReadOnly Property version() As String Implements IPACTwareInfomation.version
        Get
            ' GetCallingAssembly gives the version of the assembly that called this getter, which
            ' need not be this one.
            Return System.Reflection.Assembly.GetCallingAssembly.GetName.Version.ToString
        End Get
    End Property

    Public Overridable ReadOnly Property Company() As String Implements IPACTwareInfomation.Company
        Get
            Return "Contoso Group"
        End Get
    End Property

    Public Overridable ReadOnly Property CompanyIcon() As System.Drawing.Icon Implements IPACTwareInfomation.CompanyIcon
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Description() As String Implements IPACTwareInfomation.Description
        Get
            Return "PACtware 3.0 General object"
        End Get
    End Property

    Public Overridable ReadOnly Property Icon() As System.Drawing.Icon Implements IPACTwareInfomation.Icon
        Get
            Return IPACTwareInfomation_Icon
        End Get
    End Property

    Public Overridable ReadOnly Property IPACTwareInfomation_Icon() As System.Drawing.Icon
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Name() As String Implements IPACTwareInfomation.Name
        Get
            Return IPACTwareInfomation_Name
        End Get
    End Property

    Public Overridable ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return "PW Object"
        End Get
    End Property
End Class

''' <summary>
''' Protocol collection keyed by each protocol's descriptor id. Every item must implement
''' IPACTwareDescriptor for Add and Remove to cast it.
''' </summary>
Public Class clsProtocolCollection
    Inherits clsPWBase
    Implements IPACTwareProtocolCollection
    Private m_ProtocolCol As clsCollection
    Sub New()
        MyBase.New()
        m_ProtocolCol = New clsCollection
    End Sub
    Public Sub Add(ByVal item As IPACTwareProtocol) Implements IPACTwareProtocolCollection.Add
        Dim desc As PWID.IPACTwareDescriptor
        desc = CType(item, PWID.IPACTwareDescriptor)
        m_ProtocolCol.Add(item, desc.id, Nothing, Nothing)
    End Sub

    Public Sub Remove(ByVal item As IPACTwareProtocol) Implements IPACTwareProtocolCollection.Remove
        Dim desc As PWID.IPACTwareDescriptor
        desc = CType(item, PWID.IPACTwareDescriptor)
        m_ProtocolCol.Remove(desc.id)
    End Sub

    Public ReadOnly Property Count() As Integer Implements IPACTwareProtocolCollection.Count
        Get
            Count = m_ProtocolCol.Count
        End Get
    End Property

    Public Function Item(ByVal index As Object) As IPACTwareProtocol Implements IPACTwareProtocolCollection.Item
        ' index is passed on unchanged to clsCollection.
        Item = CType(m_ProtocolCol.Item(index, Nothing), IPACTwareProtocol)
    End Function
End Class
