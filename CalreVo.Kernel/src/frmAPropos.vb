Option Explicit On 

Namespace CalreVo.Kernel
Public Class frmAPropos

#Region "Declaration des variables"

    Private _oLicenceManager As claLicenceManager
    ''' <summary>
    ''' Passed on to frmConfiguration, and also decides whether the restart message is shown after a
    ''' licence change.
    ''' </summary>
    Private _Demarrage_Application As Boolean = False

    Private _oLocal As ClaLocalisation = New ClaLocalisation("calrevo.kernel.renbetec")

    ''' <summary>
    ''' Filled by Construire_Texte_Application during Load, so it is still empty before then; used
    ''' in the title and passed to frmConfiguration.
    ''' </summary>
    Private _Texte_Application As String = ""
    Private _Texte_Version As String = ""

    Private _Texte_Copyright As String = ""
    Private _DicUrl As New Dictionary(Of String, String)
    Private _Logo As Image = Nothing
    Private _IconPng As Bitmap = Nothing

#End Region

#Region "Propriétés"

    Public Property Texte_Copyright() As String
        Get
            Return _Texte_Copyright
        End Get
        Set(ByVal value As String)
            _Texte_Copyright = value
        End Set
    End Property

    ' Nom affiché -> adresse du site, montrés en liens sous le copyright
    Public ReadOnly Property DicUrl() As Dictionary(Of String, String)
        Get
            Return _DicUrl
        End Get
    End Property

    Public Property Logo() As Image
        Get
            Return _Logo
        End Get
        Set(ByVal value As Image)
            _Logo = value
        End Set
    End Property

    ' Image donnant l'icône de la fenêtre
    Public Property IconPng() As Bitmap
        Get
            Return _IconPng
        End Get
        Set(ByVal value As Bitmap)
            _IconPng = value
        End Set
    End Property

#End Region

#Region "Méthodes d'objets"

    ''' <summary>
    ''' The flags are cleared here so that LicenceModifiee only reflects changes made while this
    ''' dialog is open.
    ''' </summary>
    Public Sub New(ByRef p_LicenceManager As claLicenceManager _
                 , ByVal p_Demarrage_Application As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        'conserver la valeur du paramètre permettant de savoir si 
        'la reconfiguration vient du démarrage de l'application
        _Demarrage_Application = p_Demarrage_Application

        _oLicenceManager = p_LicenceManager

        With _oLicenceManager
            .LicenceModifiee = False
            .DescriptionModifiee = False
        End With

    End Sub

#End Region

#Region "Evènements du formulaire"

    Private Sub frmApropos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ajouter les traitements d'initialisation du formulaire
        Call Formulaire_Localiser()

        Call Formulaire_Configurer()
    End Sub

#End Region

#Region "Méthodes privées"

    Private Sub Construire_Texte_Application()
        ' Texte_Application takes priority when it is non-empty; otherwise the product name is
        ' used.
        If _oLicenceManager.Texte_Application.Length > 0 Then
            _Texte_Application = _oLicenceManager.Texte_Application
        Else
            _Texte_Application = _oLicenceManager.Nom_Produit
        End If

        Dim r_oXmlIniManager As claXmlIniManager = New claXmlIniManager("SelbeNix.dat", eXmlIniLocation.ApplicationFolder)

        _Texte_Version = r_oXmlIniManager.GetValue("Installation", "Version", "")
        Dim l_SP As String = r_oXmlIniManager.GetValue("Installation", "SP", "0")

        ' The build number of the running assembly is appended, e.g. Version "5.2", build 310 and
        ' SP "1" give "5.2.310 SP 1". An SP of "0" or blank adds nothing, and a missing Version
        ' gives ".310".
        _Texte_Version = _Texte_Version & "." & Global.My.Application.Info.Version.Build.ToString()

        If l_SP.Trim.Length > 0 AndAlso l_SP <> "0" Then
            _Texte_Version = _Texte_Version & " SP " & l_SP
        End If

        r_oXmlIniManager = Nothing

    End Sub

    Private Sub Formulaire_Localiser()
        With _oLocal
            btn_Configurer.Text = .GetText(0, "_#0189", "Configuration...")
            btn_Infos.Text = .GetText(0, "_#0190", "Infos système...")
            btn_Fermer.Text = .GetText(0, "_#0005", "Fermer")

            lbl_Avertissement.Text = .GetText(0, "_#0003", "Avertissement : Ce logiciel est protégé par la loi du copyright et par les conventions internationales.")
            lbl_Avertissement.Text = lbl_Avertissement.Text & "  " & .GetText(0, "_#0191", "Toute reproduction ou distribution partielle ou totale est interdite.")
            lbl_Avertissement.Text = lbl_Avertissement.Text & "  " & .GetText(0, "_#0078", "Toute personne ne respectant pas ces dispositions se rendra coupable du délit de contrefaçon et sera passible des sanctions pénales prévues par la loi.")
        End With
    End Sub

    Private Sub Formulaire_Configurer()

        Construire_Texte_Application()

        ' afficher le texte dans le titre de la boite de dialogue
        Me.Text = _oLocal.GetText(0, "_#0002", " A propos de %1...", _Texte_Application)
        lbl_App.Text = _oLicenceManager.Nom_Produit & " " & Chr(174) & " " & _Texte_Version

        ' When the licence has no parts, the licence label is left blank rather than showing
        ' status and error text.
        If _oLicenceManager.LIC_NbParties = 0 Then
            lbl_Licence.Text = ""
        Else
            lbl_Licence.Text = _oLicenceManager.Texte_Statut & ControlChars.CrLf & ControlChars.CrLf & _oLicenceManager.Message_Erreur
        End If

        'icone applicative
        If _oLicenceManager.Icon IsNot Nothing Then Me.Icon = _oLicenceManager.Icon
        ' This runs after the manager's icon is applied, so IconPng wins when both are set.
        If _IconPng IsNot Nothing Then Me.Icon = System.Drawing.Icon.FromHandle(_IconPng.GetHicon())

        ' copyright, liens vers les sites et logo donnés par l'application
        lbl_Copyright.Text = "Copyright " & Chr(169) & " " & _Texte_Copyright
        Dim l_Texte As String = ""
        Dim l_Liens As New List(Of LinkLabel.Link)
        For Each l_Url As KeyValuePair(Of String, String) In _DicUrl
            If l_Texte.Length > 0 Then l_Texte = l_Texte & "  "
            l_Texte = l_Texte & l_Url.Key & " : "
            ' The link starts at the text length before the address is appended, so it covers
            ' exactly the address. E.g. key "A" with a 5-character value gives text "A : " and a
            ' link at (4,5). A second key "B" then adds "  B : ", so its link starts at 15.
            l_Liens.Add(New LinkLabel.Link(l_Texte.Length, l_Url.Value.Length, l_Url.Value))
            l_Texte = l_Texte & l_Url.Value
        Next
        Link_Produit.Text = l_Texte
        ' Clearing drops the LinkLabel's default whole-text link. It also stops links from piling
        ' up when Formulaire_Configurer is run again after the configuration dialog.
        Link_Produit.Links.Clear()
        For Each l_Lien As LinkLabel.Link In l_Liens
            Link_Produit.Links.Add(l_Lien)
        Next
        If _Logo IsNot Nothing Then Pic_logo.Image = _Logo

        ' This overrides the text set by Formulaire_Localiser, so in evaluation mode the close
        ' button reads as continuing.
        If _oLicenceManager.Eval.Activee Then
            btn_Fermer.Text = _oLocal.GetText(0, "_#0004", "Continuer")
        Else
            btn_Fermer.Text = _oLocal.GetText(0, "_#0005", "Fermer")
        End If

    End Sub

#End Region

#Region "Evènements du formulaire"

    Private Sub Link_produit_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Produit.LinkClicked

        ' The link's LinkData holds the address, which is handed to the shell to open.
        Link_Produit.Links(Link_Produit.Links.IndexOf(e.Link)).Visited = True
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())

    End Sub

    Private Sub btn_Configurer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Configurer.Click
        Dim r_oForm As frmConfiguration

        r_oForm = New frmConfiguration(_oLicenceManager, _Demarrage_Application, _Texte_Application)
        Dim l_msg As String = ""
        Dim l_titre As String = ""

        ' The configuration form has to be set up before ShowDialog, since it receives its data
        ' here rather than through its Load.
        r_oForm.Formulaire_Configurer()

        r_oForm.ShowDialog()
        r_oForm.Dispose()

        ' A licence change closes this dialog unless the manager is a VLS client. The restart
        ' message is skipped only when an evaluation is active and the dialog was opened at
        ' application start.
        If Not _oLicenceManager.VLS_Client AndAlso _oLicenceManager.LicenceModifiee Then
            If Not _oLicenceManager.Eval.Activee OrElse Not _Demarrage_Application Then
                l_titre = _oLocal.GetText(0, "_#0086", "Modification de licence")
                l_msg = _oLocal.GetText(0, "_#0087", "L'application va se fermer pour pouvoir prendre en compte vos changements de licence!%/Veuillez ensuite relancer l'application.")
                MsgBox(l_msg, MsgBoxStyle.Information, l_titre)
            End If
            Me.Close()
        Else
            ' With no licence change, the displayed texts are rebuilt because the configuration
            ' dialog may have changed the manager's description or status.
            Formulaire_Configurer()
        End If

    End Sub

    Private Sub btn_Infos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Infos.Click
        Dim r_oForm As frmInfos

        r_oForm = New frmInfos
        ' frmInfos gets the licence manager before it is shown, and is disposed right after its
        ' modal display ends.
        r_oForm.Formulaire_Configurer(_oLicenceManager)
        r_oForm.ShowDialog()
        r_oForm.Dispose()
    End Sub

    Private Sub btn_Fermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Fermer.Click

        Me.Close()

    End Sub


#End Region

End Class
End Namespace
