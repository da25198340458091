' Prepares the application from a claBag and handles unhandled thread exceptions.
' Initialiser_Application must run first. It stores the bag, scans the command line, refuses to
' start when the assembly name differs from claGlobalInfo.NOM_PRODUIT, and builds the shared
' product version. OnApplicationError shows the kernel error form, and it ends the process when
' the user chooses Abort or when showing the form fails.
Imports System.Threading

Public Class claWinMain

    Private _oBag As claBag
    Private _oGlobalSettings As claGlobalSettings
    Private _oLocal As CalreVo.Kernel.ClaLocalisation
    ''' <summary>
    ''' f_Lire_ArgumentLigneCommande resets this to False before scanning, so the True default only
    ''' holds until initialisation runs.
    ''' </summary>
    Private _Argument_Background As Boolean = True


    Public Function Initialiser_Application(ByVal p_Bag As claBag) As Boolean

        'Tous les objets doivent être passés dans ce Bag
        _oBag = p_Bag
        _oLocal = _oBag.Local
        _oGlobalSettings = _oBag.GlobalSettings

        f_Lire_ArgumentLigneCommande()

        ' _oBag must already be set because the check reads localised text from it. When the check
        ' fails, the version is never built.
        If f_verifie_nom_application() = False Then
            Return False
        End If

        Claglobalinfo.Version_Produit = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." _
        & My.Resources.Revision & "." _
        & My.Application.Info.Version.Build

        Return True

    End Function

    'Gestion des erreurs de l'application
    Sub OnApplicationError(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)

        Dim oForm As CalreVo.Kernel.frmErreur
        Dim bTerminaison As Boolean = False

        Try
            oForm = New CalreVo.Kernel.frmErreur

            oForm.AppName = claGlobalInfo.NOM_PRODUIT_ETENDU
            oForm.Organisation = ""
            oForm.SmtpServer = ""
            oForm.AdminName = ""
            oForm.AdminEmail = ""
            oForm.UserName = ""
            oForm.UserEmail = ""

            oForm.Formulaire_Configurer(e.Exception)

            If oForm.ShowDialog() = DialogResult.Abort Then
                bTerminaison = True
            End If

        Catch ex As Exception
            ' The inner Finally sets termination even if the fallback message box itself throws.
            Try
                MessageBox.Show("Application Fatal error : " & e.Exception.ToString, "Fatal error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                bTerminaison = True
            End Try
        Finally
            ' End stops the process at once, without returning to the message loop.
            If bTerminaison = True Then
                End
            End If
        End Try

    End Sub

    Private Function f_verifie_nom_application() As Boolean

        If My.Application.Info.AssemblyName <> claGlobalInfo.NOM_PRODUIT Then 'Test à désactiver ou modifier en cours de développement
            MsgBox(_oBag.Local.GetText(Asy.IdRes, "_#0000", "Vous avez renommé l'application !") & vbCrLf & _oBag.Local.GetText(Asy.IdRes, "_#0000", "Veuillez rétablir le nom de %1 avant de l'exécuter.", claGlobalInfo.NOM_PRODUIT), MsgBoxStyle.Critical, claGlobalInfo.NOM_PRODUIT)
            Return False
        End If

        Return True

    End Function

    Private Sub f_Lire_ArgumentLigneCommande()

        'Lancement par cycle de service
        'La commande est exécutée avec l'argument /background
        _Argument_Background = False
        For Each Argument As String In My.Application.CommandLineArgs
            ' The match is case-insensitive and only checks the prefix, so "/BACKGROUND" and
            ' "/backgroundX" both set the flag. "/minimize" has the same effect.
            If Argument.ToLower.StartsWith("/background") Then
                _Argument_Background = True
            ElseIf Argument.ToLower.StartsWith("/minimize") Then
                _Argument_Background = True
            End If
        Next

    End Sub

    Public ReadOnly Property Argument_Background()
        Get
            Return _Argument_Background
        End Get
    End Property

End Class
