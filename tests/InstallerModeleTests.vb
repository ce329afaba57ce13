Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Chaque test mène la vraie fenêtre comme un utilisateur : il coche ses boutons radio et clique ;
' une minuterie répond aux boîtes de dialogue qui s'ouvrent pendant le clic et note chacune.
Public Class InstallerModeleTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random folder under Temp because xUnit builds a new instance per
    ''' test, so every test starts from an empty tree that Dispose removes.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The program reads this folder through the file: URI stored in WebPath, so its downloads come
    ''' from local files the tests write.
    ''' </summary>
    Private ReadOnly serveur As String = Path.Combine(dossier, "serveur")
    ''' <summary>
    ''' Set in the constructor; this is where the program's Windows user-templates path lands once
    ''' it resolves under dossier.
    ''' </summary>
    Private ReadOnly templates As String
    ''' <summary>
    ''' Default instance from My.Forms, shown in the constructor and closed in Dispose.
    ''' </summary>
    Private ReadOnly fenetre As Global.InstallerModele.InstallerModele
    ''' <summary>
    ''' Every dialog answered during a click, in order: the form's type name, or MsgBox, or Dossier
    ''' for a folder picker, with its caption and text joined by " : ".
    ''' </summary>
    Private ReadOnly vus As New List(Of (Nom As String, Texte As String))
    ' Réponses au choix de dossier, dans l'ordre ; Annuler quand il n'y en a plus
    Private ReadOnly dossiersChoisis As New Queue(Of String)

    ''' <summary>
    ''' The current folder and WebPath are set before the form is obtained and shown, so the
    ''' program's relative paths and its server both resolve inside this test's folder.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(serveur)
        ' Sous Mono, les chemins Windows du programme tombent sous le dossier courant
        Environment.CurrentDirectory = dossier
        ' On a Unix-like system under Mono, "C:" stays an ordinary segment, giving
        ' <dossier>/C:/Users/<user>/AppData/Roaming/Microsoft/Templates.
        templates = Path.Combine(dossier, "C:", "Users", Environment.UserName, "AppData", "Roaming", "Microsoft", "Templates")
        Global.InstallerModele.My.MySettings.Default("WebPath") = New Uri(serveur).AbsoluteUri + "/"
        ' My.Forms hands out one shared instance; once Fermer_TermineLeProgramme closes it, the
        ' next access creates a fresh one.
        fenetre = Global.InstallerModele.My.MyProject.Forms.InstallerModele
        ' Show rather than ShowDialog, so the constructor returns and the test can drive the form
        ' directly.
        fenetre.Show()
    End Sub

    ''' <summary>
    ''' Runs after every test, including failing ones, so no window or folder leaks into the next
    ''' test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        fenetre.Close()
        ' The current folder is moved out of dossier first, because deleting the current directory
        ' fails on Windows.
        Environment.CurrentDirectory = Path.GetTempPath()
        Try
            Directory.Delete(dossier, True)
        Catch ex As IOException
            ' Mono n'efface pas le dossier au nom contenant « \ » que ZipFile laisse sous le dossier Temp
        End Try
    End Sub

    ''' <summary>
    ''' The timer must start before the click: the click opens modal dialogs whose message loops
    ''' block until closed, and those loops still dispatch timer ticks, so Repondre runs inside
    ''' them; Using then disposes the timer so it cannot answer a later click's dialogs.
    ''' </summary>
    Private Sub Cliquer(clic As Action)
        ' Polls every 50 ms, so a dialog opened by the click is answered within about one
        ' interval.
        Using minuterie As New Timer With {.Interval = 50}
            AddHandler minuterie.Tick, AddressOf Repondre
            minuterie.Start()
            clic()
        End Using
    End Sub

    Private Sub Repondre(sender As Object, e As EventArgs)
        ' ToArray takes a snapshot, because answering a dialog can remove it from OpenForms while
        ' the loop runs.
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            ' Skips the non-modal main window and dialogs already answered and hidden, so no
            ' dialog is logged twice.
            If Not f.Modal OrElse Not f.Visible Then Continue For
            ' The program's message and help boxes all derive from DialogMessage7; TryCast gives
            ' Nothing for any other form.
            Dim message = TryCast(f, Global.InstallerModele.DialogMessage7)
            If message IsNot Nothing Then
                ' Joining caption and text lets tests match a group caption or a message prefix
                ' with Contains or StartsWith.
                vus.Add((f.GetType().Name, f.Text + " : " + message.TextBox1.Text))
                message.OK_Button.PerformClick()
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                ' MessageBoxForm is the form Mono shows for MsgBox; its text sits in the private
                ' field msgbox_text, read here by reflection, so this branch depends on that
                ' implementation.
                vus.Add(("MsgBox", CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))))
                ' Setting DialogResult on a modal form ends its ShowDialog with that result.
                f.DialogResult = DialogResult.OK
            Else
                ' Any other modal form is taken to be the folder picker; ALaDemande queues two
                ' folders, so its first picker gets the archive folder and its second the
                ' installation folder.
                Dim choix = If(dossiersChoisis.Count > 0, dossiersChoisis.Dequeue(), Nothing)
                ' A cancelled picker is logged as ("Dossier", Nothing), so Noms still counts it.
                vus.Add(("Dossier", choix))
                If choix Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                Else
                    ' The path goes into the program's FolderBrowserDialog1 component rather than
                    ' the shown form f, and before OK, so it is in place when the dialog returns.
                    fenetre.FolderBrowserDialog1.SelectedPath = choix
                    f.DialogResult = DialogResult.OK
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names only, in order, so one Assert.Equal checks both which dialogs appeared and their
    ''' sequence.
    ''' </summary>
    Private Function Noms() As String()
        Return vus.Select(Function(v) v.Nom).ToArray()
    End Function

    ' Une archive comme celles du serveur : un dossier Nom_Modele avec le modèle et son Cartable
    Private Shared Sub CreerArchive(dossierZip As String, nomModele As String, modele As String)
        ' Each entry's content is its own file name, so ModeleCollege2013/College2013.dotm holds
        ' "College2013.dotm" and a test can tell which template became normal.dotm.
        Using archive = ZipFile.Open(Path.Combine(dossierZip, nomModele + ".zip"), ZipArchiveMode.Create)
            ' Entries use "/", the zip separator, so extraction rebuilds the folder named after
            ' the model with its Cartable subfolder.
            For Each entree In {nomModele + "/" + modele, nomModele + "/Cartable/fiche.txt"}
                Using ecrivain As New StreamWriter(archive.CreateEntry(entree).Open())
                    ecrivain.Write(Path.GetFileName(entree))
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Demarrage_OuvreLaFenetreAvecSesImagesEtSesChoixParDefaut()
        Assert.NotNull(fenetre.Icon)
        ' Assert.All checks each image separately, so a failure names the missing one.
        Assert.All({fenetre.PictureBox1.Image, fenetre.Aide1.Image, fenetre.Aide2.Image, fenetre.Aide3.Image, fenetre.Aide4.Image}, Sub(image) Assert.NotNull(image))
        Assert.True(fenetre.Word2010.Checked AndAlso fenetre.Automatique.Checked AndAlso fenetre.EnfantPrimaire.Checked AndAlso fenetre.RechercheInternet.Checked)
    End Sub

    <Fact>
    Public Sub Aide_ChaqueBoutonOuvreLAideDeSonGroupe()
        ' One Cliquer per button, so each help box is answered before the next click.
        Dim boutons = {fenetre.Aide1, fenetre.Aide2, fenetre.Aide3, fenetre.Aide4}
        For Each bouton In boutons
            Cliquer(AddressOf bouton.PerformClick)
        Next
        Assert.Equal({"DialogAide1", "DialogAide2", "DialogAide3", "DialogAide4"}, Noms())
        For i = 0 To 3
            ' Index i pairs button i with dialog i, which holds because the order was asserted
            ' just above.
            Assert.Contains(boutons(i).Parent.Text, vus(i).Texte)
        Next
    End Sub

    <Fact>
    Public Sub APropos_MontreLeNomEtLaVersionDuProgramme()
        ' PictureBox has no PerformClick, so the protected Control.OnClick is invoked by
        ' reflection to raise its Click event.
        Cliquer(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fenetre.PictureBox1, {EventArgs.Empty}))
        ' The program assembly's name and version are expected in the about text.
        Dim programme = GetType(Global.InstallerModele.InstallerModele).Assembly.GetName()
        Assert.Equal("AboutBox1", vus.Single().Nom)
        Assert.Contains(programme.Name, vus.Single().Texte)
        Assert.Contains(programme.Version.ToString(), vus.Single().Texte)
    End Sub

    <Fact>
    Public Sub Fermer_TermineLeProgramme()
        ' Called without Cliquer, because no dialog is expected before the program ends.
        fenetre.Fermer.PerformClick()
        Assert.Empty(Application.OpenForms)
        ' Application.Exit laisse un WM_QUIT qui arrêterait les boîtes de dialogue des tests suivants
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Telechargement_InstalleLeModeleAuLancementAutomatique()
        ' The default choices (2010, automatic, EnfantPrimaire, internet) select
        ' ModeleEnfantPrimaire2010, so only that archive goes on the server.
        CreerArchive(serveur, "ModeleEnfantPrimaire2010", "EnfantPrimaire2010.dotm")
        Directory.CreateDirectory(templates)
        ' The distinct contents "normal" and "normal0" show which file ended where.
        File.WriteAllText(Path.Combine(templates, "normal.dotm"), "normal")
        File.WriteAllText(Path.Combine(templates, "normal0.dotm"), "normal0")
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        Assert.Equal({"DialogMessage1", "DialogMessage2", "DialogMessage4", "DialogMessage3"}, Noms())
        ' normal0.dotm existait : l'ancien normal.dotm est abandonné
        Assert.Equal("normal0", File.ReadAllText(Path.Combine(templates, "normal0.dotm")))
        Assert.Equal("EnfantPrimaire2010.dotm", File.ReadAllText(Path.Combine(templates, "normal.dotm")))
        Assert.True(File.Exists(Path.Combine(templates, "Cartable", "fiche.txt")))
        ' No Temp folder may remain anywhere under dossier once the template is installed.
        Assert.Empty(Directory.GetDirectories(dossier, "Temp", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub ArchiveLocale_InstalleLeModeleEtGardeNormalCommeNormal0()
        ' The archive lies in dossier itself, which the queued picker answer then points to.
        CreerArchive(dossier, "ModeleCollege2013", "College2013.dotm")
        Directory.CreateDirectory(templates)
        File.WriteAllText(Path.Combine(templates, "normal.dotm"), "normal")
        fenetre.College.Checked = True
        fenetre.Word2013.Checked = True
        fenetre.RechercheLocale.Checked = True
        dossiersChoisis.Enqueue(dossier)
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        ' Local search skips both download notices: the picker comes first, then the replacement
        ' warning.
        Assert.Equal({"Dossier", "DialogMessage4", "DialogMessage3"}, Noms())
        Assert.Equal("normal", File.ReadAllText(Path.Combine(templates, "normal0.dotm")))
        Assert.Equal("College2013.dotm", File.ReadAllText(Path.Combine(templates, "normal.dotm")))
        Assert.True(File.Exists(Path.Combine(templates, "Cartable", "fiche.txt")))
        ' The folder extracted next to the archive must be gone after installation.
        Assert.False(Directory.Exists(Path.Combine(dossier, "ModeleCollege2013")))
    End Sub

    <Fact>
    Public Sub ALaDemande_CopieLeModeleSousSonNomDansLeDossierChoisi()
        Dim installation = Directory.CreateDirectory(Path.Combine(dossier, "installation")).FullName
        CreerArchive(dossier, "ModeleAdaptateur2010", "Adaptateur2010.dotm")
        fenetre.Adaptateur.Checked = True
        fenetre.Demande.Checked = True
        fenetre.RechercheLocale.Checked = True
        dossiersChoisis.Enqueue(dossier)
        dossiersChoisis.Enqueue(installation)
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        ' The two pickers ask for the archive folder, then the destination; on-demand installation
        ' shows no replacement warning.
        Assert.Equal({"Dossier", "Dossier", "DialogMessage3"}, Noms())
        Assert.Equal("Adaptateur2010.dotm", File.ReadAllText(Path.Combine(installation, "Adaptateur2010.dotm")))
        Assert.True(File.Exists(Path.Combine(installation, "Cartable", "fiche.txt")))
        ' On-demand installation never creates the templates folder.
        Assert.False(Directory.Exists(templates))
    End Sub

    <Fact>
    Public Sub SyntheseVocale_TelechargeLesDeuxModulesDansLeDossierChoisi()
        Dim modules = Directory.CreateDirectory(Path.Combine(dossier, "modules")).FullName
        ' CollegeSV with 2013 selects ModeleCollege2013SV, whose template is College2013SV.dotm.
        CreerArchive(serveur, "ModeleCollege2013SV", "College2013SV.dotm")
        For Each msi In {"SpeechPlatformRuntime.msi", "MSSpeech_TTS_fr-FR_Hortense.msi"}
            File.WriteAllText(Path.Combine(serveur, msi), msi)
        Next
        fenetre.CollegeSV.Checked = True
        fenetre.Word2013.Checked = True
        ' Only one folder is queued: the single picker, shown after DialogMessage5, receives the
        ' speech packages.
        dossiersChoisis.Enqueue(modules)
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        ' The template installs first; DialogMessage7 itself appears between the two package
        ' downloads.
        Assert.Equal({"DialogMessage1", "DialogMessage2", "DialogMessage4", "DialogMessage3", "DialogMessage5", "Dossier", "DialogMessage6", "DialogMessage7", "DialogMessage8"}, Noms())
        Assert.Equal("College2013SV.dotm", File.ReadAllText(Path.Combine(templates, "normal.dotm")))
        Assert.Equal("SpeechPlatformRuntime.msi", File.ReadAllText(Path.Combine(modules, "SpeechPlatformRuntime.msi")))
        Assert.Equal("MSSpeech_TTS_fr-FR_Hortense.msi", File.ReadAllText(Path.Combine(modules, "MSSpeech_TTS_fr-FR_Hortense.msi")))
    End Sub

    <Fact>
    Public Sub Word2007_RefuseLaSyntheseVocale()
        fenetre.Word2007.Checked = True
        fenetre.EnfantPrimaireSV.Checked = True
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        ' The refusal is the only dialog, so nothing is downloaded.
        Assert.StartsWith("Il n'y a pas de version avec synthèse vocale pour Word 2007", vus.Single().Texte)
        Assert.False(Directory.Exists(templates))
    End Sub

    <Fact>
    Public Sub ModeleAbsentDuServeur_SignaleLErreurDeTelechargement()
        ' The server folder stays empty, so downloading the default archive fails.
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        Assert.Equal({"DialogMessage1", "MsgBox"}, Noms())
        Assert.StartsWith("Une erreur est survenue lors du téléchargement", vus(1).Texte)
        Assert.False(Directory.Exists(templates))
        ' No partial archive may be left anywhere under dossier after the failed download.
        Assert.Empty(Directory.GetFiles(dossier, "*.zip", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub ChoixDuDossierAnnule_ArreteLInstallation()
        fenetre.RechercheLocale.Checked = True
        ' The queue is empty, so the picker is cancelled.
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        Assert.Equal({"Dossier", "MsgBox"}, Noms())
        Assert.Equal("Arrêt de l'installation", vus(1).Texte)
    End Sub

    <Fact>
    Public Sub ArchiveAbimee_SignaleLErreurDExtraction()
        ' A text file under the expected archive name makes extraction fail.
        File.WriteAllText(Path.Combine(dossier, "ModeleEnfantPrimaire2010.zip"), "pas une archive")
        fenetre.RechercheLocale.Checked = True
        dossiersChoisis.Enqueue(dossier)
        Cliquer(AddressOf fenetre.Installer.PerformClick)
        Assert.Equal({"Dossier", "MsgBox"}, Noms())
        Assert.Equal("Erreur lors de l'extraction de l'archive .zip", vus(1).Texte)
        ' After the failed extraction, the templates folder was never created.
        Assert.False(Directory.Exists(templates))
    End Sub
End Class
