Public Class frmConnexions
    ''' <summary>
    ''' -1 means no column has been clicked yet, so the first click always sorts ascending.
    ''' </summary>
    Private _SortColumn As Integer = -1
    Private _tabItems() As ListViewItem
    Private _Idx_tabItems As Integer = -1
    Private _Chaine_Connexions_Compactee As String = ""
    Private _Derniere_Chaine_Connexions As String = ""
    Private _oBag As claBag
    Private _oLocal As CalreVo.Kernel.ClaLocalisation
    Public _Numero_version_serveur As String = ""
    Public _Numero_update_serveur As String
    Public _Collection_licences As New Collection
    Public _Pic_Nb_Licences As Integer    'Nb connexions permises par la licence
    Public _Pic_Date As Date

    Public Sub New(ByVal p_Bag As claBag)
        ' Cet appel est requis par le Concepteur Windows Forms.
        InitializeComponent()
        _oBag = p_Bag
        _oLocal = _oBag.Local
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        'Localisation
        'Création des colonnes statiques
        Formulaire_Localiser()
        Grille_Creation_colonnes()
        lbl_Pic_licences.Text = ""

    End Sub

    Private Sub Formulaire_Localiser()
        Me.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Etat des connexions %1", New String() {"Volume_Elnovia_Server"}) & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        btn_Fermer.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Fermer", New String() {})

    End Sub

    Private Sub btn_fermer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Fermer.Click
        Me.Close()
    End Sub

    Private Sub Grille_Creation_colonnes()
        lvw_Connexions.Columns.Add(_oLocal.GetText(Asy.IdRes, "_#0000", "Id Poste", New String() {}), 120, HorizontalAlignment.Center)
        lvw_Connexions.Columns.Add(_oLocal.GetText(Asy.IdRes, "_#0000", "Id Utilisateur", New String() {}), 120, HorizontalAlignment.Center)
        lvw_Connexions.Columns.Add(_oLocal.GetText(Asy.IdRes, "_#0000", "Version", New String() {}), 80, HorizontalAlignment.Center)
        lvw_Connexions.Columns.Add(_oLocal.GetText(Asy.IdRes, "_#0000", "Connexion", New String() {}), 130, HorizontalAlignment.Center)
        lvw_Connexions.Columns.Add(_oLocal.GetText(Asy.IdRes, "_#0000", "Dernier contact", New String() {}), 130, HorizontalAlignment.Center)

    End Sub
    Public Sub Afficher_Infos(ByVal p_Chaine_Infos As String)
        If p_Chaine_Infos.Length = 0 Then
            Exit Sub
        End If
        Dim tablInfos() As String = p_Chaine_Infos.Split(";"c)
        ' At least four ';' fields are required; field 2 is not read. For "a;b;c;5", Nb_Licences
        ' is 5 and the slots are 0 to 4.
        If tablInfos.GetUpperBound(0) < 3 Then
            Exit Sub
        End If
        _Numero_version_serveur = tablInfos(0)
        _Numero_update_serveur = tablInfos(1)
        ' CInt throws on a non-numeric licence field.
        _oBag.GlobalInfo.Nb_Licences = CInt(tablInfos(3))
        ' The array holds exactly Nb_Licences slots, so a later Ajouter_Connexion beyond that
        ' count throws. A count of 0 gives an empty array, which Afficher_Connexions skips.
        ReDim _tabItems(_oBag.GlobalInfo.Nb_Licences - 1)
        _Idx_tabItems = -1
        _Chaine_Connexions_Compactee = ""

    End Sub
    Public Sub Ajouter_Connexion(ByVal p_Chaine_Connexions As String)
        If p_Chaine_Connexions.Length = 0 Then Exit Sub
        ' The raw string is appended before the field check, so a short line still changes what
        ' Afficher_Connexions compares.
        _Chaine_Connexions_Compactee &= p_Chaine_Connexions
        Dim tabInfos() As String = p_Chaine_Connexions.Split(";"c)
        ' Six fields are needed. Fields 2 and 3 are joined as the version, so "2;14" shows as
        ' "2.14".
        If tabInfos.GetUpperBound(0) < 5 Then Exit Sub
        Dim oListViewItem As New ListViewItem
        oListViewItem.Text = tabInfos(0)
        oListViewItem.SubItems.Add(tabInfos(1))
        oListViewItem.SubItems.Add(tabInfos(2) & "." & tabInfos(3))
        oListViewItem.SubItems.Add(tabInfos(4))
        oListViewItem.SubItems.Add(tabInfos(5))
        oListViewItem.ImageIndex = 0
        ' Afficher_Infos must run first to size the array and reset this index to -1.
        _Idx_tabItems += 1
        _tabItems(_Idx_tabItems) = oListViewItem
    End Sub
    Public Sub Afficher_Connexions()
        ' The list is rebuilt only when the concatenated input differs from the last one shown.
        If StrComp(_Chaine_Connexions_Compactee, _Derniere_Chaine_Connexions) = 0 Then
            Exit Sub
        End If
        _Derniere_Chaine_Connexions = _Chaine_Connexions_Compactee
        lvw_Connexions.Items.Clear()
        If _tabItems.GetUpperBound(0) > -1 Then
            For i As Integer = 0 To _Idx_tabItems
                lvw_Connexions.Items.Add(_tabItems(i))
            Next
        End If


    End Sub


    Private Sub lvw_Connexions_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvw_Connexions.ColumnClick
        ' Si le nouvel indice de colonne est identique à l'actuel,
        ' bascule le sens de tri. Sinon, définit le tri en ordre
        ' croissant du nouvel indice de colonne.
        If e.Column <> _SortColumn Then
            ' Définit le numéro de la nouvelle colonne de tri.
            _SortColumn = e.Column
            ' Définit, par défaut, le tri croissant.
            lvw_Connexions.Sorting = SortOrder.Ascending
        Else
            ' Détermine l’ordre de tri en cours, inverse l’ordre
            ' de tri.
            If lvw_Connexions.Sorting = SortOrder.Ascending Then
                lvw_Connexions.Sorting = SortOrder.Descending
            Else
                lvw_Connexions.Sorting = SortOrder.Ascending
            End If
        End If
        ' Appelle la méthode Sort pour appliquer le nouvel ordre
        ' de tri.
        lvw_Connexions.Sort()
        ' Définit le ListViewItemSorter pour que le classement
        ' soit toujours effectué.
        lvw_Connexions.ListViewItemSorter = New claListViewItemComparer(e.Column, lvw_Connexions.Sorting)
    End Sub


End Class
