Imports System.IO
Imports System.Windows.Forms
Imports CalreVo.Controls
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Each command of the monitor through frmMain as the program builds it, against the service
''' started on a free loopback port (the settings file points the monitor at it).
''' </summary>
<Collection("Service")>
Public Class MonitorTests
    Implements IClassFixture(Of ServiceEnMarche)

    ''' <summary>The service and the monitor read and write the event log in this folder.</summary>
    Private Shared ReadOnly _Journal_Evenements As String = Journal_Evenements_Local()
    Private ReadOnly _Service As ServiceEnMarche

    ''' <summary>
    ''' Runs once, from the shared field's initializer: it points Mono's event log at a local store
    ''' in a fresh temporary folder, so the service and the monitor, which share this process, write
    ''' and read the same entries.
    ''' </summary>
    Private Shared Function Journal_Evenements_Local() As String
        Dim l_Dossier = Dossier_Temporaire()
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & l_Dossier)
        Return l_Dossier
    End Function

    Public Sub New(p_Service As ServiceEnMarche)
        ' Reading the shared field makes sure its initializer, and so the event-log variable, has
        ' run before any test body.
        Assert.NotNull(_Journal_Evenements)
        _Service = p_Service
        ' xUnit builds a new instance for each test, so the settings are rewritten every time;
        ' this undoes the free port that the refresh test writes for its second half.
        Ecrire_Settings(_Service.Port.ToString(), _Service.Config)
    End Sub

    ''' <summary>
    ''' Registers a workstation with request 001, which must answer an empty string. The client is
    ''' disposed but still returned, so a caller can reuse its Id_GUID.
    ''' </summary>
    Private Function Enregistrer_Client(p_Poste As String) As ClientElnovia
        Dim l_Client As New ClientElnovia(_Service.Port) With {.Poste = p_Poste}
        Assert.Equal("", l_Client.Demande("0303001"))
        l_Client.Dispose()
        Return l_Client
    End Function

    ''' <summary>The service's own answer to 004: field 4 is its trace state, field 3 its registered clients.</summary>
    Private Function Infos_Service() As String()
        ' A fresh connection for each call, so it never depends on the state of another client.
        Using l_Client As New ClientElnovia(_Service.Port)
            Return l_Client.Demande("0303004").Split(";"c)
        End Using
    End Function

    <Fact>
    Public Sub Rafraichir_Lists004Then005DecodedAndTheErrorLinesWhenTheServiceIsNotReachable()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' Registering puts a "connecté" line into the service's message buffer.
            Dim l_Client = Enregistrer_Client("POSTE_R")
            ' Its GUID from another workstation is refused: an error line of the service.
            Using l_Encore As New ClientElnovia(_Service.Port) With {.Poste = "POSTE_R2", .Id_GUID = l_Client.Id_GUID}
                Assert.Contains(";ERROR_1021", l_Encore.Demande("0303001"))
            End Using
            ' The refresh sends 004 and then 005 and rebuilds lvw_Messages from the decoded
            ' buffer.
            Membre(l_Frm, "btn_Rafraichir").PerformClick()
            Dim l_Lignes = Lignes(l_Frm)
            Assert.Equal("Messages du serveur", CType(Membre(l_Frm, "lvw_Messages"), ListView).Columns(0).Text)
            ' Icon 0 and today's date in front of the time mark the service's opening line as
            ' information from today.
            Assert.Contains(l_Lignes, Function(l) l.StartsWith("0|" & Today.ToShortDateString()) AndAlso l.EndsWith(" > Serveur ouvert - port : " & _Service.Port))
            Dim l_Connecte = l_Lignes.FindIndex(Function(l) l.StartsWith("0|") AndAlso l.EndsWith(" > POSTE_R\user1 connecté"))
            ' The refusal comes with icon 2; FindIndex gives -1 when a line is absent, which the
            ' InRange check below rejects.
            Dim l_Refus = l_Lignes.FindIndex(Function(l) l.StartsWith("2|") AndAlso l.Contains(" > [1021] Connexion de POSTE_R2\user1 refusee"))
            ' Oldest first: the buffer comes newest first and is listed from its end.
            Assert.InRange(l_Connecte, 0, l_Refus - 1)
        Finally
            Fermer_Moniteur(l_Frm)
        End Try

        ' PortLibre gives a port with nothing listening, so the newly opened monitor cannot reach
        ' the service.
        Ecrire_Settings(PortLibre().ToString(), _Service.Config)
        l_Frm = Ouvrir_Moniteur()
        Try
            Dim l_Lignes = Lignes(l_Frm)
            ' The failure adds two lines at the bottom: the client exception, then the monitor's
            ' own message.
            Assert.Equal("2|Connexion impossible au service", l_Lignes.Last())
            ' Trim, because the exception text may carry surrounding whitespace.
            Assert.StartsWith("2|TCP Client Exception", l_Lignes(l_Lignes.Count - 2).Trim())
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Messages_DecodesLevelsDatesAndMarkers()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' As 005 gives them, newest first.
            Ecrire_Membre(l_Frm, "_Chaine_Messages", "I@10:00>$;!&09:00>-POSTE2;ERROR_1026 (x);I<08:00>=POSTE3;?07:00>#POSTE4;I06:00>+POSTE5;I05:00>texte")
            ' Called directly on the injected string, so the decoding is checked without a round
            ' trip to the server.
            l_Frm.GetType().GetMethod("Console_Voir_Messages_Serveur").Invoke(l_Frm, Nothing)
            ' The expected lines are the input in reverse: "05:00" is last in the buffer and first
            ' in the list.
            Assert.Equal({"0|05:00 > texte",
                          "0|06:00 > POSTE5 connecté",
                          "2|07:00 > POSTE4 [604] Connexion refusée : Toutes les licences sont déjà utilisées",
                          "0|08:00 > POSTE3 connecté, Nombre maximal de connexions atteint !",
                          "2|1026 (x)",
                          "1|" & Today.AddDays(-1).ToShortDateString() & " 09:00 > POSTE2 déconnecté",
                          "0|" & Today.ToShortDateString() & " 10:00 > Service Volume_Elnovia_Server démarré"}, Lignes(l_Frm))
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Evenements_ListsTheServicesOwnEventLogEntriesWithTheirIcons()
        ' A unique mark picks this run's entries out of everything earlier tests left in the
        ' shared log folder.
        Dim l_Marque = Guid.NewGuid().ToString("N")
        _Service.Service.Journal_Evt_Service_Ecrire_Warning("Avertissement " & l_Marque)
        _Service.Service.Journal_Evt_Service_Ecrire_Erreur("Erreur " & l_Marque)
        ' An entry from another source, carrying the same mark, must not be listed; this is why
        ' the count below is 2 and not 3.
        EventLog.WriteEntry("Autre_Programme", "Autre " & l_Marque, EventLogEntryType.Error)
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' The menu selects the event-log view through rad_Evenements and retitles the column.
            Membre(l_Frm, "mnu_Evenements").PerformClick()
            Assert.True(CType(Membre(l_Frm, "rad_Evenements"), RadioButton).Checked)
            Assert.Equal("Journal des Evénements", CType(Membre(l_Frm, "lvw_Messages"), ListView).Columns(0).Text)
            Dim l_Lignes = Lignes(l_Frm).Where(Function(l) l.Contains(l_Marque)).ToList()
            Assert.Equal(2, l_Lignes.Count)
            ' The warning has icon 1, the error icon 2, and they appear in the order they were
            ' written.
            Assert.Matches("^1\|.* > Avertissement " & l_Marque & "$", l_Lignes(0))
            Assert.Matches("^2\|.* > Erreur " & l_Marque & "$", l_Lignes(1))

            ' Going back to the messages view lists the server's buffer again.
            Membre(l_Frm, "rad_Messages").PerformClick()
            Assert.Contains(Lignes(l_Frm), Function(l) l.EndsWith(" > Serveur ouvert - port : " & _Service.Port))
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub ModeVerbeux_ButtonMenuAndCtrlF10AskTheOppositeStateAndShowTheNewOne()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            Dim l_Verifier =
                Sub(p_Actif As Boolean)
                    ' Checks all four places that show the trace state: field 4 of 004, the button
                    ' caption, the menu check mark and the third status panel.
                    Assert.Equal(If(p_Actif, "1", "0"), Infos_Service()(4))
                    Assert.Equal(If(p_Actif, "Désactiver mode verbeux", "Activer mode verbeux"), Membre(l_Frm, "btn_Verbeux").Text)
                    Assert.Equal(p_Actif, Membre(l_Frm, "mnu_ModeVerbeux").Checked)
                    Assert.Equal(If(p_Actif, "[ VERBEUX ]", ""), Membre(l_Frm, "bar_Status_pan_3").Text)
                End Sub
            ' The starting state is read from the service, because the shared fixture may have
            ' left the trace switched on by another test.
            Dim l_Actif = Infos_Service()(4) = "1"
            l_Verifier(l_Actif)
            ' Each of the three actions asks for the opposite of the current state, so the
            ' expected value alternates.
            Membre(l_Frm, "btn_Verbeux").PerformClick()
            l_Verifier(Not l_Actif)
            Membre(l_Frm, "mnu_ModeVerbeux").PerformClick()
            l_Verifier(l_Actif)
            ' Ctrl+F10 is sent through the form's OnKeyDown, as a real key press would arrive.
            Declencher(l_Frm, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F10))
            l_Verifier(Not l_Actif)
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Connexions_OneRowPerRegisteredClientSortedByColumnClick()
        Enregistrer_Client("POSTE_B")
        Enregistrer_Client("POSTE_A")
        ' The shared service also counts clients registered by other tests, so the row count is
        ' compared with the service's own figure rather than with 2.
        Dim l_Nb = CInt(Infos_Service()(3))
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' Enabled only when the service manager reports the service running, which Mono cannot.
            Assert.False(Membre(l_Frm, "mnu_Connexions").Enabled)
            Assert.False(Membre(l_Frm, "btn_Connexions").Enabled)
            ' Called directly because both entry points are disabled here.
            Appeler(l_Frm, "Action_Afficher_connexions")
            Dim l_Connexions As Form = Membre(l_Frm, "_frmConnexions")
            Assert.True(l_Connexions.Visible)
            Dim l_Liste As ListView = Membre(l_Connexions, "lvw_Connexions")
            Assert.Equal(l_Nb, l_Liste.Items.Count)
            Dim l_Ligne = l_Liste.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "POSTE_A")
            Assert.Equal("user1", l_Ligne.SubItems(1).Text)
            ' Five subitems: the workstation text plus four more columns, the user being the
            ' second.
            Assert.Equal(5, l_Ligne.SubItems.Count)

            Dim l_Postes = Function() l_Liste.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
            ' The first click on column 0 installs claListViewItemComparer and sorts ascending; a
            ' second click on the same column reverses the order.
            Declencher(l_Liste, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal("claListViewItemComparer", l_Liste.ListViewItemSorter.GetType().Name)
            Assert.Equal(l_Postes().OrderBy(Function(p) p, StringComparer.CurrentCulture), l_Postes())
            Declencher(l_Liste, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal(l_Postes().OrderByDescending(Function(p) p, StringComparer.CurrentCulture), l_Postes())

            ' Fewer rows than licences: the rows alone are listed.
            Appeler(l_Connexions, "Afficher_Infos", "2;0;0;" & (l_Nb + 1) & ";0")
            Appeler(l_Connexions, "Ajouter_Connexion", "POSTE_C;user1;2;0;01/01/2026 10:00;01/01/2026 10:00")
            Appeler(l_Connexions, "Afficher_Connexions")
            ' Single proves that only the row added after Afficher_Infos is listed; the rows the
            ' window showed before are gone.
            Assert.Equal("POSTE_C", l_Liste.Items.Cast(Of ListViewItem).Single().Text)
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub DemarrerArreter_ServiceManagerFailsUnderMonoAndTheServerIsStillQueried()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' Both handlers go through the service manager, which fails under Mono; each leaves
            ' the same status text and disables both buttons.
            For Each l_Clic In {"btn_Start_Click", "btn_Stop_Click"}
                Appeler(l_Frm, l_Clic, l_Frm, EventArgs.Empty)
                Assert.Equal("L'interrogation des services a échoué.", Membre(l_Frm, "lbl_Statut").Text)
                Assert.False(Membre(l_Frm, "btn_Start").Enabled)
                Assert.False(Membre(l_Frm, "btn_Stop").Enabled)
            Next
            ' The failed service-manager call does not stop the monitor from querying the server
            ' over TCP.
            Membre(l_Frm, "btn_Rafraichir").PerformClick()
            Assert.Contains(Lignes(l_Frm), Function(l) l.EndsWith(" > Serveur ouvert - port : " & _Service.Port))
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Configurer_ChecksTheFolderSavesPortAndFolderAndWritesThenRemovesTheRunValue()
        Const l_Run = "Software\Microsoft\Windows\CurrentVersion\Run"
        ' Clears the Run value first, so that the later checks see only what this test writes;
        ' False means no error when the value is absent.
        Registry.CurrentUser.CreateSubKey(l_Run).DeleteValue("Volume_Elnovia_Server_Monitor", False)
        Dim l_Dossier = Dossier_Temporaire()
        Dim l_Frm = Ouvrir_Moniteur()
        ' The validation errors appear as message boxes, which FermeurBoites closes and records in
        ' order.
        Using l_Fermeur As New FermeurBoites()
            Try
                Dim l_Ouvrir =
                    Function() As Form
                        Membre(l_Frm, "mnu_Configuration").PerformClick()
                        ' Last visible frmConfig, because the instance closed earlier may still be
                        ' in OpenForms.
                        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.GetType().Name = "frmConfig" AndAlso f.Visible)
                    End Function
                Dim l_Config = l_Ouvrir()
                Dim l_Repertoire As VSTextBox = Membre(l_Config, "txt_RepertoireElnovia")
                Assert.Equal(_Service.Config, l_Repertoire.BoxText)
                ' An empty folder and a missing folder are both refused: the dialog stays open and
                ' each gives one box.
                For Each l_Essai In {"", Path.Combine(l_Dossier, "absent")}
                    l_Repertoire.BoxText = l_Essai
                    Membre(l_Config, "btn_OK").PerformClick()
                    Assert.True(l_Config.Visible)
                Next
                Assert.Equal({"Le répertoire partagé de configuration Elnovia doit être renseigné",
                              "Le répertoire '" & Path.Combine(l_Dossier, "absent") & "' n'existe pas"}, l_Fermeur.Textes.ToArray())

                l_Repertoire.BoxText = l_Dossier
                CType(Membre(l_Config, "chk_Num_Port_Serveur"), VSCheckBox).Checked = True
                CType(Membre(l_Config, "txt_Num_Port_Serveur"), VSTextBox).BoxText = "17123"
                CType(Membre(l_Config, "chk_DemarrageAuto"), VSCheckBox).Checked = True
                Membre(l_Config, "btn_OK").PerformClick()
                ' Valid input saves the settings and disposes the dialog.
                Assert.True(l_Config.IsDisposed)
                Dim l_Settings = File.ReadAllText(Chemin_Settings())
                Assert.Contains("<item key=""vmc.elnovia.listening.port"" value=""17123"" />", l_Settings)
                Assert.Contains("<item key=""vmc.elnovia.config.directory"" value=""" & l_Dossier & """ />", l_Settings)
                ' The Run value is the quoted path of the monitor's executable beside the loaded
                ' assembly, followed by /background.
                Assert.Equal("""" & Path.GetDirectoryName(Moniteur.Location) & "\Volume_Elnovia_Server_Monitor.exe"" /background",
                             Registry.CurrentUser.OpenSubKey(l_Run).GetValue("Volume_Elnovia_Server_Monitor"))

                l_Config = l_Ouvrir()
                Assert.True(CType(Membre(l_Config, "chk_DemarrageAuto"), VSCheckBox).Checked)
                CType(Membre(l_Config, "chk_DemarrageAuto"), VSCheckBox).Checked = False
                Membre(l_Config, "btn_OK").PerformClick()
                ' Unchecking the box on a second OK removes the value again.
                Assert.Null(Registry.CurrentUser.OpenSubKey(l_Run).GetValue("Volume_Elnovia_Server_Monitor"))
                ' Still 2: the valid saves raised no box.
                Assert.Equal(2, l_Fermeur.Textes.Count)
            Finally
                Fermer_Moniteur(l_Frm)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub JournalActivite_OpensTheServicesLogWithNotepadOrSaysItDoesNotExistYet()
        Dim l_Log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Publisher", "Volume Elnovia Server", "Volume_Elnovia_Server_log.txt")
        ' A harmless notepad.exe first on PATH: it writes down the command line it was given.
        Dim l_Bin = Dossier_Temporaire()
        Dim l_Sortie = Path.Combine(l_Bin, "arguments.txt")
        ' A shell script named notepad.exe, so the monitor's Process call runs it instead of an
        ' editor.
        File.WriteAllText(Path.Combine(l_Bin, "notepad.exe"), "#!/bin/sh" & vbLf & "echo ""$*"" > '" & l_Sortie & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(l_Bin, "notepad.exe") & """").WaitForExit()
        Dim l_Path = Environment.GetEnvironmentVariable("PATH")
        ' Put in front of PATH so this script is found before anything else called notepad.exe.
        Environment.SetEnvironmentVariable("PATH", l_Bin & ":" & l_Path)
        Dim l_Frm = Ouvrir_Moniteur()
        Using l_Fermeur As New FermeurBoites()
            Try
                ' The fixture's service writes this log (same Company and Product as the monitor).
                Assert.True(File.Exists(l_Log))
                Membre(l_Frm, "btn_Journal").PerformClick()
                ' The process runs on its own, so the test polls for the output file before
                ' reading it.
                Assert.True(Attendre_Fichier(l_Sortie))
                Assert.True(Attendre(Function() File.ReadAllText(l_Sortie).Trim() = l_Log))

                ' Moved aside for a moment (the service keeps it open and writes on).
                File.Move(l_Log, l_Log & ".montest")
                Try
                    Membre(l_Frm, "mnu_AfficherJournalActivite").PerformClick()
                Finally
                    ' Restored in Finally so the service and later tests find the log where it
                    ' was.
                    File.Move(l_Log & ".montest", l_Log)
                End Try
                Assert.Equal({"Le journal d'activité n'a pas encore été créé."}, l_Fermeur.Textes.ToArray())
            Finally
                ' PATH is restored before closing, even if an assertion failed.
                Environment.SetEnvironmentVariable("PATH", l_Path)
                Fermer_Moniteur(l_Frm)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Indexer_StartsTheIndexerBesideTheMonitor()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' The click below only succeeds if the indexer is in the monitor's own folder.
            Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Moniteur.Location), "volume_elnovia_indexer.exe")))
            ' Shell throws (FileNotFoundException) when the program is not where the monitor looks.
            Membre(l_Frm, "mnu_Indexer").PerformClick()
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Documentation_NamesTheMissingFile()
        Dim l_Frm = Ouvrir_Moniteur()
        Using l_Fermeur As New FermeurBoites()
            Try
                Membre(l_Frm, "mnu_Doc_VAS_User").PerformClick()
                ' The expected path is built from Application.StartupPath with backslashes,
                ' exactly as the monitor writes it.
                Assert.Equal({"Le fichier de documentation '" & Application.StartupPath & "\doc\VAS_User_fr.pdf' n'existe pas."},
                             l_Fermeur.Textes.ToArray())
            Finally
                Fermer_Moniteur(l_Frm)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub APropos_StopsAtTheLicenceCheck()
        Dim l_Frm = Ouvrir_Moniteur()
        Using l_Fermeur As New FermeurBoites()
            Try
                ' The placeholder keys: the kernel's boxes, then no licence manager, so no about box.
                Dim ex = Assert.Throws(Of ArgumentNullException)(Sub() Membre(l_Frm, "mnu_APropos").PerformClick())
                ' The ArgumentNullException's ParamName identifies the parameter that was null.
                Assert.Equal("symmetricAlgorithm", ex.ParamName)
                Assert.NotEmpty(l_Fermeur.Textes)
                Assert.All(l_Fermeur.Textes, Sub(t) Assert.Equal("[Internal error] Longueur clé erronée !", t))
                Assert.False(Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType().Name = "frmAPropos"))
            Finally
                Fermer_Moniteur(l_Frm)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Fermer_HidesToTheTrayAndTheTrayQuitterCloses()
        Dim l_Frm = Ouvrir_Moniteur()
        Try
            ' Closing the window only hides it: the form stays alive behind the tray icon.
            l_Frm.Close()
            ' Attendre pumps the message loop, because the hide may only take effect once pending
            ' messages are processed.
            Assert.True(Attendre(Function() Not l_Frm.Visible))
            Assert.False(l_Frm.IsDisposed)
            ' The tray's console item shows the window again.
            Membre(l_Frm, "ts_pop_Console").PerformClick()
            Assert.True(l_Frm.Visible)
            ' The main menu's Quitter also just hides.
            Membre(l_Frm, "mnu_Quitter").PerformClick()
            Assert.True(Attendre(Function() Not l_Frm.Visible))
            Assert.False(l_Frm.IsDisposed)
            ' Only the tray's Quitter really ends the form, which is then disposed.
            Membre(l_Frm, "ts_pop_Quitter").PerformClick()
            Assert.True(l_Frm.IsDisposed)
        Finally
            Fermer_Moniteur(l_Frm)
        End Try
    End Sub

End Class
