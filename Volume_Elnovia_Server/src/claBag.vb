' Bundles the objects the server shares: the localisation, global info, settings, CadX and
' configuration dataset are built in the constructor, while the journal is created later by
' Journal_Ouvrir. Journal_Ouvrir must therefore run before either Journal_Ajouter method, or
' _oJournal is still Nothing. A language-read failure in the constructor is kept as text and
' written once the journal opens. Journal writes are serialised by a one-slot semaphore.
Imports CalreVo.Kernel

Public Class claBag
    Private _oLocal As ClaLocalisation
    Private _oGlobalInfo As claGlobalInfo
    Private _oGlobalSettings As claGlobalSettings
    Private _oCadx As claCadX
    Private _oJournal As claJournal
    ''' <summary>
    ''' Allows one writer at a time; both journal methods release it in Finally, so a throwing write
    ''' does not leave it held.
    ''' </summary>
    Private _oSemaphore_Journal As New Threading.Semaphore(1, 1)
    ''' <summary>
    ''' MinValue makes the first Journal_AjouterInfo call purge.
    ''' </summary>
    Private _Date_Purge_Journal As Date = Date.MinValue

    Private _dsConfigElnovia As dsConfigElnovia0
    ''' <summary>
    ''' Empty means no warning is waiting for the journal.
    ''' </summary>
    Private _Warning_Ouverture As String = ""

    Public Sub New()
        _oLocal = New ClaLocalisation

        If Not _oLocal.ReadLanguage() Then
            ' The journal opens only in OnStart: Journal_Ouvrir writes this warning.
            _Warning_Ouverture = "Internal Error - claBag.ReadLanguage : File is corrupted and has been recreated."
        End If

        _oGlobalInfo = New claGlobalInfo()
        _oGlobalSettings = New claGlobalSettings()
        ' claCadX receives this bag before _dsConfigElnovia is assigned on the next line.
        _oCadx = New claCadX(Me)
        _dsConfigElnovia = New dsConfigElnovia0()
    End Sub

    Public Property Local() As ClaLocalisation
        Get
            Return _oLocal
        End Get
        Set(ByVal value As ClaLocalisation)
            _oLocal = value
        End Set
    End Property

    Public Property GlobalInfo() As claGlobalInfo
        Get
            Return _oGlobalInfo
        End Get
        Set(ByVal value As claGlobalInfo)
            _oGlobalInfo = value
        End Set
    End Property

    Public Property GlobalSettings() As claGlobalSettings
        Get
            Return _oGlobalSettings
        End Get
        Set(ByVal value As claGlobalSettings)
            _oGlobalSettings = value
        End Set
    End Property

    Public Property CadX() As claCadX
        Get
            Return _oCadx
        End Get
        Set(ByVal value As claCadX)
            _oCadx = value
        End Set
    End Property

    Public Property dsConfigElnovia() As dsConfigElnovia0
        Get
            Return _dsConfigElnovia
        End Get
        Set(ByVal value As dsConfigElnovia0)
            _dsConfigElnovia = value
        End Set
    End Property

    ''' <summary>
    ''' Only these four lowercase letters change, so "élève" becomes "eleve" while "É" or "ç" pass
    ''' through unchanged.
    ''' </summary>
    Public Function f_ASCII_To_ANSI(ByVal p_Chaine As String) As String
        p_Chaine = p_Chaine.Replace("é"c, "e"c)
        p_Chaine = p_Chaine.Replace("è"c, "e"c)
        p_Chaine = p_Chaine.Replace("ê"c, "e"c)
        p_Chaine = p_Chaine.Replace("à"c, "a"c)

        Return p_Chaine
    End Function

    ''' <summary>
    ''' Replaces any earlier journal without taking the semaphore.
    ''' </summary>
    Public Sub Journal_Ouvrir(ByVal p_FilePath As String)
        _oJournal = New claJournal(p_FilePath, True)
        If _Warning_Ouverture.Length > 0 Then _oJournal.AjouterWarning(_Warning_Ouverture)
    End Sub
    Public Sub Journal_AjouterInfo(ByVal p_msg As String)
        _oSemaphore_Journal.WaitOne()
        Try
            ' Purges when now is past the stored date, then waits a day, so calls within 24 hours
            ' of a purge skip it.
            If Date.Compare(Now(), _Date_Purge_Journal) > 0 Then
                _oJournal.PurgerJournal(3000)
                _Date_Purge_Journal = Now.AddDays(1)
            End If
            _oJournal.AjouterInfo(p_msg)
        Finally
            _oSemaphore_Journal.Release()
        End Try
    End Sub
    Public Sub Journal_AjouterWarning(ByVal p_msg As String)
        _oSemaphore_Journal.WaitOne()
        Try
            ' Warnings never trigger the daily purge.
            _oJournal.AjouterWarning(p_msg)
        Finally
            _oSemaphore_Journal.Release()
        End Try
    End Sub
End Class
