''' <summary>
''' Holds the branding icon, images and web address that are shared across the application, all
''' loaded from the startup folder.
''' </summary>
Module Logo
    Public IconeSuiteEntreprise As System.Drawing.Icon = Nothing
    Public LogoSuiteEntreprise As System.Drawing.Image = Nothing
    Public LogoBandeau As System.Drawing.Image = Nothing
    Public LogoLancement As System.Drawing.Image = Nothing
    ''' <summary>
    ''' The logo package number read from logo.ini; it selects which resource names gestionLogo
    ''' loads.
    ''' </summary>
    Public gintLogoPackage As Integer = 0
    Public gstrAdresseWeb As String = ""

    ''' <summary>
    ''' Reads logo.ini, then loads four entries from the file-based resource set "images" in the
    ''' startup folder. Any exception is caught, so fields not yet assigned keep their previous
    ''' values, which are Nothing on first use.
    ''' </summary>
    Public Sub gestionLogo()
        Try
            'récupération du flag de logo de la Société
            LireFichierIniLogo()

            'gestion des logos à utiliser de la banque
            Dim imageResMgr As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager("images", System.Windows.Forms.Application.StartupPath, Nothing)

            Dim nomIconeGC As String = Nothing
            Dim nomLogoAccueil As String = Nothing
            Dim nomLogoLancement As String = Nothing
            Dim nomLogoBandeau As String = Nothing

            ' For example, 3 gives "Icone0332" and "accueil_logo_03", and 12 gives "Icone1232" and
            ' "bandeau_12". A negative number falls through to the "00" names.
            Select Case gintLogoPackage
                Case 0 To 9
                    nomIconeGC = "Icone0" & gintLogoPackage.ToString & "32"
                    nomLogoAccueil = "accueil_logo_0" & gintLogoPackage.ToString
                    nomLogoLancement = "_accueil_logo_0" & gintLogoPackage.ToString
                    nomLogoBandeau = "bandeau_0" & gintLogoPackage.ToString
                Case Is >= 10
                    nomIconeGC = "Icone" & gintLogoPackage.ToString & "32"
                    nomLogoAccueil = "accueil_logo_" & gintLogoPackage.ToString
                    nomLogoLancement = "_accueil_logo_" & gintLogoPackage.ToString
                    nomLogoBandeau = "bandeau_" & gintLogoPackage.ToString
                Case Else
                    ' on récupère l'identifiant de la Société pour charger le bon logo
                    nomIconeGC = "Icone0032"
                    nomLogoAccueil = "accueil_logo_00"
                    nomLogoLancement = "_accueil_logo_00"
                    nomLogoBandeau = "bandeau_00"
            End Select
            ' GetObject returns Nothing for a missing name, and DirectCast passes Nothing through.
            ' A wrong type throws InvalidCastException, and the later fields are then left
            ' untouched.
            IconeSuiteEntreprise = DirectCast(imageResMgr.GetObject(nomIconeGC), System.Drawing.Icon)
            LogoSuiteEntreprise = DirectCast(imageResMgr.GetObject(nomLogoAccueil), System.Drawing.Image)
            LogoLancement = DirectCast(imageResMgr.GetObject(nomLogoLancement), System.Drawing.Image)
            LogoBandeau = DirectCast(imageResMgr.GetObject(nomLogoBandeau), System.Drawing.Image)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A non-numeric Logo value makes CInt throw; when this is called from gestionLogo, that Catch
    ''' absorbs it before any image is loaded.
    ''' </summary>
    Public Sub LireFichierIniLogo()
        Dim strCheminIni As String = System.Windows.Forms.Application.StartupPath & "\logo.ini"

        ' Chargement du logo
        gintLogoPackage = CInt(LireFichierINI(strCheminIni, "LOGO", "Logo", "0"))

        ' Chargement de l'adresse web
        gstrAdresseWeb = LireFichierINI(strCheminIni, "LOGO", "AdresseWeb", "")
        ' On affecte l'adresse par défaut
        If gstrAdresseWeb = "" OrElse gstrAdresseWeb = "-1" Then gstrAdresseWeb = "http://www.societe.example"
    End Sub
End Module
