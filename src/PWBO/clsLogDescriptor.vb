' Holds one log entry. The constructor stamps the current time, and Init, which only code in this
' assembly can call, later fills in the source, text and log type. The timestamp therefore records
' when the object was created, not when Init ran, and until Init is called the other values stay
' unset.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil

Public Class clsLogDescriptor
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareLogDescriptor

    Private m_Description As String
    Private m_TimeStamp As Date
    Private m_Source As IPACTwareDescriptor
    Private m_Typ As PWID.PACTwareEnumLogTyp

    Friend Sub Init(ByVal source As IPACTwareDescriptor, ByVal description As String, ByVal typ As PWID.PACTwareEnumLogTyp)
        m_Source = source
        m_Description = description
        m_Typ = typ
    End Sub

    Public ReadOnly Property Description() As String Implements PWID.IPACTwareLogDescriptor.Description
        Get
            Description = m_Description
        End Get
    End Property

    Public ReadOnly Property Id() As String Implements PWID.IPACTwareLogDescriptor.Id
        Get
            ' Id has no field of its own; it is read through this object's own IPACTwareDescriptor
            ' interface, so it always matches the id that interface reports for this instance.
            Id = CType(Me, IPACTwareDescriptor).id
        End Get
    End Property

    Public ReadOnly Property Source() As PWID.IPACTwareDescriptor Implements PWID.IPACTwareLogDescriptor.Source
        Get
            Source = m_Source
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As Date Implements PWID.IPACTwareLogDescriptor.TimeStamp
        Get
            TimeStamp = m_TimeStamp
        End Get
    End Property

    Public ReadOnly Property Typ() As PWID.PACTwareEnumLogTyp Implements PWID.IPACTwareLogDescriptor.Typ
        Get
            Typ = m_Typ
        End Get
    End Property

    Sub New()
        MyBase.New()

        m_TimeStamp = Now

    End Sub

End Class
