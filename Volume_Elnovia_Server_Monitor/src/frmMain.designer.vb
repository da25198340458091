<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ts_popr_Notify = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ts_pop_Console = New System.Windows.Forms.ToolStripMenuItem()
        Me.ts_pop_Config = New System.Windows.Forms.ToolStripMenuItem()
        Me.ts_sep_Apropos = New System.Windows.Forms.ToolStripSeparator()
        Me.ts_pop_Apropos = New System.Windows.Forms.ToolStripMenuItem()
        Me.ts_sep_Quitter = New System.Windows.Forms.ToolStripSeparator()
        Me.ts_pop_Quitter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnur_Principal = New System.Windows.Forms.MenuStrip()
        Me.mnut_Fichier = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Messages = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Evenements = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepFichier2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Connexions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Indexer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepFichier3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Configuration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_AfficherJournalActivite = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ModeVerbeux = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepQuitter = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Quitter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnut_Maint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Maint_Datasets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnut_Aide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Doc_VAS_User = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Doc_VAS_Admin = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepAide1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_APropos = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvw_Messages = New System.Windows.Forms.ListView()
        Me.iml_Messages = New System.Windows.Forms.ImageList(Me.components)
        Me.rad_Evenements = New System.Windows.Forms.RadioButton()
        Me.rad_Messages = New System.Windows.Forms.RadioButton()
        Me.pan_Haut = New System.Windows.Forms.Panel()
        Me.pct_Main = New System.Windows.Forms.PictureBox()
        Me.lbl_Statut = New System.Windows.Forms.Label()
        Me.btn_Stop = New System.Windows.Forms.Button()
        Me.btn_Start = New System.Windows.Forms.Button()
        Me.btn_Rafraichir = New System.Windows.Forms.Button()
        Me.btn_Connexions = New System.Windows.Forms.Button()
        Me.pan_Bas = New System.Windows.Forms.Panel()
        Me.btn_Verbeux = New System.Windows.Forms.Button()
        Me.btn_Journal = New System.Windows.Forms.Button()
        Me.bar_Status_pan_0 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bar_Status_pan_1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bar_Status_pan_3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bar_Status = New System.Windows.Forms.StatusStrip()
        Me.ts_popr_Notify.SuspendLayout()
        Me.mnur_Principal.SuspendLayout()
        Me.pan_Haut.SuspendLayout()
        CType(Me.pct_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pan_Bas.SuspendLayout()
        Me.bar_Status.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.ts_popr_Notify
        Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
        Me.NotifyIcon.Text = "NotifyIcon"
        Me.NotifyIcon.Visible = True
        '
        'ts_popr_Notify
        '
        Me.ts_popr_Notify.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ts_pop_Console, Me.ts_pop_Config, Me.ts_sep_Apropos, Me.ts_pop_Apropos, Me.ts_sep_Quitter, Me.ts_pop_Quitter})
        Me.ts_popr_Notify.Name = "pop_Notify"
        Me.ts_popr_Notify.Size = New System.Drawing.Size(262, 104)
        '
        'ts_pop_Console
        '
        Me.ts_pop_Console.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ts_pop_Console.Name = "ts_pop_Console"
        Me.ts_pop_Console.Size = New System.Drawing.Size(261, 22)
        Me.ts_pop_Console.Text = "[X] Volume Elnovia Server Monitor"
        '
        'ts_pop_Config
        '
        Me.ts_pop_Config.Name = "ts_pop_Config"
        Me.ts_pop_Config.Size = New System.Drawing.Size(261, 22)
        Me.ts_pop_Config.Text = "[X] Configurer..."
        '
        'ts_sep_Apropos
        '
        Me.ts_sep_Apropos.Name = "ts_sep_Apropos"
        Me.ts_sep_Apropos.Size = New System.Drawing.Size(258, 6)
        '
        'ts_pop_Apropos
        '
        Me.ts_pop_Apropos.Name = "ts_pop_Apropos"
        Me.ts_pop_Apropos.Size = New System.Drawing.Size(261, 22)
        Me.ts_pop_Apropos.Text = "[X] A propos de..."
        '
        'ts_sep_Quitter
        '
        Me.ts_sep_Quitter.Name = "ts_sep_Quitter"
        Me.ts_sep_Quitter.Size = New System.Drawing.Size(258, 6)
        '
        'ts_pop_Quitter
        '
        Me.ts_pop_Quitter.Name = "ts_pop_Quitter"
        Me.ts_pop_Quitter.Size = New System.Drawing.Size(261, 22)
        Me.ts_pop_Quitter.Text = "[X] Quitter"
        '
        'mnur_Principal
        '
        Me.mnur_Principal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnut_Fichier, Me.mnut_Maint, Me.mnut_Aide})
        Me.mnur_Principal.Location = New System.Drawing.Point(0, 0)
        Me.mnur_Principal.Name = "mnur_Principal"
        Me.mnur_Principal.Size = New System.Drawing.Size(758, 24)
        Me.mnur_Principal.TabIndex = 5
        '
        'mnut_Fichier
        '
        Me.mnut_Fichier.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Messages, Me.mnu_Evenements, Me.mnu_SepFichier2, Me.mnu_Connexions, Me.mnu_Indexer, Me.mnu_SepFichier3, Me.mnu_Configuration, Me.mnu_AfficherJournalActivite, Me.mnu_ModeVerbeux, Me.mnu_SepQuitter, Me.mnu_Quitter})
        Me.mnut_Fichier.MergeIndex = 0
        Me.mnut_Fichier.Name = "mnut_Fichier"
        Me.mnut_Fichier.Size = New System.Drawing.Size(72, 20)
        Me.mnut_Fichier.Text = "[X] Fichier"
        '
        'mnu_Messages
        '
        Me.mnu_Messages.MergeIndex = 10
        Me.mnu_Messages.Name = "mnu_Messages"
        Me.mnu_Messages.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Messages.Text = "[X] Afficher les messages du serveur"
        '
        'mnu_Evenements
        '
        Me.mnu_Evenements.MergeIndex = 12
        Me.mnu_Evenements.Name = "mnu_Evenements"
        Me.mnu_Evenements.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Evenements.Text = "[X] Afficher les évènements du service"
        '
        'mnu_SepFichier2
        '
        Me.mnu_SepFichier2.MergeIndex = 9
        Me.mnu_SepFichier2.Name = "mnu_SepFichier2"
        Me.mnu_SepFichier2.Size = New System.Drawing.Size(271, 6)
        '
        'mnu_Connexions
        '
        Me.mnu_Connexions.MergeIndex = 11
        Me.mnu_Connexions.Name = "mnu_Connexions"
        Me.mnu_Connexions.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Connexions.Text = "[X] Etat des connexions..."
        '
        'mnu_Indexer
        '
        Me.mnu_Indexer.Name = "mnu_Indexer"
        Me.mnu_Indexer.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Indexer.Text = "[X] Lancer le programme d'indexation"
        '
        'mnu_SepFichier3
        '
        Me.mnu_SepFichier3.MergeIndex = 13
        Me.mnu_SepFichier3.Name = "mnu_SepFichier3"
        Me.mnu_SepFichier3.Size = New System.Drawing.Size(271, 6)
        '
        'mnu_Configuration
        '
        Me.mnu_Configuration.Name = "mnu_Configuration"
        Me.mnu_Configuration.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Configuration.Text = "[X] Configurer..."
        '
        'mnu_AfficherJournalActivite
        '
        Me.mnu_AfficherJournalActivite.Name = "mnu_AfficherJournalActivite"
        Me.mnu_AfficherJournalActivite.Size = New System.Drawing.Size(274, 22)
        Me.mnu_AfficherJournalActivite.Text = "[X] Voir le journal"
        '
        'mnu_ModeVerbeux
        '
        Me.mnu_ModeVerbeux.Name = "mnu_ModeVerbeux"
        Me.mnu_ModeVerbeux.Size = New System.Drawing.Size(274, 22)
        Me.mnu_ModeVerbeux.Text = "[X] Mode verbeux"
        '
        'mnu_SepQuitter
        '
        Me.mnu_SepQuitter.MergeIndex = 200
        Me.mnu_SepQuitter.Name = "mnu_SepQuitter"
        Me.mnu_SepQuitter.Size = New System.Drawing.Size(271, 6)
        '
        'mnu_Quitter
        '
        Me.mnu_Quitter.MergeIndex = 201
        Me.mnu_Quitter.Name = "mnu_Quitter"
        Me.mnu_Quitter.Size = New System.Drawing.Size(274, 22)
        Me.mnu_Quitter.Text = "[X] Fermer"
        '
        'mnut_Maint
        '
        Me.mnut_Maint.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Maint_Datasets})
        Me.mnut_Maint.MergeIndex = 9
        Me.mnut_Maint.Name = "mnut_Maint"
        Me.mnut_Maint.Size = New System.Drawing.Size(88, 20)
        Me.mnut_Maint.Text = "Maintenance"
        '
        'mnu_Maint_Datasets
        '
        Me.mnu_Maint_Datasets.Name = "mnu_Maint_Datasets"
        Me.mnu_Maint_Datasets.Size = New System.Drawing.Size(180, 22)
        Me.mnu_Maint_Datasets.Text = "Afficher les dataSets"
        '
        'mnut_Aide
        '
        Me.mnut_Aide.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Doc_VAS_User, Me.mnu_Doc_VAS_Admin, Me.mnu_SepAide1, Me.mnu_APropos})
        Me.mnut_Aide.MergeIndex = 10
        Me.mnut_Aide.Name = "mnut_Aide"
        Me.mnut_Aide.Size = New System.Drawing.Size(24, 20)
        Me.mnut_Aide.Text = "?"
        '
        'mnu_Doc_VAS_User
        '
        Me.mnu_Doc_VAS_User.Name = "mnu_Doc_VAS_User"
        Me.mnu_Doc_VAS_User.Size = New System.Drawing.Size(226, 22)
        Me.mnu_Doc_VAS_User.Text = "[X] Doc VAS utilisateur..."
        '
        'mnu_Doc_VAS_Admin
        '
        Me.mnu_Doc_VAS_Admin.Name = "mnu_Doc_VAS_Admin"
        Me.mnu_Doc_VAS_Admin.Size = New System.Drawing.Size(226, 22)
        Me.mnu_Doc_VAS_Admin.Text = "[X] Doc VAS administrateur..."
        '
        'mnu_SepAide1
        '
        Me.mnu_SepAide1.Name = "mnu_SepAide1"
        Me.mnu_SepAide1.Size = New System.Drawing.Size(223, 6)
        '
        'mnu_APropos
        '
        Me.mnu_APropos.MergeIndex = 3
        Me.mnu_APropos.Name = "mnu_APropos"
        Me.mnu_APropos.Size = New System.Drawing.Size(226, 22)
        Me.mnu_APropos.Text = "[X] A propos ..."
        '
        'lvw_Messages
        '
        Me.lvw_Messages.AutoArrange = False
        Me.lvw_Messages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvw_Messages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvw_Messages.Location = New System.Drawing.Point(0, 197)
        Me.lvw_Messages.MultiSelect = False
        Me.lvw_Messages.Name = "lvw_Messages"
        Me.lvw_Messages.Size = New System.Drawing.Size(758, 255)
        Me.lvw_Messages.SmallImageList = Me.iml_Messages
        Me.lvw_Messages.TabIndex = 12
        Me.lvw_Messages.UseCompatibleStateImageBehavior = False
        Me.lvw_Messages.View = System.Windows.Forms.View.Details
        '
        'iml_Messages
        '
        Me.iml_Messages.ImageStream = CType(resources.GetObject("iml_Messages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Messages.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Messages.Images.SetKeyName(0, "Info.ico")
        Me.iml_Messages.Images.SetKeyName(1, "Warning.ico")
        Me.iml_Messages.Images.SetKeyName(2, "Erreur.ico")
        '
        'rad_Evenements
        '
        Me.rad_Evenements.AutoSize = True
        Me.rad_Evenements.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rad_Evenements.Location = New System.Drawing.Point(202, 144)
        Me.rad_Evenements.Name = "rad_Evenements"
        Me.rad_Evenements.Size = New System.Drawing.Size(158, 18)
        Me.rad_Evenements.TabIndex = 3
        Me.rad_Evenements.TabStop = True
        Me.rad_Evenements.Text = "[X] Evènements du service"
        Me.rad_Evenements.UseVisualStyleBackColor = True
        '
        'rad_Messages
        '
        Me.rad_Messages.AutoSize = True
        Me.rad_Messages.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rad_Messages.Location = New System.Drawing.Point(29, 144)
        Me.rad_Messages.Name = "rad_Messages"
        Me.rad_Messages.Size = New System.Drawing.Size(148, 18)
        Me.rad_Messages.TabIndex = 3
        Me.rad_Messages.TabStop = True
        Me.rad_Messages.Text = "[X] Messages du serveur"
        Me.rad_Messages.UseVisualStyleBackColor = True
        '
        'pan_Haut
        '
        Me.pan_Haut.Controls.Add(Me.pct_Main)
        Me.pan_Haut.Controls.Add(Me.lbl_Statut)
        Me.pan_Haut.Controls.Add(Me.rad_Evenements)
        Me.pan_Haut.Controls.Add(Me.rad_Messages)
        Me.pan_Haut.Controls.Add(Me.btn_Stop)
        Me.pan_Haut.Controls.Add(Me.btn_Start)
        Me.pan_Haut.Controls.Add(Me.btn_Rafraichir)
        Me.pan_Haut.Dock = System.Windows.Forms.DockStyle.Top
        Me.pan_Haut.Location = New System.Drawing.Point(0, 24)
        Me.pan_Haut.Name = "pan_Haut"
        Me.pan_Haut.Size = New System.Drawing.Size(758, 173)
        Me.pan_Haut.TabIndex = 13
        '
        'pct_Main
        '
        Me.pct_Main.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pct_Main.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pct_Main.Image = CType(resources.GetObject("pct_Main.Image"), System.Drawing.Image)
        Me.pct_Main.Location = New System.Drawing.Point(218, 25)
        Me.pct_Main.Name = "pct_Main"
        Me.pct_Main.Size = New System.Drawing.Size(410, 57)
        Me.pct_Main.TabIndex = 5
        Me.pct_Main.TabStop = False
        '
        'lbl_Statut
        '
        Me.lbl_Statut.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_Statut.BackColor = System.Drawing.Color.SpringGreen
        Me.lbl_Statut.Location = New System.Drawing.Point(12, 108)
        Me.lbl_Statut.Name = "lbl_Statut"
        Me.lbl_Statut.Size = New System.Drawing.Size(734, 23)
        Me.lbl_Statut.TabIndex = 4
        Me.lbl_Statut.Text = "[X] Le service est démarré"
        Me.lbl_Statut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_Stop
        '
        Me.btn_Stop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Stop.Location = New System.Drawing.Point(12, 60)
        Me.btn_Stop.Name = "btn_Stop"
        Me.btn_Stop.Size = New System.Drawing.Size(190, 23)
        Me.btn_Stop.TabIndex = 2
        Me.btn_Stop.Text = "[X] Arrêter le service"
        Me.btn_Stop.UseVisualStyleBackColor = True
        '
        'btn_Start
        '
        Me.btn_Start.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Start.Location = New System.Drawing.Point(12, 25)
        Me.btn_Start.Name = "btn_Start"
        Me.btn_Start.Size = New System.Drawing.Size(190, 23)
        Me.btn_Start.TabIndex = 1
        Me.btn_Start.Text = "[X] Démarrer le service"
        Me.btn_Start.UseVisualStyleBackColor = True
        '
        'btn_Rafraichir
        '
        Me.btn_Rafraichir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Rafraichir.AutoSize = True
        Me.btn_Rafraichir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Rafraichir.Location = New System.Drawing.Point(643, 139)
        Me.btn_Rafraichir.Name = "btn_Rafraichir"
        Me.btn_Rafraichir.Size = New System.Drawing.Size(103, 23)
        Me.btn_Rafraichir.TabIndex = 0
        Me.btn_Rafraichir.Text = "[X] Rafraîchir"
        Me.btn_Rafraichir.UseVisualStyleBackColor = True
        '
        'btn_Connexions
        '
        Me.btn_Connexions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Connexions.AutoSize = True
        Me.btn_Connexions.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Connexions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Connexions.Location = New System.Drawing.Point(15, 6)
        Me.btn_Connexions.Name = "btn_Connexions"
        Me.btn_Connexions.Size = New System.Drawing.Size(142, 23)
        Me.btn_Connexions.TabIndex = 6
        Me.btn_Connexions.Text = "[X] Etat des connexions..."
        '
        'pan_Bas
        '
        Me.pan_Bas.Controls.Add(Me.btn_Verbeux)
        Me.pan_Bas.Controls.Add(Me.btn_Journal)
        Me.pan_Bas.Controls.Add(Me.btn_Connexions)
        Me.pan_Bas.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pan_Bas.Location = New System.Drawing.Point(0, 452)
        Me.pan_Bas.Name = "pan_Bas"
        Me.pan_Bas.Size = New System.Drawing.Size(758, 36)
        Me.pan_Bas.TabIndex = 11
        '
        'btn_Verbeux
        '
        Me.btn_Verbeux.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Verbeux.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Verbeux.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Verbeux.Location = New System.Drawing.Point(332, 6)
        Me.btn_Verbeux.Name = "btn_Verbeux"
        Me.btn_Verbeux.Size = New System.Drawing.Size(144, 23)
        Me.btn_Verbeux.TabIndex = 9
        Me.btn_Verbeux.Text = "[X] Verbeux"
        '
        'btn_Journal
        '
        Me.btn_Journal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Journal.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Journal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Journal.Location = New System.Drawing.Point(173, 6)
        Me.btn_Journal.Name = "btn_Journal"
        Me.btn_Journal.Size = New System.Drawing.Size(144, 23)
        Me.btn_Journal.TabIndex = 8
        Me.btn_Journal.Text = "[X] Journal"
        '
        'bar_Status_pan_0
        '
        Me.bar_Status_pan_0.Name = "bar_Status_pan_0"
        Me.bar_Status_pan_0.Size = New System.Drawing.Size(0, 17)
        '
        'bar_Status_pan_1
        '
        Me.bar_Status_pan_1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bar_Status_pan_1.Name = "bar_Status_pan_1"
        Me.bar_Status_pan_1.Size = New System.Drawing.Size(743, 17)
        Me.bar_Status_pan_1.Spring = True
        Me.bar_Status_pan_1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'bar_Status_pan_3
        '
        Me.bar_Status_pan_3.ForeColor = System.Drawing.Color.Blue
        Me.bar_Status_pan_3.Name = "bar_Status_pan_3"
        Me.bar_Status_pan_3.Size = New System.Drawing.Size(0, 17)
        '
        'bar_Status
        '
        Me.bar_Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.bar_Status_pan_0, Me.bar_Status_pan_1, Me.bar_Status_pan_3})
        Me.bar_Status.Location = New System.Drawing.Point(0, 488)
        Me.bar_Status.Name = "bar_Status"
        Me.bar_Status.Size = New System.Drawing.Size(758, 22)
        Me.bar_Status.SizingGrip = False
        Me.bar_Status.TabIndex = 4
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(758, 510)
        Me.Controls.Add(Me.lvw_Messages)
        Me.Controls.Add(Me.pan_Haut)
        Me.Controls.Add(Me.pan_Bas)
        Me.Controls.Add(Me.mnur_Principal)
        Me.Controls.Add(Me.bar_Status)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "xxx"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ts_popr_Notify.ResumeLayout(False)
        Me.mnur_Principal.ResumeLayout(False)
        Me.mnur_Principal.PerformLayout()
        Me.pan_Haut.ResumeLayout(False)
        Me.pan_Haut.PerformLayout()
        CType(Me.pct_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pan_Bas.ResumeLayout(False)
        Me.pan_Bas.PerformLayout()
        Me.bar_Status.ResumeLayout(False)
        Me.bar_Status.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ts_popr_Notify As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ts_pop_Quitter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts_pop_Console As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts_pop_Config As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts_sep_Quitter As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnur_Principal As System.Windows.Forms.MenuStrip
    Friend WithEvents mnut_Fichier As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SepFichier2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_Messages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Connexions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Evenements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SepFichier3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_SepQuitter As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_Quitter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnut_Maint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Maint_Datasets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnut_Aide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SepAide1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_APropos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Configuration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts_sep_Apropos As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ts_pop_Apropos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lvw_Messages As System.Windows.Forms.ListView
    Friend WithEvents iml_Messages As System.Windows.Forms.ImageList
    Friend WithEvents rad_Evenements As System.Windows.Forms.RadioButton
    Friend WithEvents rad_Messages As System.Windows.Forms.RadioButton
    Friend WithEvents pan_Haut As System.Windows.Forms.Panel
    Friend WithEvents lbl_Statut As System.Windows.Forms.Label
    Friend WithEvents btn_Stop As System.Windows.Forms.Button
    Friend WithEvents btn_Start As System.Windows.Forms.Button
    Friend WithEvents btn_Rafraichir As System.Windows.Forms.Button
    Friend WithEvents btn_Connexions As System.Windows.Forms.Button
    Friend WithEvents pan_Bas As System.Windows.Forms.Panel
    Friend WithEvents bar_Status_pan_0 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents bar_Status_pan_1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents bar_Status_pan_3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents bar_Status As System.Windows.Forms.StatusStrip
    Friend WithEvents pct_Main As System.Windows.Forms.PictureBox
    Friend WithEvents mnu_Indexer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_AfficherJournalActivite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_Journal As System.Windows.Forms.Button
    Friend WithEvents btn_Verbeux As System.Windows.Forms.Button
    Friend WithEvents mnu_ModeVerbeux As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Doc_VAS_User As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Doc_VAS_Admin As System.Windows.Forms.ToolStripMenuItem

End Class
