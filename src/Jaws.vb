''' <summary>
''' Installs a set of script files kept beside the program into a per-user settings folder.
''' ChercheCheminJaws picks that folder from a vendor directory under the roaming application data,
''' or uses a fixed fallback path, stores it in the module-level CheminJaws, and then hands off to
''' RangeScript. RangeScript copies each missing file, and if anything was copied it asks the user
''' for another folder and copies there once more.
''' </summary>
Module Jaws
    Dim CheminJaws As String
    Public Sub ChercheCheminJaws(ByVal NomScript As String, ByVal chemin_exe As String)
        Try
            Dim Dossier As String
            Dim Dossiers() As String
            Dim NumDoss As String
            Dim emplacementjaws As String
            NumDoss = ""
            ' The ApplicationData folder is tried first, then the same path with an extra
            ' "\Roaming" segment; if neither exists, the fixed fallback is used.
            emplacementjaws = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Freedom Scientific\jaws\"
            If Not IO.Directory.Exists(emplacementjaws) Then
                'essaie vista
                emplacementjaws = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Roaming\Freedom Scientific\jaws\"
                If Not IO.Directory.Exists(emplacementjaws) Then
                    GoTo Non_Reconnu
                End If
            End If
            'on suppose qu'il y a un seul dossier
            Dossiers = IO.Directory.GetDirectories(emplacementjaws)
            ' Only the last entry returned by GetDirectories is kept, so with several subfolders
            ' the choice follows enumeration order; with none, NumDoss stays empty.
            For Each Dossier In Dossiers
                NumDoss = Dossier
            Next
            ' The "fra" subfolder is preferred over "frc"; if both are missing, control jumps to
            ' the fallback.
            CheminJaws = ajoutbackslash(NumDoss) & "settings\fra"
            If Not IO.Directory.Exists(CheminJaws) Then
                CheminJaws = ajoutbackslash(NumDoss) & "settings\frc"
                If Not IO.Directory.Exists(CheminJaws) Then
                    GoTo Non_Reconnu
                End If
            End If
            GoTo Range
Non_Reconnu:

            CheminJaws = ("C:\JAWS\settings\fra")
' Both the detected folder and the fallback reach this call with CheminJaws already set.
Range:     RangeScript(NomScript, chemin_exe)

        Catch ex As Exception
            MsgBox("Erreur dans jaws: " & ex.Message)
        End Try
    End Sub
    Private Sub RangeScript(ByVal nom As String, ByVal chemin_exe As String)
        Try
            Dim Emplacement As String
            Dim Dest As String
            Dim Extensions() As String
            Dim i As Integer
            Extensions = {"jcf", "jdf", "jkm", "jsb", "jsd", "jss"}
            Dim dejaInstalle As Boolean = True
            Dim trouve As Boolean = False
            Dim premierPassage As Boolean = True
            Dim chemin_script As String
            Do
                For i = 0 To Extensions.Length - 1
                    ' chemin_exe is joined with no separator, so it must already end with a
                    ' backslash.
                    Emplacement = chemin_exe & nom & "." & Extensions(i)
                    If System.IO.File.Exists(Emplacement) Then
                        trouve = True
                        Dest = ajoutbackslash(CheminJaws) & nom & "." & Extensions(i)
                        ' Existing files are never overwritten. dejaInstalle stays True only when nothing
                        ' was copied; with no file beside the program, trouve stays False.
                        If Not System.IO.File.Exists(Dest) Then
                            System.IO.File.Copy(Emplacement, Dest)
                            dejaInstalle = False
                        End If
                    End If
                Next
                ' The second pass ends here whatever it found, so the loop runs at most twice.
                If premierPassage = False Then Exit Sub
                If Not trouve Then
                    MsgBox("le script de jaws est introuvable")
                    Exit Sub
                End If
                If dejaInstalle Then
                    MsgBox("le script de jaws est déja installé")
                    Exit Sub
                End If
                MessageBox.Show("Le script de jaws pour les messages peut-être remplacé par une voix choisie dans le menu voix")
                ' The current folder is offered as the default; Cancel returns an empty string,
                ' which stops the install.
                chemin_script = InputBox("Chemin des scripts de jaws", "", CheminJaws)
                If chemin_script = "" Then Exit Sub
                chemin_script = Sansbackslash(chemin_script)
                If IO.Directory.Exists(chemin_script) = False Then
                    System.Windows.Forms.MessageBox.Show("chemin inconnu")
                    Exit Sub
                End If
                ' Clearing premierPassage makes the next pass copy into the chosen folder and then
                ' exit.
                CheminJaws = ajoutbackslash(chemin_script)
                premierPassage = False
            Loop
        Catch ex As Exception
            MsgBox("Erreur dans RangeScript: " & ex.Message)
        End Try
    End Sub

    Private Function ajoutbackslash(ByVal nom As String) As String
        ' Example: "C:\a" becomes "C:\a\"; a path that already ends in a backslash is returned
        ' unchanged.
        If nom.EndsWith("\") = False Then nom = nom & "\"
        Return nom
    End Function
    Private Function Sansbackslash(ByVal nom As String) As String
        ' Only one trailing backslash is removed, and empty input comes back empty.
        If nom.Length > 0 Then
            If nom.EndsWith("\") Then
                nom = nom.Substring(0, nom.Length - 1)
            End If
        Else
            nom = ""
        End If
        Return nom
    End Function
End Module
