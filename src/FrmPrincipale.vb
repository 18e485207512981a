Public Class FrmPrincipale

    Public Sub New()
        MyBase.New()


        'REMARQUE : l'appel de la procédure suivante est requis par le Concepteur Windows Form
        InitializeComponent()

        ' The icon is set after InitializeComponent so that it replaces the icon the designer
        ' loads from resources; IconeSuiteEntreprise is only filled in when Logo.gestionLogo has
        ' loaded it, and otherwise the designer's icon stays.
        If Logo.IconeSuiteEntreprise IsNot Nothing Then Me.Icon = Logo.IconeSuiteEntreprise

    End Sub

    ''' <summary>
    ''' Once this is True, every later tick returns at once, so the replacement below runs at most
    ''' once even though Timer1 keeps firing.
    ''' </summary>
    Public blnArretTimer1 As Boolean = False
    Public Nb_Essais As Integer = 0

    ''' <summary>
    ''' Runs every 1000 ms, as set in the designer. While the named mutex is held elsewhere, the
    ''' tick counts the try, adds a waiting dot and returns. When the mutex is free, or after more
    ''' than 6000 tries, it replaces TurboMAJv2.exe with the new copy and writes the settings.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                            Handles Timer1.Tick
        If Me.blnArretTimer1 Then Exit Sub

        Dim Instance As ClsGestionProcessus
        ' Creating the instance does not take the mutex; only IsRunning tries to acquire it, and
        ' only Dispose releases it.
        Instance = New ClsGestionProcessus("{TurboUpdate - GarbeRo}")

        Try
            If Instance.IsRunning() Then
                Nb_Essais += 1
                If (Nb_Essais Mod 10 = 0) Then
                    Me.ListBox1.Items(0) = "Attente de la fermeture du module TurboUpdate v2"
                End If
                Me.ListBox1.Items(0) &= "."
                System.Windows.Forms.Application.DoEvents()
                ' At one tick a second, 6000 ticks is about 100 minutes. Past that limit the
                ' replacement goes ahead even if the mutex is still held.
                If Nb_Essais > 6000 Then
                    blnArretTimer1 = True
                Else
                    Exit Sub
                End If
            Else
                Me.blnArretTimer1 = True
            End If

            ' This is set before any file work, so a tick that fires during the DoEvents calls
            ' below exits instead of starting a second copy.
            blnArretTimer1 = True
            ' Chemin de l'éxécutable à mettre à jour
            Dim CheminExe As String = System.Windows.Forms.Application.StartupPath & "\"
            ' The new executable is taken from TurboUpdate\<Version>\ under the startup folder;
            ' with no command-line argument, Version is "0".
            Dim strExeRealName = CheminExe & "TurboUpdate\" & Divers.Version & "\TurboMAJv2.exe"
            Dim strExeName = CheminExe & "TurboMAJv2.exe"
            Dim strExeCopy = CheminExe & "TurboUpdate\" & Divers.Version & "\TurboMAJv2.exe.old"
            If Not System.IO.File.Exists(strExeRealName) Then
                MessageBox.Show(Me, "Le fichier de mise à jour " & strExeRealName & " est introuvable. La mise à jour est annulée")
                End
            End If

            ' On controle l'existence du répertoire de sauvegarde des fichiers compilés !
            If Not System.IO.Directory.Exists(CheminExe & "TurboUpdate\" & Divers.Version & "\") Then _
            System.IO.Directory.CreateDirectory(CheminExe & "TurboUpdate\" & Divers.Version & "\")


            ' Copie de l'executable actuel dans le répertoire backup
            If System.IO.File.Exists(strExeCopy) Then System.IO.File.Delete(strExeCopy)
            Me.ListBox1.Items.Add("Sauvegarde de l'ancienne version")
            System.Windows.Forms.Application.DoEvents()

            ' The backup is made before the delete. If the current executable is missing, the
            ' process ends before anything is removed.
            If System.IO.File.Exists(strExeName) Then
                FileCopy(strExeName, strExeCopy)
            Else
                MsgBox("Le fichier TurboMAJv2.exe est introuvable.")
                End
            End If
            System.IO.File.Delete(strExeName)

            Me.ListBox1.Items.Add("Mise à jour de TurboMAJ")
            System.Windows.Forms.Application.DoEvents()

            ' File.Move throws if the destination exists, which is why the old file is deleted
            ' first.
            System.IO.File.Move(strExeRealName, strExeName)

            MsgBox("La mise à jour est terminée")
            ' NumVersion is only written when a version argument was given, while both counters
            ' below are always reset to 0.
            If Divers.Version <> "0" Then Divers.EcrireFichierINI(Divers.IniFile, "GENERAL", "NumVersion", Divers.Version)

            Divers.EcrireFichierINI(Divers.IniFile, "GENERAL", "InstallationMAJ", "0")
            Divers.EcrireFichierINI(Divers.IniFile, "GENERAL", "NBEssaisMAJ", "0")

            End

        Catch oException As Exception
            ' Once blnArretTimer1 is set no later tick retries, so a failed file step is shown and
            ' ends the program, as the checks above do.
            If blnArretTimer1 Then
                MsgBox("La mise à jour a échoué : " & oException.Message)
                End
            End If
        Finally
            Instance.Dispose()
        End Try
    End Sub

    Private Sub FrmPrincipale_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub FrmPrincipale_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stopping the timer keeps a tick from running while the form closes.
        Timer1.Stop()
    End Sub
End Class
