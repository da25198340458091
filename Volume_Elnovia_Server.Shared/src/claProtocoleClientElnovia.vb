''' <summary>
''' Builds client request strings for an Elnovia protocol exchange and checks the server's replies
''' against them. Format_Demande_Client splits a type string into protocol, software and request
''' codes. It then builds a header with a random four-character tirage and, for a connection
''' request, appends GUID, version, workstation and user and encrypts the body. The clear request
''' and the encryption flag are kept in fields, so Gestion_Reponse_Serveur must follow
''' Format_Demande_Client for the same exchange: it decrypts the reply when needed and checks that
''' it echoes the request header. Every failure, built locally or sent by the server, is a string
''' starting with "ERROR_" followed by a numeric code.
''' </summary>
Public Class claProtocoleClientElnovia

	Public Const VERSION_VAS_UTF8 As String = "2.0.5"

	Private _Id_GUID As String = ""
	Private _VL1 As Short = 0
	Private _VL2 As Short = 0
	Private _VL3 As Short = 0
	Private _Id_Poste As String = ""
	Private _Id_User As String = ""
	''' <summary>
	''' True only while the current request is a connection request ("001"); it decides both whether
	''' the request body is encrypted and whether the reply is decrypted.
	''' </summary>
	Private _Cryptage As Boolean = False
	Private _Code_Protocole As String = ""
	Private _Code_Logiciel As String = ""
	Private _Code_Demande As String = ""
	''' <summary>
	''' Request as built before encryption; its first 11 characters are what the reply header must
	''' echo, and its characters 2 to 5 feed both keys. It stays empty when building failed.
	''' </summary>
	Private _Demande_Client_Clair As String = ""
	''' <summary>
	''' Prefix of every error string; its length (6) is the offset of the error code in both
	''' requests and replies.
	''' </summary>
	Private _Erreur As String = "ERROR_"
	Private _Codepage_Protocole As String = String.Empty

	Private _oLocal As CalreVo.Kernel.ClaLocalisation
	Private _IdRes As Integer

#Region "Constructeur"

	''' <summary>
	''' The localisation object and resource id are passed to every GetText call that builds a user
	''' message.
	''' </summary>
	Public Sub New(ByVal p_Local As CalreVo.Kernel.ClaLocalisation, ByVal p_IdRes As Integer)
		_oLocal = p_Local
		_IdRes = p_IdRes
	End Sub

#End Region

#Region "Propriétés"

	Public Property Id_GUID() As String
		Get
			Return _Id_GUID
		End Get
		Set(ByVal value As String)
			_Id_GUID = value
		End Set
	End Property

	Public Property VL1() As Short
		Get
			Return _VL1
		End Get
		Set(ByVal value As Short)
			_VL1 = value
		End Set
	End Property

	Public Property VL2() As Short
		Get
			Return _VL2
		End Get
		Set(ByVal value As Short)
			_VL2 = value
		End Set
	End Property

	Public Property VL3() As Short
		Get
			Return _VL3
		End Get
		Set(ByVal value As Short)
			_VL3 = value
		End Set
	End Property

	Public Property Id_Poste() As String
		Get
			Return _Id_Poste
		End Get
		Set(ByVal value As String)
			_Id_Poste = value
		End Set
	End Property

	Public Property Id_User() As String
		Get
			Return _Id_User
		End Get
		Set(ByVal value As String)
			_Id_User = value
		End Set
	End Property

	Public Property Codepage_Protocole() As String
		Get
			Return _Codepage_Protocole
		End Get
		Set(ByVal value As String)
			_Codepage_Protocole = value
		End Set
	End Property


#End Region

#Region "Méthodes Publiques"

	'**************************************************************************************************
	'* Méthode : GestionVersion_Au_Demarrage
	'* Description : Code page du protocole selon la version du client : ce client est de la version
	'*               VERSION_VAS_UTF8, à partir de laquelle le protocole passe en UTF8
	'**************************************************************************************************
	Public Sub GestionVersion_Au_Demarrage()
		' Only stored here; the shown code reads it back solely through Codepage_Protocole.
		_Codepage_Protocole = "UTF8"
	End Sub

	'**************************************************************************************************
	'* Méthode : Gestion_Erreur_Demande_Client	
	'* Description : Controle si la demande du Client est en erreur et renvoi le message correspondant
	'* Paramètres obligatoires : p_Demande_Client , retour du msg d'erreur associé
	'* Retour : Msg_Erreur
	'**************************************************************************************************
	Public Function Gestion_Erreur_Demande_Client(ByVal p_Demande_Client As String, _
																								ByRef p_Msg_Erreur As String) As Boolean
		p_Msg_Erreur = ""
		' Returns True when the string is an error; "ERROR_713" gives code "713", Mid taking the
		' three characters after the prefix.
		If p_Demande_Client.StartsWith(_Erreur) Then
			p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0100", "Veuillez contacter votre administrateur - Erreur Protocole %1", Mid(p_Demande_Client, _Erreur.Length + 1, 3))
			Return True
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Returns True when the reply must be treated as an error and False otherwise; on success the
	''' reply is replaced by its payload. A restarted-server reply (610) returns False with
	''' p_reConnexion set, and an incompatible client (608) returns True with p_SaisirLicence set,
	''' so callers must check the flags as well as the result.
	''' </summary>
	Public Overloads Function Gestion_Reponse_Serveur(ByRef p_Reponse_Serveur As String,
																								ByRef p_Msg_Erreur As String,
																							 	ByRef p_reConnexion As Boolean,
																								ByRef p_SaisirLicence As Boolean) As Boolean

		p_Msg_Erreur = ""
		p_reConnexion = False
		p_SaisirLicence = False

		If p_Reponse_Serveur.StartsWith(_Erreur) Then
			Return f_Gestion_Erreur_Reponse_Serveur(p_Reponse_Serveur, p_Msg_Erreur, p_reConnexion, p_SaisirLicence)
		Else
			Return f_Controle_Reponse_Serveur(p_Reponse_Serveur, p_Msg_Erreur)
		End If

	End Function

#End Region

#Region "methodes privées"

	'**************************************************************************************************
	'*  Formatage du message d'erreur en fonction du code erreur
	'**************************************************************************************************
	Private Function f_Gestion_Erreur_Reponse_Serveur(ByVal p_Reponse_Serveur As String,
																								ByRef p_Msg_Erreur As String,
																							 	ByRef p_reConnexion As Boolean,
																								ByRef p_SaisirLicence As Boolean) As Boolean

		Dim bolErr = False
		Dim strErr As String = ""

		' Three-digit codes are tried first; "ERROR_610" gives "610".
		strErr = p_Reponse_Serveur.Substring(_Erreur.Length, 3)
		Select Case strErr
			' Version mismatch: besides the message, p_SaisirLicence is set for the caller.
			Case "608"
				p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Votre version de poste client n'est pas compatible avec le serveur installé")
				p_Msg_Erreur &= vbNewLine & _oLocal.GetText(_IdRes, "_#0000", "Veuillez contacter votre administrateur pour la mettre à jour - (Erreur %1)", strErr)
				p_SaisirLicence = True
				bolErr = True
			' Not treated as a failure; the caller is told through p_reConnexion to reconnect.
			Case "610"
				p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Le serveur a été redémarré, Le logiciel va tenter de se reconnecter - (Erreur %1)", strErr)
				p_reConnexion = True
				bolErr = False
			Case "611", "612"
				p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Serveur fermé, veuillez contacter votre administrateur - (Erreur %1)", strErr)
				bolErr = True
			Case Else
				' With no three-digit match, four characters are read instead: "ERROR_1006" first
				' gives "100", then "1006". Mid does not throw if fewer characters remain.
				strErr = Mid(p_Reponse_Serveur, _Erreur.Length + 1, 4)
				Select Case strErr
					Case "1006"
						p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "L'étude Elnovia n'a pas pu être trouvée dans le répertoire paramétré (Erreur %1)", strErr)
						bolErr = True
					Case Else
						p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Veuillez contacter votre administrateur - Erreur Protocole %1", strErr)
						bolErr = True
				End Select
		End Select

		Return bolErr

	End Function

	'**************************************************************************************************
	'*  Controle la structure et l'état de la réponse du serveur
	'**************************************************************************************************
	Private Function f_Controle_Reponse_Serveur(ByRef p_Reponse_Serveur As String,
																							ByRef p_Msg_Erreur As String) As Boolean

		Dim strVer As String
		Dim strCtrl As String

		' A decryption failure has already filled the message and set the reply to "ERROR_715".
		If f_Decryptage_Reponse(p_Reponse_Serveur, p_Msg_Erreur) = False Then
			Return True
		End If

		' 13 is the length of the echoed header: 11 request characters plus "OK".
		If p_Reponse_Serveur.Length < 13 Then
			p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Veuillez contacter votre administrateur - Erreur Protocole %1", "716 : " & p_Reponse_Serveur)
			Return True
		End If

		' The first 11 characters are "03", the four tirage characters, the software code and the
		' request code; for a clear "002" request whose tirage was "XK7P", the stored request
		' starts "030K7P03002", so the reply must start "030K7P03002OK". Format_Demande_Client
		' must have built a request first, or this string is too short.
		strVer = _Demande_Client_Clair.Substring(0, 11) & "OK"
		strCtrl = p_Reponse_Serveur.Substring(0, 13)
		If strVer <> strCtrl Then
			p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Veuillez contacter votre administrateur - Erreur Protocole %1", "717 (" & strCtrl & "-" & strVer & ")")
			Return True
		Else
			' Removes the header so the caller gets only the payload, empty when the reply is just
			' the header.
			If p_Reponse_Serveur.Length > 13 Then
				p_Reponse_Serveur = p_Reponse_Serveur.Substring(13)
			Else
				p_Reponse_Serveur = ""
			End If
			Return False
		End If

	End Function

	'**************************************************************************************************
	'*  Formatage de la demande client
	'**************************************************************************************************
	Public Function Format_Demande_Client(ByVal p_type_demande As String) As String

		Dim strType_Demande As String
		Dim strDemande_Client As String = ""

		' State from the previous request is cleared so a failed build leaves no stale header or
		' encryption flag for the reply check.
		_Code_Protocole = ""
		_Code_Logiciel = ""
		_Code_Demande = ""
		_Demande_Client_Clair = ""
		_Cryptage = False

		' The type string is protocol code (2), software code (2) and request code (3), e.g.
		' "0303001" for a connection; fewer than 3 characters gives "ERROR_713".
		If p_type_demande.Length < 3 Then
			strDemande_Client = _Erreur & "713"
			Return strDemande_Client
		End If

		_Code_Protocole = p_type_demande.Substring(0, 2)
		strType_Demande = p_type_demande.Substring(2)

		Select Case _Code_Protocole
			Case "03"
				f_protocole_03(strType_Demande, strDemande_Client)
			Case Else
				strDemande_Client = _Erreur & "701"
		End Select

		Return strDemande_Client

	End Function

	Private Sub f_protocole_03(ByVal p_type_demande As String,
															ByRef p_Demande_Client As String)

		'entete specifique
		If p_type_demande.Length < 3 Then
			p_Demande_Client = _Erreur & "713"
			Exit Sub
		End If

		'demande specifique
		_Code_Logiciel = p_type_demande.Substring(0, 2)
		p_type_demande = p_type_demande.Substring(2)

		' The header starts with the protocol code and four random characters drawn from 1-9 and
		' A-Z.
		p_Demande_Client = "03" & Get_Tirage_Base35(4)

		Select Case _Code_Logiciel
			Case "03"
				f_logiciel_Volume_Elnovia_Server(p_type_demande, p_Demande_Client)
			Case Else
				p_Demande_Client = _Erreur & "702"
		End Select

		' Runs even when building failed; error strings pass through unchanged.
		f_Cryptage_Demande(p_Demande_Client)

	End Sub

	Private Sub f_logiciel_Volume_Elnovia_Server(ByVal p_type_demande As String,
																							ByRef p_Demande_Client As String)

		' The software code follows the tirage, at positions 6 and 7.
		p_Demande_Client &= "03"

		'Recup du code demande
		_Code_Demande = p_type_demande.Substring(0, 3)

		'en fonction du code demande
		Select Case _Code_Demande
			' For requests other than 001, the remaining type string, which begins with the
			' request code itself, is appended as is.
			Case "000"
				p_Demande_Client &= p_type_demande
			Case "001"
				f_demande_Connexion(p_Demande_Client)
				' Set after building so f_Cryptage_Demande encrypts the request and the reply is
				' later decrypted.
				_Cryptage = True
			Case "002"
				p_Demande_Client &= p_type_demande
			Case "004"
				p_Demande_Client &= p_type_demande
			Case "005"
				p_Demande_Client &= p_type_demande
			Case "006"
				p_Demande_Client &= p_type_demande
			Case "007"
				p_Demande_Client &= p_type_demande
			Case "020"
				p_Demande_Client &= p_type_demande
			Case Else
				p_Demande_Client = _Erreur & "703"
		End Select

	End Sub
	
	Private Function f_Format_Version() As String
		' Two, two and three digits: VL1=2, VL2=0, VL3=5 gives "0200005".
		Return Format(_VL1, "00") & Format(_VL2, "00") & Format(_VL3, "000")
	End Function

	''' <summary>
	''' Appends "001", the 36-character GUID, the 7-digit version, then workstation and user, each
	''' prefixed by a two-digit length; a missing field replaces the whole request with its error
	''' code, checked in the order 704, 705, 707, 706.
	''' </summary>
	Private Sub f_demande_Connexion(ByRef p_Demande_Client As String)

		p_Demande_Client &= "001"

		If _Id_GUID.Length <> 36 Then
			p_Demande_Client = _Erreur & "704"
			Exit Sub
		End If

		p_Demande_Client &= _Id_GUID

		If _VL1 <= 0 Then
			p_Demande_Client = _Erreur & "705"
			Exit Sub
		End If
		
		p_Demande_Client &= f_Format_Version()
		
		If _Id_Poste.Length <= 0 Then
			p_Demande_Client = _Erreur & "707"
			Exit Sub
		End If

		' A workstation "PC12" is appended as "04PC12".
		p_Demande_Client &= Format(_Id_Poste.Length, "00") & _Id_Poste
		
		If _Id_User.Length <= 0 Then
			p_Demande_Client = _Erreur & "706"
			Exit Sub
		End If

		p_Demande_Client &= Format(_Id_User.Length, "00") & _Id_User
		Exit Sub

	End Sub

	Private Sub f_Cryptage_Demande(ByRef p_Demande_Client As String)

		If p_Demande_Client.StartsWith(_Erreur) Then Exit Sub

		If _Cryptage = False Then
			' Clear requests carry "0" at index 2, overwriting the first tirage character; since
			' the tirage never yields "0", this sets them apart from encrypted ones.
			p_Demande_Client = p_Demande_Client.Substring(0, 2) & "0" & p_Demande_Client.Substring(3)
			_Demande_Client_Clair = p_Demande_Client
		Else
			_Demande_Client_Clair = p_Demande_Client
			' The first six characters (protocol and tirage) stay in clear so the key, tirage plus
			' a fixed suffix, can be rebuilt on the other side; everything from index 6 is
			' encrypted.
			Dim strClef As String = p_Demande_Client.Substring(2, 4) & "EGKJ"
			Dim oClaCrypt As New CalreVo.Kernel.ClaCryptographie(CalreVo.Kernel.eDomaineCrypto.CRYPTO_VAS, strClef)
			If oClaCrypt.EncrypteChaine(p_Demande_Client.Substring(6)) Then
				p_Demande_Client = p_Demande_Client.Substring(0, 6) & oClaCrypt.ChaineEncryptee
			Else
				p_Demande_Client = _Erreur & "714"
			End If
		End If

	End Sub

	Private Function f_Decryptage_Reponse(ByRef p_Reponse_Serveur As String,
																				ByRef p_Msg_Erreur As String) As Boolean

		Dim strClef As String
		Dim oClaCrypt As CalreVo.Kernel.ClaCryptographie

		If _Cryptage = False Then
			Return True
		Else
			' The reply key differs from the request key: the tirage from the stored clear request
			' plus the first four GUID characters. Only the two leading characters of the reply
			' are in clear.
			strClef = _Demande_Client_Clair.Substring(2, 4) & _Id_GUID.Substring(0, 4)
			oClaCrypt = New CalreVo.Kernel.ClaCryptographie(CalreVo.Kernel.eDomaineCrypto.CRYPTO_VAS, strClef)
			If oClaCrypt.DecrypteChaine(p_Reponse_Serveur.Substring(2)) Then
				p_Reponse_Serveur = p_Reponse_Serveur.Substring(0, 2) & oClaCrypt.ChaineDecryptee
				Return True
			Else
				p_Msg_Erreur = _oLocal.GetText(_IdRes, "_#0000", "Veuillez contacter votre administrateur - Erreur Protocole %1", "715 : " & p_Reponse_Serveur)
				' The reply is replaced by an error string so it cannot be taken for data.
				p_Reponse_Serveur = _Erreur & "715"
				Return False
			End If
		End If

	End Function

	''' <summary>
	''' Returns p_longueur characters drawn from the 35 symbols 1-9 and A-Z; "0" never appears.
	''' </summary>
	Public Shared Function Get_Tirage_Base35(ByVal p_longueur As Short) As String

		Dim indice As Short
		Dim i As Short
		Dim strChaine As String = ""

		' Reseeds the generator from the system timer on each call.
		Randomize()
		For i = 1 To p_longueur
			' Rnd returns a value in [0,1), so indice ranges from 0 to 34.
			indice = Int(Rnd() * 35)
			If indice < 9 Then
				indice = indice + 49 '1 à 9 => 1=49 ... 9=57
			Else
				' Values 9 to 34 map to codes 65 to 90, the uppercase letters A to Z.
				indice = indice + 56 'a à z => 9 = 65 'a et 25 = 90 'z
			End If
			strChaine = strChaine & Chr(indice)
		Next

		Return strChaine

	End Function

#End Region

End Class
