' Lets a user choose which of four roles are available and set passwords for five password slots,
' storing both in the registry under the Users key. Initialise stores the host event sink and the
' clsPWUA source object. The load handler reads that source to fill the check boxes, and OK writes
' the choices back to it. Password edits are held in m_Passwords and reach the registry only when
' OK is pressed. Cancel and OK both end by unloading the host window.
Imports PWID
Imports PWUtil
Imports Microsoft.Win32

Public Class ctrlOptions
    Inherits ctrlPWBase

    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents
    Private m_Source As clsPWUA
    ''' <summary>
    ''' Pending passwords for slots 0 to 4, cleared on load; slot 4 has a password button but no
    ''' role check box.
    ''' </summary>
    Private m_Passwords(4) As String
    Private m_Language As clsControlLanguageHelper

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        Me.m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)

        AddHandler Me.btOK.Click, AddressOf Me.btOk_Click
    End Sub

    ''' <summary>
    ''' Refreshes the control texts and the window caption; it needs m_PWWindow, so it works only
    ''' after Initialise has stored the event sink.
    ''' </summary>
    Private Sub SetLanguage()
        Dim nCaption As String = TypeName(Me)

        Me.m_Language.Update()

        Me.m_PWWindow.Caption = MainLanguage.GetString(TypeName(Me), nCaption, "Benutzerverwaltung")
    End Sub

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Me.m_PWEvent = eventsink
        ' The same event sink object also serves as the host window, so Caption and Unload go
        ' through it.
        Me.m_PWWindow = eventsink
        Me.m_Source = CType(srcobj, clsPWUA)

        Me.SetLanguage()

        Return True
    End Function

    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            Return MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try

                TraceIn()

                MainLanguage.SetLanguageLcid(Value, False)

                Me.SetLanguage()

                TraceOut(Nothing)

            Catch ex As Exception
                ShowExeption(ex)
            End Try

        End Set
    End Property


    ''' <summary>
    ''' Notifies the host before the references are cleared; later use of m_PWWindow needs a new
    ''' Initialise.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Me.m_PWEvent.OnUnload()
        Me.m_PWEvent = Nothing
        Me.m_PWWindow = Nothing
        Me.m_Source = Nothing
        Return True
    End Function

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.m_PWWindow.Unload()
    End Sub

    ''' <summary>
    ''' Stores which of the roles 0 to 3 are available ("1"/"0" per role in UserAvail) and each
    ''' changed password, encrypted, in Password0 to Password4; "" means unchanged.
    ''' </summary>
    Private Sub btOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strAvail As String = ""
        Dim U As Short
        Try
            TraceIn()
            For U = 0 To 3
                ' Example: with roles 0 and 2 checked, UserAvail becomes "1010", one character per
                ' role in index order.
                strAvail = strAvail & GetCheckbox(GetCheckboxObj(Controls, "chkUser", U), "1", "0")
                Me.m_Source(U) = GetCheckbox(GetCheckboxObj(Controls, "chkUser", U), True, False)
            Next
            SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "UserAvail", strAvail)

            For U = 0 To 4
                If Me.m_Passwords(U) <> "" Then
                    SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "Password" & Trim(Str(U)), Encrypt(Me.m_Passwords(U)))
                End If
            Next

            Me.m_PWWindow.Unload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub ctrlOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cntUser As CheckBox
        Dim nTry As Boolean = True
        Dim U As Short

        ' Without write access to the Users key, the check boxes and the password and OK buttons
        ' stay disabled, so nothing can be saved; Cancel remains usable.
        If regActionAllowed(Registry.LocalMachine, "Software\PACTware\PACTware 3.0\\Users", 1) = False Then
            Call ShowMessage(MSG_NO_WRITE_ACCESS, PWID.PACTwareEnumMessageTypes.PWMB_AccessDenied, 0, "")
            nTry = False
        End If

        Me.ParentForm.AcceptButton = Me.btOK
        Me.ParentForm.CancelButton = Me.btCancel

        For U = 0 To 4
            Me.m_Passwords(U) = ""
        Next

        For U = 0 To 3
            cntUser = GetCheckboxObj(Controls, "chkUser", U)
            cntUser.Enabled = nTry
            ' A True role converts to -1, so multiplying by -1 gives 1 for checked and 0 for
            ' unchecked.
            SetCheckbox(cntUser, CShort(Me.m_Source(U)) * -1)
            GetButtonObj(Controls, "btPassword", U).Enabled = Me.m_Source(U) And nTry
        Next

        Me.btPassword4.Enabled = nTry
        Me.btOK.Enabled = nTry

    End Sub


    Private Sub chkUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUser3.CheckedChanged, chkUser2.CheckedChanged, chkUser1.CheckedChanged, chkUser0.CheckedChanged
        Dim cntUser As CheckBox = sender
        Dim nIndex As Long
        Dim bEnable As Boolean

        ' The check box index selects the matching password button and password slot.
        nIndex = GetControlIndex(cntUser)
        bEnable = GetCheckbox(cntUser, True, False)

        GetButtonObj(Me.Controls, "btPassword", nIndex).Enabled = bEnable

        ' Reset Password
        If bEnable Then
            ' A newly enabled role with no stored password gets eight spaces pending, a non-empty
            ' value that OK will store encrypted.
            If Decrypt(CStr(GetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "Password" & Trim(Str(nIndex)), ""))) = "" Then
                Me.m_Passwords(nIndex) = Space(8)
            End If
        End If
    End Sub

    Private Sub btPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btPassword4.Click, btPassword3.Click, btPassword2.Click, btPassword1.Click, btPassword0.Click
        Dim btUser As Button = sender
        Dim nIndex As Short = GetControlIndex(btUser)
        Dim nFrm As New frmUserChangePassword
        Dim nPass As String

        If nFrm.ShowDialog(GetLabelObj(Controls, "lblUser", nIndex).Text, nPass) Then
            ' Pads or cuts the entry to exactly eight characters: "abc" becomes "abc" plus five
            ' spaces, and "abcdefghij" becomes "abcdefgh".
            Me.m_Passwords(nIndex) = Mid(nPass & Space(8), 1, 8)
        End If

    End Sub

End Class
