' Reads the install folder from the machine-wide registry once, at construction. The folder always
' ends with a separator, and the XML, XSL and schema folders are built from it.
Option Strict On
Option Explicit On
Imports Microsoft.Win32

Public Class clsPACTware

    Private m_Path As String
    Private m_XMLTemplatePath As String
    Private m_XSLTemplatePath As String
    Private m_XMLSchemaPath As Object
    Public ReadOnly Property Path() As String
        Get
            Return m_Path
        End Get
    End Property

    Public ReadOnly Property XSLTemplatePath() As String
        Get
            Return m_XSLTemplatePath
        End Get
    End Property

    Public ReadOnly Property XMLTemplatePath() As String
        Get
            Return m_XMLTemplatePath
        End Get
    End Property

    Public ReadOnly Property XMLSchemaPath() As String
        Get
            Return CStr(m_XMLSchemaPath)
        End Get
    End Property

    Public Sub New()

        ' A missing key or value yields "", since GetRegValue returns the default on any failure.
        m_Path = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, _
                                                "Software\PACTware\PACTware 3.0\", "", _
                                                "PATH", ""))
        ' The appended separator lets the subfolder names be joined directly. An empty path
        ' becomes "\".
        m_Path = clsFile.AddDirSep(m_Path)
        m_XMLTemplatePath = m_Path & "XmlData\"
        m_XSLTemplatePath = m_Path & "XslData\"
        m_XMLSchemaPath = m_Path & "XmlSchemas\"

    End Sub

End Class
