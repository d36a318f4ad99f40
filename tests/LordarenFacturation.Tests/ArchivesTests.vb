''' <summary>
''' Checks the archived letter models by calling the program's entry point through Lancer on the
''' example data. The editions listing must show each model with its code, title, year range and
''' "hors liste" mark. Reprinting a history entry must fill the letter model with the herd data read
''' at reprint time. Some history entries must be refused. Each test starts from its own new
''' database.
''' </summary>
Public Class ArchivesTests
    Inherits Base

    ''' <summary>
    ''' Loads the example data into the database that Base's constructor has just created; the
    ''' history numbers 100 and 200 to 202 used below come from it.
    ''' </summary>
    Public Sub New()
        Exemple()
    End Sub

    <Fact>
    Public Sub Editions_ListeLesCourriersArchives()
        Dim sortie As String = Lancer("editions").Sortie
        Assert.Contains("OvinCaprinBonCommandeBS | 21005 | Ovins/Caprins - Bon de commande (BS) | 2009-2009 | hors liste", sortie)
        Assert.Contains("CourrierRetourEnregistrementCheptelQuarelia | 29001 | Cheptel - Courrier retour d'enregistrement | 2009-2009 | hors liste", sortie)
        Assert.Contains("PorcinBonCommandeEleveur | 22001 |", sortie)
    End Sub

    <Fact>
    Public Sub Reimpression_DuCheptelDansLeModeleDuCourrier()
        Assert.Equal(String.Join(Environment.NewLine, "===== Ovins/Caprins - Bon de commande (BS) =====", "Ovins/Caprins - Bon de commande (BS)", "Cheptel : 67000001",
                                 "NomEleveur : EARL DU TILLEUL", "Adresse : 3 rue des Tilleuls", "CPVille : 67210 OBERNAI", $"DtEdition : {New Date(2009, 3, 2).ToShortDateString()}", ""),
                     Documents(Lancer("reediter", "OvinCaprinBonCommandeBS", "200", "Reedition").Sortie).Single())
        Assert.Contains("C.P.B - Courrier pour nouvelle adhésion CPB" & Environment.NewLine & "Cheptel : 67000001",
                        Documents(Lancer("reediter", "CourrierNouvelleAdhesionCpb", "202", "Reedition").Sortie).Single())
        ' The reprint reads the active TIERS row when it runs, so renaming the holder of 68000002
        ' must show up in the printed NomEleveur.
        Executer("UPDATE TIERS SET Destinataire1 = 'GAEC DU PRE FLEURI' WHERE Numero = '68000002' AND DateFinActivite IS NULL")
        Assert.Contains("Cheptel : 68000002" & Environment.NewLine & "NomEleveur : GAEC DU PRE FLEURI" & Environment.NewLine & "Adresse : 1 place de la Mairie",
                        Documents(Lancer("reediter", "BovinsBonCommandePretabule", "201", "Reedition").Sortie).Single())
    End Sub

    <Fact>
    Public Sub Regles_HistoriquesRefuses()
        ' Reprinting history 200 under a different model is refused on the error output, and no
        ' document is expected.
        Assert.Contains("n'est pas un courrier 20201", Lancer("reediter", "CourrierNouvelleAdhesionCpb", "200", "Reedition").Erreurs)
        ' Moving history 100 to 2009 makes the reprint fail with exit code 2 and an error naming
        ' EditHistoElevage.
        Executer("UPDATE EDIT_HISTO SET Annee = 2009 WHERE IdEditHisto = 100")
        Dim r = Lancer("reediter", "CourrierNouvelleAdhesionCpb", "100", "Reedition")
        Assert.Equal(2, r.Code)
        Assert.Contains("EditHistoElevage", r.Erreurs)
        ' Once the holder's activity has an end date, the same reprint that succeeded before
        ' reports that the herd no longer exists.
        Executer("UPDATE TIERS SET DateFinActivite = '2012-12-31' WHERE Numero = '67000001'")
        Assert.Contains("n'existe plus", Lancer("reediter", "OvinCaprinBonCommandeBS", "200", "Reedition").Erreurs)
    End Sub

End Class
