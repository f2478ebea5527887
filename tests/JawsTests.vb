''' <summary>
''' Tests ChercheCheminJaws against a throwaway folder tree. Each instance gets a random temp root
''' holding a programme folder with App.jss and App.jsd, and XDG_CONFIG_HOME is pointed at that
''' root. Settings builds whatever language folders a test needs under the root, and Installe runs
''' the call while answering its dialogs. Each test then checks the sequence of dialogs and which
''' files ended up where.
''' </summary>
Public Class JawsTests
    ''' <summary>
    ''' Random per instance, so each test's files stay apart from those of other tests.
    ''' </summary>
    Private ReadOnly Racine As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Programme As String = Path.Combine(Racine, "programme")

    Public Sub New()
        Directory.CreateDirectory(Programme)
        File.WriteAllText(Path.Combine(Programme, "App.jss"), "jss")
        File.WriteAllText(Path.Combine(Programme, "App.jsd"), "jsd")
        ' The variable is process-wide, so each new instance overwrites it with its own root.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Racine)
    End Sub

    Private Function Settings(ByVal langue As String, Optional ByVal sous As String = "") As String
        ' CreateDirectory makes any missing parents and returns the folder even if it already
        ' exists. An empty sous adds no level, so Settings("fra") gives Racine\Freedom
        ' Scientific\jaws\2020\settings\fra.
        Return Directory.CreateDirectory(Path.Combine(Racine, sous, "Freedom Scientific", "jaws", "2020", "settings", langue)).FullName
    End Function

    ' Runs the install, answering each dialog as it opens: a message box is closed, the
    ' InputBox (the only one with a TextBox) gets reponse, or is cancelled when reponse is Nothing.
    ' Returns the dialogs seen, in order.
    Private Function Installe(ByVal reponse As String) As List(Of String)
        Dim vus As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs, and the modal dialogs shown
        ' during the call provide that loop.
        Dim minuterie As New Timer With {.Interval = 200}
        AddHandler minuterie.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    ' Setting DialogResult closes a modal form only after the tick returns, so
                    ' forms already answered are skipped rather than counted twice.
                    If Not f.Visible OrElse f.DialogResult <> DialogResult.None Then Continue For
                    Dim saisie = f.Controls.OfType(Of TextBox)().FirstOrDefault()
                    If saisie Is Nothing Then
                        vus.Add("message")
                        f.DialogResult = DialogResult.OK
                    Else
                        vus.Add("prompt")
                        saisie.Text = reponse
                        f.DialogResult = If(reponse Is Nothing, DialogResult.Cancel, DialogResult.OK)
                    End If
                    ' One dialog per tick.
                    Exit For
                Next
            End Sub
        minuterie.Start()
        ChercheCheminJaws("App", Programme & "\")
        minuterie.Dispose()
        Return vus
    End Function

    <Fact>
    Public Sub Installe_dans_fra_sans_ecraser_puis_s_arrete_si_la_saisie_est_annulee()
        Dim fra = Settings("fra")
        File.WriteAllText(Path.Combine(fra, "App.jsd"), "ancien")
        Assert.Equal({"message", "prompt"}, Installe(Nothing))
        Assert.Equal("jss", File.ReadAllText(Path.Combine(fra, "App.jss")))
        Assert.Equal("ancien", File.ReadAllText(Path.Combine(fra, "App.jsd")))
    End Sub

    <Fact>
    Public Sub Deja_installe_donne_un_message_et_aucune_saisie()
        Dim fra = Settings("fra")
        File.WriteAllText(Path.Combine(fra, "App.jss"), "jss")
        File.WriteAllText(Path.Combine(fra, "App.jsd"), "jsd")
        Assert.Equal({"message"}, Installe("ignoré"))
    End Sub

    <Fact>
    Public Sub Copie_aussi_dans_le_dossier_tape_s_il_existe()
        Dim fra = Settings("fra")
        Dim tape = Directory.CreateDirectory(Path.Combine(Racine, "tape")).FullName
        Assert.Equal({"message", "prompt"}, Installe(tape & "\"))
        Assert.Equal("jss", File.ReadAllText(Path.Combine(tape, "App.jss")))
        Assert.Equal("jsd", File.ReadAllText(Path.Combine(tape, "App.jsd")))

        ' Emptying fra again keeps the second run from finding the files it just installed and
        ' stopping at the already-installed message.
        Directory.Delete(fra, True)
        Settings("fra")
        Dim inconnu = Path.Combine(Racine, "inconnu")
        Assert.Equal({"message", "prompt", "message"}, Installe(inconnu))
        Assert.False(Directory.Exists(inconnu))
    End Sub

    <Fact>
    Public Sub Installe_dans_frc_sans_dossier_fra_puis_sous_Roaming()
        Dim frc = Settings("frc")
        Assert.Equal({"message", "prompt"}, Installe(Nothing))
        Assert.Equal("jss", File.ReadAllText(Path.Combine(frc, "App.jss")))

        ' Removing the whole tree leaves the Roaming folder as the only settings folder.
        Directory.Delete(Path.Combine(Racine, "Freedom Scientific"), True)
        Dim roaming = Settings("fra", "Roaming")
        Assert.Equal({"message", "prompt"}, Installe(Nothing))
        Assert.Equal("jsd", File.ReadAllText(Path.Combine(roaming, "App.jsd")))
    End Sub
End Class
