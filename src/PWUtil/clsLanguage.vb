' Keeps the list of languages offered and tracks which one is selected. Each language comes from
' an INI description file in the install's LANGUAGE folder, or the install folder itself, and a
' file-less default language is added when no file describes it. Selection is stored 1-based in
' m_LangIndex against m_LangCol, while every public index is 0-based. Text lookups read the
' selected language's INI file. Objects registered through Add are told through Update whenever a
' setter changes the selection with updateflag set.
Option Strict On
Option Explicit On

Imports System.IO      'Fuer Filehandling
Imports PWMagicLibrary
Imports PWID

Public Class clsLanguage

    ''' <summary>
    ''' One language: display name, full path of its INI file (empty for the built-in default),
    ''' upper-case file extension used as key and type, help file and LCID.
    ''' </summary>
    Private Structure LANGUAGE_DESC
        Dim name As String    'Deutsch
        Dim file As String    'Deutsch.ini
        Dim extension As String 'dt
        Dim helpfile As String
        Dim lcid As Integer
    End Structure
    ''  Constants
    Private Const MAINSECTION As String = "Main"
    ''  Variables
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Languages keyed by extension and read by 1-based position.
    ''' </summary>
    Private m_LangCol As clsCollection
    ''' <summary>
    ''' 1-based position of the selected language. It is 0 until the constructor's first SetLanguage
    ''' call.
    ''' </summary>
    Private m_LangIndex As Long
    Private m_Pactware As clsPACTware
    ''' <summary>
    ''' Subscribers keyed by their ID. Update calls them in position order.
    ''' </summary>
    Private m_UpdateCol As clsCollection


    ''' <summary>
    ''' Fills m_LangCol and selects the default language, so m_LangCol holds at least one entry
    ''' afterwards. defidx is the 1-based position among accepted files of the one whose extension
    ''' equals defext; 0 means none did.
    ''' </summary>
    Private Sub InitialiseLanguageSupport(ByVal langdesfile As String, _
                                          ByVal stdhelpfile As String, _
                                          ByVal defext As String, _
                                          ByVal defname As String, _
                                          ByVal lcid As Integer)
        Dim nr As Short
        Dim defidx As Short

        defidx = 0
        '   Sprachenlaufwerk suchen
        Dim pactwarepath As String
        Dim languagepath As String
        Dim Sprache As LANGUAGE_DESC
        Dim filename As String
        pactwarepath = m_Pactware.Path
        ' Path ends with a separator, so plain concatenation gives the folder.
        languagepath = pactwarepath & "LANGUAGE"

        '   Sprachenverzeichnis suchen
        If Not Directory.Exists(languagepath) Then
            languagepath = pactwarepath
            If Not Directory.Exists(languagepath) Then languagepath = ""
        End If

        nr = 0
        If languagepath <> "" Then
            '    Namelist.fil lesen
            filename = Dir(languagepath & "\" & langdesfile & ".*")
            Do Until filename = ""
                ' Dir returns only the bare name, so the full path is rebuilt.
                filename = languagepath & "\" & filename
                Dim sname As String
                Dim sfile As String

                sname = clsInifile.GetSettingIni(filename, "Main", "Language", "")
                If sname <> "" Then
                    sfile = UCase(clsFile.StripPath(filename))
                    '  Prüfen, ob richtiges Zielverzeichnis
                    If sfile = UCase(clsInifile.GetSettingIni(filename, "Main", "File", "")) Then
                        nr = CShort(nr + 1)
                        Sprache.name = sname
                        Sprache.file = filename
                        Sprache.extension = UCase(clsFile.GetExtension(filename))
                        ' The LCID is read as hexadecimal: "407" gives 1031. A missing value gives
                        ' 0.
                        Sprache.lcid = CInt(Val("&H" & clsInifile.GetSettingIni(filename, "Main", "LCID", "0")))
                        Sprache.helpfile = clsInifile.GetSettingIni(filename, "Main", "Help", stdhelpfile)
                        m_LangCol.Add(Sprache, Sprache.extension, Nothing, Nothing)
                        If Sprache.extension = defext Then defidx = nr
                    End If
                End If
                filename = Dir()
            Loop
        End If

        '   Standardsprache hinzufügen
        If defidx = 0 Then
            ' No file described defext, so an entry is added with the built-in name and LCID. Its
            ' empty file makes GetString return the caller's defaults.
            nr = CShort(nr + 1)
            Sprache.name = defname
            Sprache.file = ""
            Sprache.extension = UCase(defext)
            Sprache.lcid = lcid
            Sprache.helpfile = stdhelpfile
            If m_LangCol.Count > 0 Then
                m_LangCol.Add(Sprache, Sprache.extension, 1, Nothing)
            Else
                m_LangCol.Add(Sprache, Sprache.extension, Nothing, Nothing)
            End If
        End If

        ' Selects the default language: the file that describes it, else the entry added first
        ' above. No subscribers are registered yet, so no update is sent.
        SetLanguage(If(defidx > 0, defidx - 1, 0), False)
End Sub
    Public ReadOnly Property Helpfile() As String
        Get
            Helpfile = ""
            If Not m_Disposed Then
                Dim sprache As LANGUAGE_DESC
                sprache = CType(m_LangCol.Item(m_LangIndex, Nothing), LANGUAGE_DESC)
                Helpfile = sprache.helpfile
            End If
        End Get

    End Property
    Public ReadOnly Property LanguageCount() As Integer
        Get
            LanguageCount = CInt(m_LangCol.Count)
        End Get
    End Property
    ''' <summary>
    ''' Returns defvalue for the file-less default language. Otherwise the value is read from the
    ''' selected language's INI file.
    ''' </summary>
    Public Function GetString(ByVal section As String, ByRef name As String, ByRef defvalue As String) As String
        If m_Disposed Then
            GetString = defvalue
        ElseIf File = "" Then
            GetString = defvalue
        Else
            GetString = clsInifile.GetSettingIni(File, section, name, defvalue)
        End If

    End Function
    Public Sub Update()
        If m_Disposed Then Exit Sub
        Dim i As Integer
        Dim cb As IPWLanguage
        For i = 1 To CInt(m_UpdateCol.Count)
            cb = CType(m_UpdateCol.Item(i, Nothing), IPWLanguage)
            cb.Update()
        Next i
    End Sub
    Public Function Add(ByVal obj As IPWLanguage) As Boolean
        Add = False
        If m_Disposed Then Exit Function
        ' On success the subscriber is updated at once, so it shows the current language without
        ' waiting for a change.
        Add = m_UpdateCol.Add(obj, obj.ID, Nothing, Nothing)
        If Add Then obj.Update()
    End Function

    Public Function Remove(ByVal obj As IPWLanguage) As Boolean
        Remove = False
        If m_Disposed Then
            Exit Function
        End If
        Remove = m_UpdateCol.Remove(obj.ID)
    End Function
    Public ReadOnly Property SelectedType() As String
        Get
            SelectedType = ""
            If Not m_Disposed Then
                Dim Sprache As LANGUAGE_DESC
                Sprache = CType(m_LangCol.Item(m_LangIndex, Nothing), LANGUAGE_DESC)
                SelectedType = Sprache.extension
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedLCID() As Integer
        Get
            Dim str As String
            str = ""
            If Not m_Disposed Then
                Dim Sprache As LANGUAGE_DESC
                Sprache = CType(m_LangCol.Item(m_LangIndex, Nothing), LANGUAGE_DESC)
                str = CStr(Sprache.lcid)
            End If
            SelectedLCID = CInt(str)
        End Get
    End Property
    Public ReadOnly Property SelectedIndex() As Long
        Get
            ' Converts the 1-based stored position to the 0-based public index.
            SelectedIndex = m_LangIndex - 1
        End Get

    End Property
    Public ReadOnly Property File() As String
        Get
            File = ""
            If Not m_Disposed Then
                Dim Sprache As LANGUAGE_DESC
                Sprache = CType(m_LangCol.Item(m_LangIndex, Nothing), LANGUAGE_DESC)
                File = Sprache.file
            End If
        End Get
    End Property

    Default Public ReadOnly Property Name(ByVal index As Long) As String
        Get
            Name = ""
            If Not m_Disposed Then
                ' index is 0-based. Out-of-range values give "" instead of an error.
                If index >= 0 And index < m_LangCol.Count Then
                    Dim Sprache As LANGUAGE_DESC
                    Sprache = CType(m_LangCol.Item(index + 1, Nothing), LANGUAGE_DESC)
                    Name = Sprache.name
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' index is 0-based. The result is False when the language is already selected, index is out of
    ''' range, or the object is disposed. Subscribers are updated only on a real change with
    ''' updateflag set.
    ''' </summary>
    Public Function SetLanguage(ByVal index As Long, ByVal updateflag As Boolean) As Boolean
        Dim ret As Boolean

        ret = False
        If Not m_Disposed And m_LangIndex <> index + 1 Then
            If index >= 0 And index < m_LangCol.Count Then
                ret = True
                m_LangIndex = index + 1
            End If
            If updateflag And ret Then Update()
        End If
        Return ret
    End Function


    Public Function GetLanguageLcid(ByVal index As Integer) As Integer
        Dim ret As Integer

        ret = 0
        If Not m_Disposed Then
            ' Out-of-range indices give 0.
            If index >= 0 And index < m_LangCol.Count Then
                Dim Sprache As LANGUAGE_DESC
                Sprache = CType(m_LangCol.Item(index + 1, Nothing), LANGUAGE_DESC)
                ret = Sprache.lcid
            End If
        End If
        Return ret
    End Function

    Public Function SetLanguageLcid(ByVal lcid As Integer, ByVal updateflag As Boolean) As Boolean
        Dim i As Integer
        Dim ret As Boolean

        ret = False
        If Not m_Disposed Then
            ' The first entry with a matching LCID ends the search. If it is already selected, the
            ' result is False and nothing is sent; with no match the selection stays as it was.
            For i = 1 To CInt(m_LangCol.Count)
                Select Case lcid
                    Case Is = (CType(m_LangCol.Item(i, Nothing), LANGUAGE_DESC)).lcid
                        If m_LangIndex <> i Then
                            m_LangIndex = i
                            ret = True
                        End If
                        Exit For
                End Select
            Next

            If updateflag And ret Then Update()
        End If
        Return ret
    End Function
    Public Function SetLanguage(ByVal typ As String, ByVal updateflag As Boolean) As Boolean
        Dim i As Integer
        Dim ret As Boolean

        ret = False
        If Not m_Disposed Then
            ' Stored extensions are upper case, so upper-casing typ makes the match ignore case:
            ' "eng" selects "ENG".
            typ = UCase(typ)
            For i = 1 To CInt(m_LangCol.Count)
                Select Case typ
                    Case Is = (CType(m_LangCol.Item(i, Nothing), LANGUAGE_DESC)).extension
                        If m_LangIndex <> i Then
                            m_LangIndex = i
                            ret = True
                        End If
                        Exit For
                End Select
            Next

            If updateflag And ret Then Update()
        End If
        Return ret
    End Function

    Sub New(ByVal pactware As clsPACTware, ByVal filename As String, _
            ByVal helpfile As String, Optional ByVal defext As String = "GER", _
            Optional ByVal defname As String = "Deutsch", Optional ByVal lcid As Integer = 1031)
        MyBase.New()

        m_Pactware = pactware
        ' Both collections must exist before InitialiseLanguageSupport fills and selects
        ' languages. The optional defaults describe the language used when no file matches defext.
        m_LangCol = New clsCollection
        m_UpdateCol = New clsCollection

        '   Sprachen laden
        InitialiseLanguageSupport(filename, helpfile, defext, defname, lcid)

        m_Disposed = False
    End Sub
End Class
