' Holds the inputs for one action: which of three actions to run, plus whichever project nodes,
' catalogue node, id string or ResX reader that action needs. Every value is fixed by the
' constructor and exposed through read-only properties, so an instance cannot be changed after it
' is built.
Option Strict On
Option Explicit On
Option Compare Binary
Imports PWID

Public Class clsActionData
    ''' <summary>
    ''' The members start at 1, so the zero default of an unassigned enum variable matches no named
    ''' action.
    ''' </summary>
    Public Enum PWIDL_ACTION_ITEM
        ID_CREATE_NODE = 1
        ID_DELETE_NODE = 2
        ID_CREATE_NODE_FROMBLOB = 3
    End Enum

    Private m_ActionType As PWIDL_ACTION_ITEM
    Private m_ParentNode As IPACTwareProjectNode
    Private m_CatalogueNode As IPACTwareCatalogueNode
    Private m_ClipboardNode As IPACTwareProjectNode
    Private m_ResXml As Resources.ResXResourceReader
    Private m_Id As String
    Private m_ProjectNode As IPACTwareProjectNode

    Public ReadOnly Property ActionType() As PWIDL_ACTION_ITEM
        Get
            Return m_ActionType
        End Get
    End Property
    Public ReadOnly Property ParentNode() As IPACTwareProjectNode
        Get
            Return m_ParentNode
        End Get
    End Property
    Public ReadOnly Property ClipboardNode() As IPACTwareProjectNode
        Get
            Return m_ClipboardNode
        End Get
    End Property
    Public ReadOnly Property CatalogueNode() As IPACTwareCatalogueNode
        Get
            Return m_CatalogueNode
        End Get
    End Property
    Public ReadOnly Property ProjectNode() As IPACTwareProjectNode
        Get
            Return m_ProjectNode
        End Get
    End Property
    Public ReadOnly Property ResXml() As Resources.ResXResourceReader
        Get
            Return m_ResXml
        End Get
    End Property
    Public ReadOnly Property Id() As String
        Get
            Return m_Id
        End Get
    End Property
    ''' <summary>
    ''' Only the action type is required. There is no check that the supplied nodes fit that type,
    ''' so an unused slot simply stays Nothing. Id defaults to an empty string rather than Nothing,
    ''' so Id returns Nothing only if a caller passes Nothing on purpose.
    ''' </summary>
    Public Sub New(ByVal actiontype As PWIDL_ACTION_ITEM, _
                                      Optional ByVal parentnode As IPACTwareProjectNode = Nothing, _
                                      Optional ByVal cataloguenode As IPACTwareCatalogueNode = Nothing, _
                                      Optional ByVal clipboardnode As IPACTwareProjectNode = Nothing, _
                                      Optional ByVal projectnode As IPACTwareProjectNode = Nothing, _
                                      Optional ByVal id As String = "", _
                                      Optional ByVal resxml As Resources.ResXResourceReader = Nothing)
        MyBase.New()
        m_ActionType = actiontype
        m_ParentNode = parentnode
        m_CatalogueNode = cataloguenode
        m_ClipboardNode = clipboardnode
        m_ProjectNode = projectnode
        m_ResXml = resxml
        m_Id = id
    End Sub
End Class
