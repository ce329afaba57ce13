Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Compression

Public Class InstallerModele
    ''' <summary>
    ''' Télécharge un fichier
    ''' </summary>
    ''' <param name="adresse">URL du fichier à télécharger</param>
    ''' <param name="depot">Lieu du téléchargement</param>
    ''' <returns>Renvoie True si tout s'est bien passé, False sinon</returns>
    Private Function downLoad(ByVal adresse As String, ByVal depot As String) As Boolean
        Try
            My.Computer.Network.DownloadFile(adresse, depot)
        Catch e As Exception
            MsgBox("Une erreur est survenue lors du téléchargement" + vbCrLf + e.Message)
            If My.Computer.FileSystem.FileExists(depot) Then
                My.Computer.FileSystem.DeleteFile(depot)
            End If
            Return False
        End Try
        Return True
    End Function

    Private Sub Aide1_Click(sender As Object, e As EventArgs) Handles Aide1.Click
        DialogAide1.ShowDialog()
    End Sub

    Private Sub Aide2_Click(sender As Object, e As EventArgs) Handles Aide2.Click
        DialogAide2.ShowDialog()
    End Sub

    Private Sub Aide3_Click(sender As Object, e As EventArgs) Handles Aide3.Click
        DialogAide3.ShowDialog()
    End Sub

    Private Sub Aide4_Click(sender As Object, e As EventArgs) Handles Aide4.Click
        DialogAide4.ShowDialog()
    End Sub

    Private Sub Fermer_Click(sender As Object, e As EventArgs) Handles Fermer.Click
        Application.Exit()
    End Sub

    Private Sub Installer_Click(sender As Object, e As EventArgs) Handles Installer.Click

        'Variables de Chemin
        Dim adresseORG As String 'Addresse du fichier d'origine
        Dim adresseDEST As String 'Addresse du fichier sur la machine

        'Déclaration selon les noms effectifs des archives sur le serveur Web
        'avec les noms effectifs pour les templates après décompression
        '2007
        Dim Nom_Modele_Adaptateur_2007 As String = "ModeleAdaptateur2007"
        Dim Modele_Adaptateur_2007 As String = "Adaptateur2007.dotm"
        '2010
        Dim Nom_Modele_Adaptateur_2010 As String = "ModeleAdaptateur2010"
        Dim Modele_Adaptateur_2010 As String = "Adaptateur2010.dotm"
        '2013
        Dim Nom_Modele_Adaptateur_2013 As String = "ModeleAdaptateur2013"
        Dim Modele_Adaptateur_2013 As String = "Adaptateur2013.dotm"

        'avec les noms effectifs pour les templates après décompression
        '2007
        Dim Nom_Modele_Enfant_Primaire_2007 As String = "ModeleEnfantPrimaire2007"
        Dim Modele_Enfant_Primaire_2007 As String = "EnfantPrimaire2007.dotm"
        '2010
        Dim Nom_Modele_Enfant_Primaire_2010 As String = "ModeleEnfantPrimaire2010"
        Dim Modele_Enfant_Primaire_2010 As String = "EnfantPrimaire2010.dotm"
        '2013
        Dim Nom_Modele_Enfant_Primaire_2013 As String = "ModeleEnfantPrimaire2013"
        Dim Modele_Enfant_Primaire_2013 As String = "EnfantPrimaire2013.dotm"
        '2010 SV
        Dim Nom_Modele_Enfant_Primaire_2010_SV As String = "ModeleEnfantPrimaire2010SV"
        Dim Modele_Enfant_Primaire_2010_SV As String = "EnfantPrimaire2010SV.dotm"
        '2013 SV
        Dim Nom_Modele_Enfant_Primaire_2013_SV As String = "ModeleEnfantPrimaire2013SV"
        Dim Modele_Enfant_Primaire_2013_SV As String = "EnfantPrimaire2013SV.dotm"

        '2007
        Dim Nom_Modele_College_2007 As String = "ModeleCollege2007"
        Dim Modele_College_2007 As String = "College2007.dotm"
        '2010
        Dim Nom_Modele_College_2010 As String = "ModeleCollege2010"
        Dim Modele_College_2010 As String = "College2010.dotm"
        '2013
        Dim Nom_Modele_College_2013 As String = "ModeleCollege2013"
        Dim Modele_College_2013 As String = "College2013.dotm"
        '2010 SV 
        Dim Nom_Modele_College_2010_SV As String = "ModeleCollege2010SV"
        Dim Modele_College_2010_SV As String = "College2010SV.dotm"
        '2013 SV 
        Dim Nom_Modele_College_2013_SV As String = "ModeleCollege2013SV"
        Dim Modele_College_2013_SV As String = "College2013SV.dotm"

        'Règlage pour le téléchargement
        Dim WebPath As String = My.Settings.WebPath

        '2 fichiers à télécharger pour la Synthèse Vocale (format .msi) :
        Dim speechplatform As String = "SpeechPlatformRuntime.msi"
        Dim TTSFRENCH As String = "MSSpeech_TTS_fr-FR_Hortense.msi"

        'Variable temporaire pour la position du premier \ dans le chemin
        Dim i As Integer

        'Dossier Cartable à créer lors de l'installation
        Dim Dossier_Cartable As String

        'Dossier choisi par l'utilisateur
        Dim dossierChoisi As String

        'Répertoire d'installation du template
        Dim cheminInstallation As String

        'Variable temporaire pour les noms de fichiers et le path associé
        'si la recherche de modèle est en locale
        Dim unNomDeFichier As String = ""

        'Création de la boite de dialogue pour le 'Browse' des répertoires
        FolderBrowserDialog1 = New FolderBrowserDialog

        'Création d'un répertoire temporaire en début d'installation, supprimé en fin d'installation
        ' - Pour effectuer les téléchargements 
        ' - Pour effectuer les décompressions
        Dim adresseProgramme As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
        i = adresseProgramme.IndexOf("\")
        Dim cheminTemp As String = Mid(adresseProgramme, i + 2, Len(adresseProgramme)) + "\Temp"

        Dim cheminDecompressionZip As String = "" 'Pour stocker le dossier créé par la decompression

        If My.Computer.FileSystem.DirectoryExists(cheminTemp) Then
            My.Computer.FileSystem.DeleteDirectory(cheminTemp, DeleteDirectoryOption.DeleteAllContents)
        End If
        My.Computer.FileSystem.CreateDirectory(cheminTemp)


        'Répertoire système de Stockage des fichiers TEMPLATE (programme WORD)
        Dim NormalRepertoire As String = "C:\Users\" + Environment.UserName + "\AppData\Roaming\Microsoft\Templates"

        'Nom de l'archive du modèle et nom du template
        Dim Nom_Modele As String = ""
        Dim Modele As String = ""

        '-----------------------------------------------------------
        'Traitement de la version Word
        '-----------------------------------------------------------
        If EnfantPrimaire.Checked Then
            If Word2007.Checked Then
                Nom_Modele = Nom_Modele_Enfant_Primaire_2007
                Modele = Modele_Enfant_Primaire_2007
            End If
            If Word2010.Checked Then
                Nom_Modele = Nom_Modele_Enfant_Primaire_2010
                Modele = Modele_Enfant_Primaire_2010
            End If
            If Word2013.Checked Then
                Nom_Modele = Nom_Modele_Enfant_Primaire_2013
                Modele = Modele_Enfant_Primaire_2013
            End If
        End If

        If EnfantPrimaireSV.Checked Then
            If Word2007.Checked Then
                MsgBox("Il n'y a pas de version avec synthèse vocale pour Word 2007. Arrêt de l'installation")
                supprimerRepertoire(cheminTemp)
                Exit Sub
            End If
            If Word2010.Checked Then
                Nom_Modele = Nom_Modele_Enfant_Primaire_2010_SV
                Modele = Modele_Enfant_Primaire_2010_SV
            End If
            If Word2013.Checked Then
                Nom_Modele = Nom_Modele_Enfant_Primaire_2013_SV
                Modele = Modele_Enfant_Primaire_2013_SV
            End If
        End If

        If College.Checked Then
            If Word2007.Checked Then
                Nom_Modele = Nom_Modele_College_2007
                Modele = Modele_College_2007
            End If
            If Word2010.Checked Then
                Nom_Modele = Nom_Modele_College_2010
                Modele = Modele_College_2010
            End If
            If Word2013.Checked Then
                Nom_Modele = Nom_Modele_College_2013
                Modele = Modele_College_2013
            End If
        End If

        If CollegeSV.Checked Then
            If Word2007.Checked Then
                MsgBox("Il n'y a pas de version avec synthèse vocale pour Word 2007. Arrêt de l'installation")
                supprimerRepertoire(cheminTemp)
                Exit Sub
            End If
            If Word2010.Checked Then
                Nom_Modele = Nom_Modele_College_2010_SV
                Modele = Modele_College_2010_SV
            End If
            If Word2013.Checked Then
                Nom_Modele = Nom_Modele_College_2013_SV
                Modele = Modele_College_2013_SV
            End If
        End If

        If Adaptateur.Checked Then
            If Word2007.Checked Then
                Nom_Modele = Nom_Modele_Adaptateur_2007
                Modele = Modele_Adaptateur_2007
            End If
            If Word2010.Checked Then
                Nom_Modele = Nom_Modele_Adaptateur_2010
                Modele = Modele_Adaptateur_2010
            End If
            If Word2013.Checked Then
                Nom_Modele = Nom_Modele_Adaptateur_2013
                Modele = Modele_Adaptateur_2013
            End If
        End If

        '------------------------------------------------------
        'Recherche du modèle - par téléchargement -
        'Téléchargement de l'archive .zip contenant un dossier modèle et on le décompresse
        '-----------------------------------------------------

        'Initialisation des valeurs des chemins
        '1. Cas des fichiers sur le Serveur WEB
        '2. Cas des fichiers en local 

        'Sur internet :
        If Not (RechercheLocale.Checked) Then
            'Détermination de l'adresse du modèle (ZIP) et du Dossier modèle
            adresseORG = WebPath + Nom_Modele + ".zip"
            adresseDEST = cheminTemp + "\" + Nom_Modele + ".zip"

            DialogMessage1.ShowDialog()
            'Téléchargement du fichier .zip dans le répertoire temporaire
            '(arrêt si problème de téléchargement)
            If (downLoad(adresseORG, adresseDEST)) Then
                DialogMessage2.ShowDialog()
            Else
                Exit Sub
            End If
            'Où se trouve le .zip téléchargé ?
            cheminDecompressionZip = cheminTemp

            'Sur locale :
        Else 'Recherche du modèle en local
            FolderBrowserDialog1.Description = "Indiquer le dossier où se trouve le modèle à installer"
            FolderBrowserDialog1.ShowNewFolderButton = False
            'Valeur de retour : adresse du répertoire contenant le dossier modèle
            If Me.FolderBrowserDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                supprimerRepertoire(cheminTemp)
                MsgBox("Arrêt de l'installation")
                Exit Sub
            End If
            'Où se trouve le .zip sélectionné ?
            cheminDecompressionZip = FolderBrowserDialog1.SelectedPath
            'Nom du dossier décompressé à supprimer en fin d'installation
            unNomDeFichier = cheminDecompressionZip + "\" + Nom_Modele
        End If

        'Décompression du fichier .zip téléchargé 
        'Supprimer le répertoire de destination s'il existe
        If My.Computer.FileSystem.DirectoryExists(cheminDecompressionZip + "\" + Nom_Modele) Then
            supprimerRepertoire(cheminDecompressionZip + "\" + Nom_Modele)
        End If
        'il faut décompresser le modèle téléchargé au même niveau que le .zip initial
        'on décompresse au même endroit (cheminDecompressionZip) que le .zip initial
        Try
            ZipFile.ExtractToDirectory(cheminDecompressionZip + "\" + Nom_Modele + ".zip", cheminDecompressionZip)
        Catch
            MsgBox("Erreur lors de l'extraction de l'archive .zip")
            supprimerRepertoire(cheminTemp)
            Exit Sub
        End Try

        'Les répertoires par défaut de stockage : c'est à l'utilisateur de changer !
        'Dossier système de recherche des templates
        '(dépend de Windows et de Word)
        If Not Demande.Checked Then
            cheminInstallation = NormalRepertoire
            If Word2007.Checked = False Then
                Dossier_Cartable = NormalRepertoire + "\Cartable"
            Else
                Dossier_Cartable = "C:\Cartable"
            End If
        Else
            FolderBrowserDialog1.Description = "Indiquer le dossier où il faut installer le modèle"
            FolderBrowserDialog1.ShowNewFolderButton = True
            If FolderBrowserDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                supprimerRepertoire(cheminTemp)
                Exit Sub
            End If
            dossierChoisi = FolderBrowserDialog1.SelectedPath
            If Word2007.Checked = False Then
                Dossier_Cartable = dossierChoisi + "\Cartable"
            Else
                Dossier_Cartable = "C:\Cartable"
            End If
            cheminInstallation = dossierChoisi
        End If

        'Dossier Cartable - Supprimer le Dossier s'il existe
        Try

            If My.Computer.FileSystem.DirectoryExists(Dossier_Cartable) Then
                My.Computer.FileSystem.DeleteDirectory(Dossier_Cartable, DeleteDirectoryOption.DeleteAllContents)
            End If
            'Créer le répertoire Cartable
            My.Computer.FileSystem.CreateDirectory(Dossier_Cartable)
            'Copier le dossier Cartable du modèle
            My.Computer.FileSystem.CopyDirectory(cheminDecompressionZip + "\" + Nom_Modele + "\Cartable", Dossier_Cartable, True)

            'Traitement du répertoire normaldotm (Template de WORD Attention : le faire en dernier
            'car il demarre WORD !!! )
            '
            'Si lancement à la demande
            If Automatique.Checked = False Then
                Try
                    'Fichier à traiter pour Les différentes versions de WORD
                    adresseDEST = cheminInstallation + "\" + Modele
                    adresseORG = cheminDecompressionZip + "\" + Nom_Modele + "\" + Modele
                    'Efface l'ancien s'il existe déjà (sans le mettre dans la corbeille)
                    My.Computer.FileSystem.CopyFile(adresseORG, adresseDEST, True)
                Catch ex As Exception
                    MsgBox("Erreur lors de l'installation du modèle " + ex.Message)
                    supprimerRepertoire(cheminTemp)
                    Exit Sub
                End Try
            Else
                DialogMessage4.ShowDialog()
                'Efface le fichier normaldotm rebaptisé en normal0.dotm du template Normal.dotm (si existe)
                Dim normaldotm As String
                normaldotm = cheminInstallation + "\normal.dotm"
                If My.Computer.FileSystem.FileExists(normaldotm) Then
                    If My.Computer.FileSystem.FileExists(cheminInstallation + "\normal0.dotm") Then
                        My.Computer.FileSystem.DeleteFile(cheminInstallation + "\normal.dotm")
                    Else
                        My.Computer.FileSystem.RenameFile(normaldotm, "normal0.dotm")
                    End If
                End If
                'Copie de la nouvelle version dans le template
                Try
                    adresseORG = cheminDecompressionZip + "\" + Nom_Modele + "\" + Modele
                    My.Computer.FileSystem.CopyFile(adresseORG, normaldotm)
                Catch ex As Exception
                    MsgBox("Erreur lors de l'installation du modèle " + ex.Message)
                    supprimerRepertoire(cheminTemp)
                    Exit Sub
                End Try
            End If
        Catch ex As Exception
            MsgBox("Erreur " + ex.Message)
            Exit Sub
        End Try


        ' Fin renommage et copie
        '
        DialogMessage3.ShowDialog()


        'Suppression du répertoire temporaire du téléchargement
        supprimerRepertoire(cheminTemp)

        supprimerRepertoire(unNomDeFichier)

        'Téléchargement de Addon si besoin pour la Synthèse Vocale
        If (EnfantPrimaireSV.Checked Or CollegeSV.Checked) Then
            If (DialogMessage5.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                FolderBrowserDialog1.Description = "Indiquer le dossier où il faut placer le téléchargement"
                FolderBrowserDialog1.ShowNewFolderButton = True
                If (FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                    dossierChoisi = FolderBrowserDialog1.SelectedPath
                    'Nettoyer le Path si un \ hors scope
                    If dossierChoisi.LastIndexOf("\") = dossierChoisi.Length - 1 Then
                        dossierChoisi = dossierChoisi.Substring(0, dossierChoisi.Length - 1)
                    End If
                    If (DialogMessage6.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then

                        adresseDEST = dossierChoisi + "\" + speechplatform
                        adresseORG = WebPath + speechplatform
                        If (My.Computer.FileSystem.FileExists(adresseDEST)) Then
                            My.Computer.FileSystem.DeleteFile(adresseDEST)
                        End If
                        If Not downLoad(adresseORG, adresseDEST) Then
                            Exit Sub
                        End If
                    End If
                    If (DialogMessage7.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then 'Modèle voix
                        adresseDEST = dossierChoisi + "\" + TTSFRENCH
                        adresseORG = WebPath + TTSFRENCH
                        If (My.Computer.FileSystem.FileExists(adresseDEST)) Then
                            My.Computer.FileSystem.DeleteFile(adresseDEST)
                        End If
                        If Not downLoad(adresseORG, adresseDEST) Then
                            Exit Sub
                        End If
                    End If
                    DialogMessage8.ShowDialog()
                End If
            End If
        End If
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        AboutBox1.ShowDialog()
    End Sub
    Private Sub supprimerRepertoire(chemin As String)
        Try
            If My.Computer.FileSystem.DirectoryExists(chemin) Then
                My.Computer.FileSystem.DeleteDirectory(chemin, DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch e As Exception
            MsgBox("Erreur" + e.Message)
        End Try
    End Sub

End Class
