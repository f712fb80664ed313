' Holds one error as a record that cannot be changed after construction. The constructor with
' arguments stores the source descriptor and the text, stamps the current local time and assigns a
' fresh GUID string as the id; the read-only properties only return those values.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil

Public Class clsErrorDescriptor
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareErrorDescriptor

    Private m_Description As String
    Private m_TimeStamp As Date
    Private m_Id As String
    Private m_Source As PWID.IPACTwareDescriptor

    ''' <summary>
    ''' The parameterless constructor leaves description, id and source as Nothing and the timestamp
    ''' at the default Date.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal source As IPACTwareDescriptor, ByVal description As String)
        MyBase.New()

        m_Source = source
        m_Description = description

        m_TimeStamp = Now

        m_Id = System.Guid.NewGuid.ToString

    End Sub

    Public ReadOnly Property Description() As String Implements IPACTwareErrorDescriptor.Description
        Get
            Description = m_Description
        End Get
    End Property

    Public ReadOnly Property Id() As String Implements IPACTwareErrorDescriptor.Id
        Get
            Id = m_Id
        End Get
    End Property

    Public ReadOnly Property Source() As PWID.IPACTwareDescriptor Implements IPACTwareErrorDescriptor.Source
        Get
            Source = m_Source
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As Date Implements IPACTwareErrorDescriptor.TimeStamp
        Get
            TimeStamp = m_TimeStamp
        End Get
    End Property

End Class
