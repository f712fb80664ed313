' Shows one error entry in a host-supplied window and lets the user mute further errors from the
' same source. Initialise must run first, because it stores the event sink, window, add-in and
' language helper that SetLanguage, btOK_Click and Unload all use. It takes the error key from
' typinfo, fills the message text and a source caption and icon from the error item, and records
' the source id. OK reads the checkbox, may pass that id to the add-in's ignore list, then unloads
' the window, which leads to IPACTwareControl_Unload notifying the sink and dropping references.
Option Explicit On 
Option Strict On
Imports PWID
Imports PWUtil

Public Class ctrlErrorMsg
    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents
    Private m_Source As clsAddin
    ''' <summary>
    ''' Id of the error item's source, set in Initialise and left empty when no item is found;
    ''' btOK_Click hands it to AddIgnoreSource.
    ''' </summary>
    Private m_ErrorSrcId As String
    Private m_Language As clsControlLanguageHelper
    ''' <summary>
    ''' Refreshes control texts through the helper, then sets the window caption from the main
    ''' language table using the type name as section and key, falling back to "Fehler"; needs
    ''' m_Language, m_Source and m_PWWindow already assigned.
    ''' </summary>
    Private Sub SetLanguage()
        Dim myName As String = TypeName(Me)

        Call m_Language.Update()
        m_PWWindow.Caption = m_Source.MainLanguage.GetString(myName, myName, "Fehler")

    End Sub

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Dim retValue As Boolean = False

        Try
            TraceIn()
            m_PWEvent = eventsink
            ' The sink object also serves as the host window; if the cast fails, the Catch reports
            ' it and Initialise returns False.
            m_PWWindow = CType(eventsink, IPACTwareWindow)

            m_Source = CType(srcobj, clsAddin)
            m_Language = New clsControlLanguageHelper(m_Source.MainLanguage, Me, Nothing)
            Call SetLanguage()
            Dim work As String = typinfo
            Dim project As IPACTwareProjectNode
            Dim objectinfo As IPACTwareInfomation

            ' NextString's return value, the leading '|'-separated field, is discarded; whatever
            ' work holds afterwards is used as the error-item key.
            Call clsStringUtil.NextString(work, "|")
            Dim ErrItem As IPACTwareErrorDescriptor = PWBOError.ErrorItem(work)
            If ErrItem IsNot Nothing Then
                txtMsg.Text = ErrItem.Description
                m_ErrorSrcId = ErrItem.Source.id
            Else
                m_ErrorSrcId = ""
                ' With no item there is no source id to ignore, so the checkbox is disabled.
                chkError.Enabled = False
                txtMsg.Text = "Undefined error item: " & work
            End If
            ' Puts the caret at the start with nothing selected, so the text box does not open
            ' with its contents highlighted.
            txtMsg.Select(0, 0)

            If ErrItem Is Nothing Then
                lblSource.Text = ""
            ElseIf TypeOf (ErrItem.Source) Is IPACTwareProjectNode Then
                project = CType(ErrItem.Source, IPACTwareProjectNode)
                lblSource.Text = project.Caption
                If project.Icon IsNot Nothing Then
                    imgListTemp.Images.Add(project.Icon)
                    imgSource.Image = imgListTemp.Images.Item(0) 'set image
                End If
                project = Nothing
            ElseIf TypeOf (ErrItem.Source) Is IPACTwareInfomation Then
                objectinfo = CType(ErrItem.Source, IPACTwareInfomation)
                lblSource.Text = objectinfo.Name
                If objectinfo.Icon IsNot Nothing Then
                    imgListTemp.Images.Add(objectinfo.Icon)
                    imgSource.Image = imgListTemp.Images.Item(0) 'set image
                End If
                objectinfo = Nothing
            Else
                ' For a source of any other type, only its type name can be shown.
                lblSource.Text = TypeName(ErrItem.Source)
            End If

            ' True only when every step above succeeded; any exception skips this and leaves
            ' False.
            retValue = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return retValue
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Dim retValue As Boolean = False

        Try
            TraceIn()
            ' The sink is told about the unload while still referenced, and the fields are cleared
            ' only after that call.
            m_PWEvent.OnUnload()
            m_PWEvent = Nothing
            m_PWWindow = Nothing
            m_Source = Nothing
            retValue = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return retValue
    End Function


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Call InitializeComponent()

    End Sub
    Private Sub ctrlErrorMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' OK is both accept and cancel button, so Enter and Esc both run btOK_Click; this relies
        ' on the control already sitting on a parent form when it loads.
        ParentForm.AcceptButton = btOK
        ParentForm.CancelButton = btOK
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Try
            TraceIn()
            ' When the checkbox reads as True, the source id saved by Initialise is added to the
            ' add-in's ignore list before the window unloads.
            If CType(PWUtil.clsCheckbox.GetCheckbox(chkError, True, False), Boolean) Then
                Call m_Source.AddIgnoreSource(m_ErrorSrcId)
            End If
            m_PWWindow.Unload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

End Class
