' Splits the active SolidWorks part or assembly into one file per configuration. On load, the form
' connects to SolidWorks, reads the active document's path, type and configuration names, and
' shows the counts. On OK, it saves the base document and then loops over the chosen configuration
' list. For each entry it saves a copy under a cleaned name, reopens that copy in the
' configuration, and strips the other configurations and the design table. It can also strip
' suppressed features before saving and closing. Every step is appended to a log file in the
' user's ApplicationData folder, which Load deletes once it grows past about 2 MB.
Imports SolidWorks.Interop.sldworks

Public Class Dialog1

    'Declaration des variables
    Dim swApp As SldWorks
    ''' <summary>
    ''' The Load handler fills these fields, and OK_Button_Click and SuppressFeature read them
    ''' later, so the document path, type and configuration lists stay fixed for the whole run.
    ''' </summary>
    Dim swModel As ModelDoc2
    Dim Extension As String
    Dim NumType As Integer
    Dim PathName As String
    Dim OnlyPath As String
    Dim FileName As String
    Dim PosBackSlash As Long
    ''' <summary>
    ''' Upper bound 8 gives nine slots, one for each character that VerifNomFichier strips out of a
    ''' configuration name.
    ''' </summary>
    Dim NoChr(8) As String
    Dim firstLevelName() As String
    Dim ConfNames() As String
    ''' <summary>
    ''' tConfNames holds the list actually processed, either firstLevelName or ConfNames;
    ''' SuppressFeature reads it too, so it must be set before that method is called.
    ''' </summary>
    Dim tConfNames() As String

    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Remplissage des caracteres interdits
        NoChr(0) = "/"
        NoChr(1) = "\"
        NoChr(2) = ":"
        NoChr(3) = "*"
        NoChr(4) = "?"
        NoChr(5) = """"
        NoChr(6) = "<"
        NoChr(7) = ">"
        NoChr(8) = "|"
        Try
            'Supprimer le fichier de log s'il est supérieur à 2 Mo, afin de ne pas surcharger l'ordinateur
            Log("Vérification de la taille du log : " & Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Log_Separer_Configuration.txt")
            ' The Log call just above creates the file when it is missing, so FileInfo.Length
            ' finds an existing file here and does not throw.
            Dim f As New System.IO.FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Log_Separer_Configuration.txt")
            Log(vbTab & "Taille du log : " & f.Length.ToString & " octets")
            If f.Length > 2000000 Then
                Log("Suppression du log...")
                System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Log_Separer_Configuration.txt")
                Log(vbTab & "Suppression du log : réussie")
            End If
            Log("Début du lancement du programme par l'utilisateur : " & Environment.UserName & " sur le poste : " & Environment.MachineName)
            'Connexion a SolidWorks
            Log("Connexion à SolidWorks...")
            ' Every later call in this form goes through this COM application object.
            swApp = GetObject("", "SldWorks.Application")
            If Not swApp Is Nothing Then
                Log(vbTab & "Connexion à SolidWorks : établie")
                'Recuperation du document actif, et sortie du programme s'il n'existe pas
                Log("Récupération du document actif...")
                swModel = swApp.ActiveDoc
                If swModel Is Nothing Then
                    Log(vbTab & "Récupération du document actif : échouée")
                    swApp.SendMsgToUser2("Aucun fichier ouvert : veuillez ouvrir un document SolidWorks.", 1, 2)
                    Windows.Forms.Application.Exit()
                    Exit Sub
                Else
                    Log(vbTab & "Récupération du document actif : réussie")
                End If
                Log("Document actif : " & swModel.GetPathName)
                'Prise de l'extension
                NumType = swModel.GetType
                ' Type 1 is a part and type 2 an assembly; parts whose path ends in LFP keep that
                ' extension so the saved copies match the source format.
                Select Case NumType
                    Case 1
                        If UCase(swModel.GetPathName).EndsWith("LFP") Then
                            Extension = ".sldlfp"
                        Else
                            Extension = ".sldprt"
                        End If
                    Case 2
                        Extension = ".sldasm"
                    Case Else
                        swApp.SendMsgToUser2("Vous ne pouvez dissocier les configurations que sur des pièces ou assemblages.", 1, 2)
                End Select
                PathName = swModel.GetPathName
                ' InStrRev is 1-based, so for "C:\a\b.sldprt" it returns 5, and Substring(0, 5)
                ' gives "C:\a\" with its trailing backslash; OpenDoc6 and SaveAs4 rely on that
                ' when they build paths by plain concatenation.
                PosBackSlash = InStrRev(PathName, "\")
                FileName = PathName.Substring(Len(PathName) - PosBackSlash)
                OnlyPath = PathName.Substring(0, PosBackSlash)
                'Creation du tableau des configurations
                Log("Récupération du nombre de configuration...")
                ConfNames = swModel.GetConfigurationNames()
                ' firstLevelName always keeps one empty slot at its end: each non-derived
                ' configuration fills the last slot and then grows the array by one.
                ReDim firstLevelName(0)
                For i As Integer = 0 To swModel.GetConfigurationCount() - 1
                    Dim swConfig As Object = swModel.GetConfigurationByName(ConfNames(i))
                    If swConfig.IsDerived = False Then
                        firstLevelName(UBound(firstLevelName)) = ConfNames(i)
                        ReDim Preserve firstLevelName(UBound(firstLevelName) + 1)
                    End If
                Next
                ' Drops the spare trailing slot; with configurations A, B derived from A, and C,
                ' the loop leaves {A, C, ""} and this trims it to {A, C}, so the count shown is 2.
                ReDim Preserve firstLevelName(UBound(firstLevelName) - 1)
                Dim ConfigCountFirstLevel As Integer = UBound(firstLevelName) + 1
                Log(vbTab & "Nombre de configuration de premier niveau : " & ConfigCountFirstLevel.ToString)
                lblfirstlevel.Text = "Nombre de configuration de premier niveau : " & ConfigCountFirstLevel.ToString
                Dim ConfigCount As Integer = UBound(ConfNames) + 1
                Log(vbTab & "Nombre total de Configuration : " & ConfigCount.ToString)
                lblConfigTotal.Text = "Nombre total de Configuration : " & ConfigCount.ToString
                ' All three options start checked: first-level names only, file-name prefix, and
                ' deletion of suppressed features.
                chkNiveau.Checked = True
                chkPrefixe.Checked = True
                chkSuppr.Checked = True
            Else
                MessageBox.Show("Impossible d'accéder à SolidWorks.", "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Log(vbTab & "Impossible d'accéder à SolidWorks.")
            End If
        Catch ex As Exception
            MessageBox.Show("Erreur de Dialog1_Load() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de Dialog1_Load() : " & ex.Message)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'Declaration des variables de la fonction
        Dim swDoc As ModelDoc2
        Dim Errors As Integer = 0
        Dim Warnings As Integer = 0
        Dim NewName As String
        Dim FileErrors As Integer = 0
        Dim FileWarnings As Integer = 0
        Dim iCountConfig As Long
        Log("Début du traitement...")
        Try
            Log("Récupération du fichier de base...")
            If Not swModel Is Nothing Then
                Log("Sauvegarde du fichier de base : " & swModel.GetTitle)
                ' The base document is saved first, so each copy made by SaveAs4 below includes
                ' any unsaved edits.
                swModel.Save3(1, Errors, Warnings)
                If Errors <> 0 Then
                    Log(vbTab & "Sauvegarde : échouée")
                    swApp.SendMsgToUser2("Impossible d'enregistrer le fichier : " & swModel.GetPathName, 4, 2)
                    ' On any save failure the run stops hard: documents are closed, SolidWorks is
                    ' told to exit, then every SLDWORKS process is killed and the handler returns.
                    swApp.CloseAllDocuments(True)
                    swApp.ExitApp()
                    Application.Exit()
                    Kill_Process("SLDWORKS")
                    Exit Sub
                Else
                    Log(vbTab & "Sauvegarde du fichier de base : réussie")
                End If
            Else
                Log(vbTab & "Récupération du document de base : échouée")
                swApp.SendMsgToUser2("Aucun fichier ouvert : veuillez ouvrir un document SolidWorks.", 1, 2)
                Windows.Forms.Application.Exit()
                Exit Sub
            End If
            'récupération du nom selon la case cochée
            If chkNiveau.Checked = True Then
                tConfNames = firstLevelName
            Else
                tConfNames = ConfNames
            End If
            ' The time is captured once, so every name collision in this run gets the same
            ' hour-minute-second suffix.
            Dim CurrentTime As DateTime = DateTime.Now
            For iCountConfig = 0 To UBound(tConfNames)
                NewName = VerifNomFichier(tConfNames(iCountConfig))
                'renommage avec prefixe choisi
                If chkPrefixe.Checked = True Then
                    NewName = JustName(swModel.GetPathName) & "-" & NewName
                End If
                'si le fichier existe deja, on le renomme par heure-minutes-seconde
                If Dir(OnlyPath & NewName & Extension) <> vbNullString Then
                    ' Dir returns an empty string when no file matches; otherwise, at 14:05:09 a
                    ' clash on "Part-A" becomes "Part-A-14-5-9", since the numbers are not
                    ' zero-padded.
                    NewName = NewName & "-" & Hour(CurrentTime).ToString & "-" & Minute(CurrentTime).ToString & "-" & Second(CurrentTime).ToString
                End If
                'Enregistrement du fichier sous le nouveau nom
                Log("Sauvegarde du fichier : " & NewName)
                ' The path is OnlyPath plus the cleaned name plus the extension found on load; the
                ' Errors variable is reused from the base save and overwritten here.
                swModel.SaveAs4(OnlyPath & NewName & Extension, 0, 2, Errors, Warnings)
                If Errors <> 0 Then
                    Log(vbTab & "Sauvegarde : échouée")
                    swApp.SendMsgToUser2("Impossible d'enregistrer le fichier : " & NewName, 4, 2)
                    swApp.CloseAllDocuments(True)
                    swApp.ExitApp()
                    Application.Exit()
                    Kill_Process("SLDWORKS")
                    Exit Sub
                End If
                'Ouverture du fichier et suppression des configs differentes
                Log("Ouverture du fichier : " & OnlyPath & NewName & Extension)
                ' The copy is opened directly in the configuration that named it, so it becomes
                ' the active configuration, which SuppressFeature keeps while deleting the rest.
                swDoc = swApp.OpenDoc6(OnlyPath & NewName & Extension, NumType, 0, tConfNames(iCountConfig), FileErrors, FileWarnings)
                If Not swDoc Is Nothing Then
                    Log(vbTab & "Ouverture du fichier : réussie")
                Else
                    Log(vbTab & "Ouverture du fichier : échouée")
                    ' A copy that fails to open is left on disk unstripped, and the loop moves on
                    ' to the next configuration.
                    Continue For
                End If
                SuppressFeature(swDoc)
                Log("Sauvegarde du fichier : " & swDoc.GetPathName)
                swDoc.Save3(1, Errors, Warnings)
                If Errors <> 0 Then
                    Log(vbTab & "Sauvegarde : échouée")
                    swApp.SendMsgToUser2("Impossible d'enregistrer le fichier : " & swDoc.GetPathName, 4, 2)
                    swApp.CloseAllDocuments(True)
                    swApp.ExitApp()
                    Application.Exit()
                    Kill_Process("SLDWORKS")
                    Exit Sub
                End If
                Log(vbTab & "Sauvegarde : réussie")
                'Fermeture du document
                Log("Fermeture du fichier : " & swDoc.GetPathName)
                ' Closing each copy before the next pass keeps only the base document and the
                ' current copy open in SolidWorks.
                swApp.CloseDoc(swDoc.GetPathName)
                swDoc = Nothing
                Log(vbTab & "Fermeture : réussie")
            Next iCountConfig
            ' Application.Exit returns to its caller, so the lines below still run and close the
            ' base document.
            Windows.Forms.Application.Exit()
            'Fermeture du document de base
            Log("Fermeture du fichier : " & swModel.GetPathName)
            swApp.CloseDoc(swModel.GetPathName)
            Log(vbTab & "Fermeture : réussie")
        Catch ex As Exception
            MessageBox.Show("Erreur de OK_Button_Click() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de OK_Button_Click() : " & ex.Message)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
        Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' Removes every forbidden character from a configuration name, so "A/B:C" becomes "ABC"; a
    ''' name made only of such characters becomes "Nom par defaut". On an exception it returns
    ''' whatever has been cleaned so far.
    ''' </summary>
    Private Function VerifNomFichier(ByVal NomFichier As String) As String
        'Verifie que chaque caractere ne fasse pas partie des caracteres interdits
        Dim t As Integer
        Dim temp As String = NomFichier
        Try
            Log("Récupération du nom de la configuration...")
            For t = 0 To UBound(NoChr)
                temp = Replace(temp, NoChr(t), "")
            Next t
            If temp = "" Then temp = "Nom par defaut"
            Log(vbTab & "Récupération du nom de la configuration : réussie")
        Catch ex As Exception
            MessageBox.Show("Erreur de VerifNomFichier() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de VerifNomFichier() : " & ex.Message)
        End Try
        Return temp
    End Function

    ''' <summary>
    ''' Returns the file name without folder or extension: for "C:\a\b.sldprt" the dot is at 7,
    ''' Substring(0, 6) gives "C:\a\b", the last backslash is at 5, and Substring(5) gives "b". A
    ''' path with no dot makes Substring throw, and the input comes back unchanged.
    ''' </summary>
    Public Function JustName(ByVal myString As String) As String
        Try
            Log("Récupération du nom de la configuration avec le préfixe...")
            Dim pos As Integer = InStrRev(myString, ".")
            myString = myString.Substring(0, pos - 1)
            pos = InStrRev(myString, "\")
            myString = myString.Substring(pos)
            Log(vbTab & "Récupération du nom de la configuration avec le préfixe : réussie")
        Catch ex As Exception
            MessageBox.Show("Erreur de JustName() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de JustName() : " & ex.Message)
        End Try
        Return myString
    End Function

    ''' <summary>
    ''' Strips a freshly opened copy down to its active configuration, removes its design table, and
    ''' can delete suppressed features; it returns the result of the last DeleteConfiguration2 call
    ''' only.
    ''' </summary>
    Private Function SuppressFeature(ByVal SupprModel As ModelDoc2) As Boolean
        Dim bDelete As Boolean = False
        Dim bBoucle As Boolean
        Dim bRet2 As Boolean
        Try
            'Suppression de toutes les autres configurations
            Log("Suppression de toutes les configurations...")
            For i As Integer = 0 To UBound(tConfNames)
                Dim swConfig As Object
                ' Only names in tConfNames are considered, and the active one is skipped, so the
                ' configuration being kept is never deleted.
                If SupprModel.GetActiveConfiguration().Name <> tConfNames(i) Then
                    swConfig = SupprModel.GetConfigurationByName(tConfNames(i))
                    ' A configuration already gone, such as one removed along with an earlier
                    ' deletion, is skipped instead of deleted again.
                    If Not swConfig Is Nothing Then
                        bDelete = SupprModel.DeleteConfiguration2(tConfNames(i))
                    End If
                End If
            Next
            ' bDelete holds only the outcome of the last attempted deletion, and it stays False
            ' when nothing was attempted, for example with a single configuration.
            If bDelete = False Then
                Log(vbTab & "Suppression de toutes les configurations : échouée")
            Else
                Log(vbTab & "Suppression de toutes les configurations : réussie")
            End If
            'Suppression du tableau de configuration
            SupprModel.DeleteDesignTable()
            'bBoucle doit être à True pour ne pas continuer la boucle, à False pour continuer la boucle
            If chkSuppr.Checked = True Then 'Si la suppression des fonctions est demandée
                bBoucle = False
            Else 'Et inversement
                bBoucle = True
            End If
            Dim compteur As Integer = 0
            ' At most two passes run, because compteur reaches 2 after the second increment; when
            ' chkSuppr is unchecked bBoucle starts True and no pass runs.
            Do While bBoucle = False And compteur < 2
                compteur = compteur + 1 'Compteur à 0 puis à 1
                Select Case SupprModel.GetType
                    Case 1
                        Dim swFeat As Object = SupprModel.FirstFeature
                        SupprModel.ClearSelection()
                        ' For parts, bBoucle is set back to False whenever a suppressed feature is
                        ' found, so a second pass can catch features still suppressed after the
                        ' first deletion.
                        bBoucle = True
                        While Not swFeat Is Nothing
                            If swFeat.IsSuppressed Then
                                swFeat.Select(True)
                                'Sinon à l'inverse
                                bBoucle = False
                            End If
                            swFeat = swFeat.GetNextFeature()
                        End While
                    Case 2
                        ' For assemblies bBoucle is set True before the scan, so only one pass
                        ' runs, and the selection is not cleared first.
                        bBoucle = True
                        Dim swFeat As Object = SupprModel.FirstFeature
                        While Not swFeat Is Nothing
                            If swFeat.IsSuppressed Then
                                swFeat.Select(True)
                            End If
                            swFeat = swFeat.GetNextFeature()
                        End While
                End Select
                ' Deletion runs only when something is selected, so a document with no suppressed
                ' features is saved as it is.
                If SupprModel.SelectionManager.GetSelectedObjectCount >= 1 Then
                    Log("Suppression de toutes les fonctions à l'état supprimé...")
                    bRet2 = SupprModel.Extension.DeleteSelection2(2)
                    If bRet2 = False Then
                        Log(vbTab & "Suppression de toutes les fonctions à l'état supprimé : échouée")
                    Else
                        Log(vbTab & "Suppression de toutes les fonctions à l'état supprimé : réussie")
                    End If
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show("Erreur de SuppressFeature() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de SuppressFeature() : " & ex.Message)
        End Try
        Return bDelete
    End Function

    ''' <summary>
    ''' Opens the log in append mode on each call and prefixes the line with an HH:mm:ss time; a
    ''' failure shows a message box but is not logged, since that would call Log again.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        Dim w As System.IO.StreamWriter = Nothing
        Try
            '            File d'emplacement               Ajouter au fichier existant
            w = New System.IO.StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Log_Separer_Configuration.txt", True)
            w.WriteLine(DateTime.Now.ToString("HH:mm:ss") & vbTab & msg)
            w.Close()
        Catch ex As Exception
            MessageBox.Show("Erreur de Log() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If w IsNot Nothing Then
                w.Close()
                w = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Kills every running process whose name matches, with no exit check; the OK handler uses it
    ''' as the last step of aborting after a failed save.
    ''' </summary>
    Public Sub Kill_Process(ByVal processName As String)
        Try
            Dim myProcesses() As Process = Process.GetProcessesByName(processName)
            For Each myProcess As Process In myProcesses
                myProcess.Kill()
            Next
        Catch ex As Exception
            MessageBox.Show("Erreur de Kill_Process() : " & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log("Erreur de Kill_Process() : " & ex.Message)
        End Try
    End Sub


End Class
