' Stand-in for the models' web server, which can't be had here. It writes into a folder the files
' that the installer downloads from that server: for each model that Installer_Click names,
' Nom_Modele.zip holding a folder Nom_Modele with the template and a Cartable folder, and the two
' speech add-ons. Each file's content is a placeholder. Python's http.server then serves the
' folder on 127.0.0.1 (see README).
Imports System.IO
Imports System.IO.Compression

Module ServeurModeles
    Sub Main(args As String())
        Dim dossier = Directory.CreateDirectory(args(0)).FullName
        ' Les noms des archives sur le serveur ; le template de ModeleCollege2010 est College2010.dotm
        Dim nomsModeles = (From ruban In {"EnfantPrimaire", "College", "Adaptateur"}, version In {"2007", "2010", "2013"}
                           Select "Modele" + ruban + version).Concat(
                          From ruban In {"EnfantPrimaire", "College"}, version In {"2010SV", "2013SV"}
                          Select "Modele" + ruban + version)
        For Each nomModele In nomsModeles
            Dim modele = nomModele.Substring("Modele".Length) + ".dotm"
            Dim zip = Path.Combine(dossier, nomModele + ".zip")
            File.Delete(zip)
            Using archive = ZipFile.Open(zip, ZipArchiveMode.Create)
                For Each entree In {nomModele + "/" + modele, nomModele + "/Cartable/Lisez-moi.txt"}
                    Using ecrivain As New StreamWriter(archive.CreateEntry(entree).Open())
                        ecrivain.Write("Fichier de remplacement : " + entree)
                    End Using
                Next
            End Using
        Next
        For Each msi In {"SpeechPlatformRuntime.msi", "MSSpeech_TTS_fr-FR_Hortense.msi"}
            File.WriteAllText(Path.Combine(dossier, msi), "Fichier de remplacement : " + msi)
        Next
        Console.WriteLine(dossier)
    End Sub
End Module
