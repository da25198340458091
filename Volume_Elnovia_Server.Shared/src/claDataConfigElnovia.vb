' Maps a folder of per-environment XML settings files onto the typed dataset dsConfigElnovia0 and
' back. Load clears the dataset, scans the folder for files matching the prefix and hands each one
' to f_Charger_1_Fichier. That method reads one header row plus the indexed overlay and custom
' field entries, all under the number taken from the file name. Save_Fichier does the reverse for
' one number, rebuilding the two list sections from the given views before saving, and
' Delete_Fichier removes the file. Every method builds the file name the same way, so the number
' in the name is the only link between a file and its rows.
Imports CalreVo.Kernel

''' <summary>
''' One instance per config folder. Each environment lives in its own file,
''' elnovia.config.env.&lt;number&gt;.xml, and the number is the NUM_CONFIG of its rows.
''' </summary>
Public Class claDataConfigElnovia
    ''' <summary>
    ''' Replaced by a new manager for every file read or written, so no keys carry over between
    ''' files; after Load it holds the last file scanned.
    ''' </summary>
    Private _oXmlManager As claXmlIniManager
    Private _Config_Directory As String
    ''' <summary>
    ''' Reset to empty at the start of Load and set only by Load's failure paths; saving and
    ''' deleting leave it untouched.
    ''' </summary>
    Private _ErrorMsg As String

    ''' <summary>
    ''' Shared by the search pattern and every built file name, so changing it stops existing files
    ''' from being found.
    ''' </summary>
    Private Const PREFIXE_FICHIER As String = "elnovia.config.env"

    Private Const SECTION_ENV As String = "env"
    Private Const SECTION_ELNOVIA As String = "volume.elnovia.server"
    Private Const SECTION_DESIGNS As String = "elnovia.designs"
    Private Const SECTION_EXCHANGE As String = "vmc.elnovia.exchange"
    Private Const SECTION_OVERLAYS As String = "vmc.elnovia.overlays"
    Private Const SECTION_CUSTOM_FIELDS As String = "vmc.elnovia.custom.fields"

    Private Const KEY_ID_STRING As String = "id.string.env"
    Private Const KEY_HOSTNAME As String = "hostname"
    Private Const KEY_DATABASE_TYPE As String = "database.type"
    Private Const KEY_ID_BASE As String = "id.base"
    Private Const KEY_ID_SOCIETE As String = "id.societe"
    Private Const KEY_ID_SITE As String = "id.site"
    Private Const KEY_NOM_ENV As String = "nom.env"

    Private Const KEY_PORT As String = "port"

    Private Const KEY_STD_ROOT_DIRECTORY As String = "elnovia.standard.directory"
    Private Const KEY_MFG_SEARCH As String = "elnovia.mfg.search"
    Private Const KEY_MFG_DIRECTORY As String = "elnovia.mfg.root.directory"
    Private Const KEY_ARD_SEARCH As String = "elnovia.ard.search"
    Private Const KEY_ARD_DIRECTORY As String = "elnovia.ard.root.directory"
    Private Const KEY_REVISION_SEARCH As String = "elnovia.designs.revision.search"

    Private Const KEY_XMLDATA_DIRECTORY As String = "elnovia.xmldata.directory"
    Private Const KEY_IMAGE_DIRECTORY As String = "elnovia.image.directory"
    Private Const KEY_IMAGE_WITHOUT_DIM As String = "elnovia.image.without.dim"
    Private Const KEY_VRML_DIRECTORY As String = "elnovia.vrml.directory"
    Private Const KEY_VOLUEDIT_IMAGE As String = "elnovia.voluedit.image"
    Private Const KEY_VOLUEDIT_DIRECTORY As String = "elnovia.voluedit.directory"
    Private Const KEY_VOLUEDIT_WIDTH As String = "elnovia.voluedit.width"

    ''' <summary>
    ''' These count keys are copied as stored values; the loading loops find entries by index and
    ''' never use them to bound their scans.
    ''' </summary>
    Private Const KEY_OVERLAYS As String = "overlays.number"
    Private Const KEY_CUSTOM_FIELDS As String = "custom.fields.number"

    Private Const DATA_OVERLAY_TYPE As String = "overlay.type"
    Private Const DATA_OVERLAY_NAME As String = "overlay.name"
    Private Const DATA_OVERLAY_CLASSE As String = "overlay.classe"

    Private Const DATA_CUSTOM_FIELD_NAME As String = "custom.field.name"
    Private Const DATA_CUSTOM_FIELD_LAYOUT As String = "custom.field.for.layout"
    Private Const DATA_CUSTOM_FIELD_DESIGN As String = "custom.field.for.design"
    Private Const DATA_CUSTOM_FIELD_ID As String = "custom.field.id"
    Private Const DATA_CUSTOM_FIELD_CODE As String = "elnovia.data.code"
    Private Const DATA_CUSTOM_FIELD_VOLUME As String = "volume.zone.id"
    Private Const DATA_CUSTOM_FIELD_ORDER As String = "custom.field.order.number"

    ''' <summary>
    ''' Only stores the path; nothing is checked until Load runs.
    ''' </summary>
    Public Sub New(ByVal p_Config_Directory As String)
        _Config_Directory = p_Config_Directory
    End Sub

    Property XmlManager() As claXmlIniManager
        Get
            Return _oXmlManager
        End Get
        Set(ByVal value As claXmlIniManager)
            _oXmlManager = value
        End Set
    End Property

    Property Config_Directory() As String
        Get
            Return _Config_Directory
        End Get
        Set(ByVal value As String)
            _Config_Directory = value
        End Set
    End Property

    ReadOnly Property ErrorMsg() As String
        Get
            Return _ErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Returns False with ErrorMsg set on an empty or missing folder, or at the first file that
    ''' throws; rows from files read before that failure stay in ds. An empty folder returns True
    ''' with empty tables.
    ''' </summary>
    Public Function Load(ByRef ds As dsConfigElnovia0) As Boolean
        Dim FilePattern As String = PREFIXE_FICHIER & ".*.xml" ' Pattern de recherche des fichiers
        Dim CurrentFileName As String = ""
        _ErrorMsg = ""

        ' Cleared first so a reload never mixes in rows from an earlier call, even when it then
        ' fails on the folder checks.
        ds.Clear()

        If _Config_Directory.Length = 0 Then
            _ErrorMsg = "Le nom du répertoire est vide"
            Return False
        End If
        If My.Computer.FileSystem.DirectoryExists(_Config_Directory) = False Then
            _ErrorMsg = String.Format("Le répertoire {0} n'existe pas", _Config_Directory)
            Return False
        End If

        ' faire la liste des fichiers  du répertoire _Config_Directory 
        'correspondant au pattern FilePattern
        Try
            ' Only the top level is scanned. CurrentFileName keeps the file in progress so the
            ' Catch can name it, and a file whose name gives no number is opened but adds no rows.
            For Each CurrentFileName In My.Computer.FileSystem.GetFiles(_Config_Directory, FileIO.SearchOption.SearchTopLevelOnly, FilePattern)
                f_Charger_1_Fichier(ds, CurrentFileName)
            Next

        Catch ex As Exception
            _ErrorMsg = String.Format("Erreur lors du chargement du fichier {0} : {1} ", CurrentFileName, ex.Message)
            Return False

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Fills one CONFIG_ELNOVIA row and its overlay and custom field rows for the file's number.
    ''' Missing keys fall back to the defaults given in each GetValue call.
    ''' </summary>
    Private Sub f_Charger_1_Fichier(ByRef ds As dsConfigElnovia0, ByVal p_FileName As String)
        Dim Row_Head As dsConfigElnovia0.CONFIG_ELNOVIARow
        Dim Row_Overlay As dsConfigElnovia0.CONFIG_OVERLAYSRow
        Dim Row_CustomField As dsConfigElnovia0.CONFIG_CHAMPSRow

        Dim NumConfig As Integer = 0
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim ListeKeyVal As New Dictionary(Of String, String)
        Dim TypeOverlay As String = ""
        Dim ClasseOverlay As Integer = 0

        _oXmlManager = New claXmlIniManager

        _oXmlManager.Load_ThisPath(p_FileName)

        ' The number comes from the file name, not from the content, so renaming a file moves its
        ' settings to another NUM_CONFIG.
        NumConfig = f_Extraire_Num_Config_FileName(p_FileName)
        ' Zero is the extractor's failure value, so a file numbered 0 is skipped as well.
        If NumConfig = 0 Then
            Exit Sub
        End If


        Row_Head = ds.CONFIG_ELNOVIA.InitNewRow(NumConfig)

        Row_Head.ID_STRING_CONFIG = _oXmlManager.GetValue(SECTION_ENV, KEY_ID_STRING, "")
        Row_Head.VOLUME_HOSTNAME = _oXmlManager.GetValue(SECTION_ENV, KEY_HOSTNAME, "")
        Row_Head.VOLUME_DATABASE_TYPE = _oXmlManager.GetValue(SECTION_ENV, KEY_DATABASE_TYPE, "")
        Row_Head.VOLUME_ID_BASE = _oXmlManager.GetValue(SECTION_ENV, KEY_ID_BASE, "")
        Row_Head.VOLUME_ID_SOCIETE = _oXmlManager.GetValue(SECTION_ENV, KEY_ID_SOCIETE, "")
        Row_Head.VOLUME_ID_SITE = _oXmlManager.GetValue(SECTION_ENV, KEY_ID_SITE, "")
        Row_Head.NOM_ENV = _oXmlManager.GetValue(SECTION_ENV, KEY_NOM_ENV, "")

        Row_Head.ELNOVIA_HOSTNAME = _oXmlManager.GetValue(SECTION_ELNOVIA, KEY_HOSTNAME, "")
        Row_Head.ELNOVIA_PORT = _oXmlManager.GetValue(SECTION_ELNOVIA, KEY_PORT, 0)

        Row_Head.STD_ROOT_DIRECTORY = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_STD_ROOT_DIRECTORY, "")
        Row_Head.MFG_SEARCH = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_MFG_SEARCH, False)
        Row_Head.MFG_ROOT_DIRECTORY = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_MFG_DIRECTORY, "")
        Row_Head.ARD_SEARCH = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_ARD_SEARCH, False)
        Row_Head.ARD_ROOT_DIRECTORY = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_ARD_DIRECTORY, "")
        ' REVISION_SEARCH is the only setting with a non-empty text default, without_letter;
        ' IMAGE_WITHOUT_DIM falls back to the text False rather than a Boolean.
        Row_Head.REVISION_SEARCH = _oXmlManager.GetValue(SECTION_DESIGNS, KEY_REVISION_SEARCH, "without_letter")

        Row_Head.XMLDATA_DIRECTORY = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_XMLDATA_DIRECTORY, "")
        Row_Head.IMAGE_DIRECTORY = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_IMAGE_DIRECTORY, "")
        Row_Head.IMAGE_WITHOUT_DIM = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_IMAGE_WITHOUT_DIM, "False")
        Row_Head.VRML_DIRECTORY = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_VRML_DIRECTORY, "")
        Row_Head.VOLUEDIT_IMAGE = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_IMAGE, "")
        Row_Head.VOLUEDIT_DIRECTORY = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_DIRECTORY, "")
        Row_Head.VOLUEDIT_WIDTH = _oXmlManager.GetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_WIDTH, "")

        ' These copy the count values as written in the file; the actual overlays and fields are
        ' read by index below.
        Row_Head.OVERLAYS = _oXmlManager.GetValue(SECTION_OVERLAYS, KEY_OVERLAYS, "")
        Row_Head.CUSTOM_FIELDS = _oXmlManager.GetValue(SECTION_CUSTOM_FIELDS, KEY_CUSTOM_FIELDS, "")

        ds.CONFIG_ELNOVIA.AddCONFIG_ELNOVIARow(Row_Head)

        ' Partie Overlays
        i = 0
        ' Indexes are read from 0 upward, and the scan stops at the first index that returns no
        ' pairs, so a gap in the numbering hides every later entry. Save_Fichier writes contiguous
        ' indexes from 0, which this loop depends on.
        Do
            ListeKeyVal = _oXmlManager.GetData(SECTION_OVERLAYS, i)
            If ListeKeyVal.Count > 0 Then
                ' On a miss TryGetValue hands back Nothing; these branches turn that into an empty
                ' type and class 0 for the row key.
                If ListeKeyVal.TryGetValue(DATA_OVERLAY_TYPE, TypeOverlay) = False Then
                    TypeOverlay = ""
                End If
                ' ClasseOverlay is an Integer passed to a String parameter, so VB converts the
                ' stored text on the way back, for example 3 from "3". Text that is not a number
                ' raises an error that makes Load return False.
                If ListeKeyVal.TryGetValue(DATA_OVERLAY_CLASSE, ClasseOverlay) = False Then
                    ClasseOverlay = 0
                End If


                ' Type and class are read before the row exists because InitNewRow takes them
                ' together with the number.
                Row_Overlay = ds.CONFIG_OVERLAYS.InitNewRow(NumConfig, TypeOverlay, ClasseOverlay)

                With Row_Overlay
                    .NUM_CONFIG = NumConfig
                    .TYPE_OVERLAY = TypeOverlay
                    .CLASSE_OVERLAY = ClasseOverlay
                    ' Passing the row property ByRef makes VB copy the found name back into the
                    ' column.
                    If ListeKeyVal.TryGetValue(DATA_OVERLAY_NAME, .NAME_OVERLAY) = False Then
                        .NAME_OVERLAY = ""
                    End If
                End With
                ds.CONFIG_OVERLAYS.AddCONFIG_OVERLAYSRow(Row_Overlay)
            End If

            i += 1
        Loop Until ListeKeyVal.Count = 0

        ' Partie custom Fields

        i = 0
        Do
            ListeKeyVal = _oXmlManager.GetData(SECTION_CUSTOM_FIELDS, i)
            If ListeKeyVal.Count > 0 Then
                ' The order number comes from the entry itself, not from its index i; an entry
                ' without one gets 0.
                If ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_ORDER, j) = False Then
                    j = 0
                End If

                Row_CustomField = ds.CONFIG_CHAMPS.InitNewRow(NumConfig, j)

                With Row_CustomField
                    .NUM_CONFIG = NumConfig
                    .NUM_ORDER = j

                    If ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_NAME, .NOM_CHAMP) = False Then
                        .NOM_CHAMP = ""
                    End If
                    ' OrElse runs TryGetValue only when the key exists, where it succeeds and
                    ' copies the stored text into FOR_LAYOUT as a Boolean; an absent key leaves
                    ' the field enabled with True. The FOR_DESIGN check below follows the same
                    ' rule.
                    If Not ListeKeyVal.ContainsKey(DATA_CUSTOM_FIELD_LAYOUT) OrElse ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_LAYOUT, .FOR_LAYOUT) = False Then
                        .FOR_LAYOUT = True
                    End If
                    If Not ListeKeyVal.ContainsKey(DATA_CUSTOM_FIELD_DESIGN) OrElse ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_DESIGN, .FOR_DESIGN) = False Then
                        .FOR_DESIGN = True
                    End If
                    ' ID_ELNOVIA falls back to 0 and the two text columns below fall back to empty
                    ' when their keys are absent.
                    If ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_ID, .ID_ELNOVIA) = False Then
                        .ID_ELNOVIA = 0
                    End If
                    If ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_CODE, .CODE_ELNOVIA) = False Then
                        .CODE_ELNOVIA = ""
                    End If
                    If ListeKeyVal.TryGetValue(DATA_CUSTOM_FIELD_VOLUME, .ZONE_VOLUME) = False Then
                        .ZONE_VOLUME = ""
                    End If
                End With
                ds.CONFIG_CHAMPS.AddCONFIG_CHAMPSRow(Row_CustomField)
            End If

            i += 1
        Loop Until ListeKeyVal.Count = 0

    End Sub


    ''' <summary>
    ''' Checks the exact path Save_Fichier would write for this number, so a caller can test it
    ''' before saving.
    ''' </summary>
    Public Function Verifier_Possibilite_Ecriture_Fichier(ByVal p_Num_Config As Short) As Boolean
        Return FileTools.CanWrite(_Config_Directory & "\" & PREFIXE_FICHIER & "." & p_Num_Config.ToString & ".xml")
    End Function

    Public Sub Save_Fichier(ByVal p_Row As dsConfigElnovia0.CONFIG_ELNOVIARow, _
                            ByVal p_ListeOverlays As DataView, ByVal p_ListeChamps As DataView)

        ' The name comes from NUM_CONFIG, so NUM_CONFIG 5 targets elnovia.config.env.5.xml in the
        ' folder.
        Dim NomFichier As String = _Config_Directory & "\" & PREFIXE_FICHIER & "." & p_Row.NUM_CONFIG.ToString & ".xml"

        Dim i As Integer = 0
        Dim Hash As New Dictionary(Of String, String)

        Dim Row_Overlay As dsConfigElnovia0.CONFIG_OVERLAYSRow
        Dim Row_CustomField As dsConfigElnovia0.CONFIG_CHAMPSRow

        _oXmlManager = New claXmlIniManager

        ' The file's content is loaded first and only the two list sections are cleared, so the
        ' other sections are updated key by key rather than rebuilt.
        _oXmlManager.Load_ThisPath(NomFichier)

        ' Clearing the list sections means entries removed from the views, or left at higher
        ' indexes, do not survive the save. It also removes the count keys, which are written
        ' again below.
        _oXmlManager.DeleteSection(SECTION_OVERLAYS)
        _oXmlManager.DeleteSection(SECTION_CUSTOM_FIELDS)  ' on supprime les anciens Overlays et Champs Perso


        With p_Row

            _oXmlManager.SetValue(SECTION_ENV, KEY_ID_STRING, .ID_STRING_CONFIG)
            _oXmlManager.SetValue(SECTION_ENV, KEY_HOSTNAME, .VOLUME_HOSTNAME)
            _oXmlManager.SetValue(SECTION_ENV, KEY_DATABASE_TYPE, .VOLUME_DATABASE_TYPE)
            _oXmlManager.SetValue(SECTION_ENV, KEY_ID_BASE, .VOLUME_ID_BASE)
            _oXmlManager.SetValue(SECTION_ENV, KEY_ID_SOCIETE, .VOLUME_ID_SOCIETE)
            _oXmlManager.SetValue(SECTION_ENV, KEY_ID_SITE, .VOLUME_ID_SITE)
            _oXmlManager.SetValue(SECTION_ENV, KEY_NOM_ENV, .NOM_ENV)

            _oXmlManager.SetValue(SECTION_ELNOVIA, KEY_HOSTNAME, .ELNOVIA_HOSTNAME)
            _oXmlManager.SetValue(SECTION_ELNOVIA, KEY_PORT, .ELNOVIA_PORT)

            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_STD_ROOT_DIRECTORY, .STD_ROOT_DIRECTORY)
            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_MFG_SEARCH, .MFG_SEARCH)
            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_MFG_DIRECTORY, .MFG_ROOT_DIRECTORY)
            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_ARD_SEARCH, .ARD_SEARCH)
            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_ARD_DIRECTORY, .ARD_ROOT_DIRECTORY)
            _oXmlManager.SetValue(SECTION_DESIGNS, KEY_REVISION_SEARCH, .REVISION_SEARCH)

            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_XMLDATA_DIRECTORY, .XMLDATA_DIRECTORY)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_IMAGE_DIRECTORY, .IMAGE_DIRECTORY)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_IMAGE_WITHOUT_DIM, .IMAGE_WITHOUT_DIM)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_VRML_DIRECTORY, .VRML_DIRECTORY)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_IMAGE, .VOLUEDIT_IMAGE)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_DIRECTORY, .VOLUEDIT_DIRECTORY)
            _oXmlManager.SetValue(SECTION_EXCHANGE, KEY_VOLUEDIT_WIDTH, .VOLUEDIT_WIDTH)

            ' The counts come from the header row's columns, not from the Count of the views.
            _oXmlManager.SetValue(SECTION_OVERLAYS, KEY_OVERLAYS, .OVERLAYS)
            _oXmlManager.SetValue(SECTION_CUSTOM_FIELDS, KEY_CUSTOM_FIELDS, .CUSTOM_FIELDS)

        End With

        ' Entries are written at indexes 0 to Count - 1 in the view's current order, which gives
        ' the gap-free numbering the load loop needs. The view's sort decides which index each
        ' overlay gets.
        For i = 0 To p_ListeOverlays.Count - 1
            Row_Overlay = p_ListeOverlays.Item(i).Row

            ' One dictionary is reused, so it is cleared before each entry; VB turns the integer
            ' class and the Boolean flags into text when they are added.
            Hash.Clear()
            Hash.Add(DATA_OVERLAY_TYPE, Row_Overlay.TYPE_OVERLAY)
            Hash.Add(DATA_OVERLAY_CLASSE, Row_Overlay.CLASSE_OVERLAY)
            Hash.Add(DATA_OVERLAY_NAME, Row_Overlay.NAME_OVERLAY)
            _oXmlManager.SetData(SECTION_OVERLAYS, i, Hash)

        Next

        For i = 0 To p_ListeChamps.Count - 1
            Row_CustomField = p_ListeChamps.Item(i).Row

            Hash.Clear()

            Hash.Add(DATA_CUSTOM_FIELD_NAME, Row_CustomField.NOM_CHAMP)
            Hash.Add(DATA_CUSTOM_FIELD_LAYOUT, Row_CustomField.FOR_LAYOUT)
            Hash.Add(DATA_CUSTOM_FIELD_DESIGN, Row_CustomField.FOR_DESIGN)
            Hash.Add(DATA_CUSTOM_FIELD_ID, Row_CustomField.ID_ELNOVIA)
            Hash.Add(DATA_CUSTOM_FIELD_CODE, Row_CustomField.CODE_ELNOVIA)
            Hash.Add(DATA_CUSTOM_FIELD_VOLUME, Row_CustomField.ZONE_VOLUME)
            ' NUM_ORDER is stored inside the entry, so loading restores it even when the index
            ' order differs.
            Hash.Add(DATA_CUSTOM_FIELD_ORDER, Row_CustomField.NUM_ORDER)

            _oXmlManager.SetData(SECTION_CUSTOM_FIELDS, i, Hash)

        Next

        _oXmlManager.Save()

    End Sub

    ''' <summary>
    ''' An error is ignored only when the file is not there afterwards, such as a missing file.
    ''' Any other error is raised to the caller.
    ''' </summary>
    Public Sub Delete_Fichier(ByVal p_Row As dsConfigElnovia0.CONFIG_ELNOVIARow)

        ' Built the same way as in Save_Fichier, so a row deletes the file its number was saved
        ' under.
        Dim NomFichier As String = _Config_Directory & "\" & PREFIXE_FICHIER & "." & p_Row.NUM_CONFIG.ToString & ".xml"

        Try
            My.Computer.FileSystem.DeleteFile(NomFichier)
        Catch When Not My.Computer.FileSystem.FileExists(NomFichier)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the number between the last dot before ".xml" and ".xml". For example,
    ''' "elnovia.config.env.12.xml" gives 12. Returns 0 when there is no ".xml" or no dot before it.
    ''' </summary>
    Private Function f_Extraire_Num_Config_FileName(ByVal p_FileName As String) As Integer
        Dim FirstPosPoint As Integer = 0
        Dim LastPosPoint As Integer = 0

        ' IndexOf finds the first .xml in the full path, and LastIndexOf then searches backward
        ' from just before it for the dot that opens the number.
        FirstPosPoint = p_FileName.IndexOf(".xml")
        If FirstPosPoint = -1 Then Return 0

        LastPosPoint = p_FileName.LastIndexOf(".", FirstPosPoint - 1)
        If LastPosPoint = -1 Then Return 0

        ' Val reads leading digits and stops at the first other character, so a part such as 7b
        ' gives 7 and a non-numeric part gives 0, which the caller skips. For
        ' C:\cfg\elnovia.config.env.3.xml, the two dots bracket the 3.
        Return CInt(Val(p_FileName.Substring(LastPosPoint + 1, FirstPosPoint - LastPosPoint - 1)))

    End Function


End Class
