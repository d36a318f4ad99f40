Public Class ArchivesTests
    Inherits Base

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
    Public Sub Reimpression_DuCourrierArchiveDuCheptel()
        Assert.Equal("===== Ovins/Caprins - Bon de commande (BS) =====" & Environment.NewLine & "Bon de commande ovins/caprins (BS) - cheptel 67000001 - 20 boucles BS" & Environment.NewLine,
                     Documents(Lancer("reediter", "OvinCaprinBonCommandeBS", "200", "Reedition").Sortie).Single())
        Assert.Contains("nouveau détenteur bovin - cheptel 68000002", Documents(Lancer("reediter", "BovinsBonCommandePretabule", "201", "Reedition").Sortie).Single())
        Executer("UPDATE EDIT_HISTO SET CodeModele = 21002 WHERE IdEditHisto = 202")
        Assert.Contains("nouvelle adhésion C.P.B", Documents(Lancer("reediter", "OvinCaprinBonCommandePT", "202", "Reedition").Sortie).Single())

        Executer("UPDATE EDIT_HISTO SET Annee = 2009 WHERE IdEditHisto = 100")
        Dim r = Lancer("reediter", "CourrierNouvelleAdhesionCpb", "100", "Reedition")
        Assert.Equal(2, r.Code)
        Assert.Contains("EditHistoElevage", r.Erreurs)
        Assert.Equal(2, Lancer("reediter", "CourrierNouvelleAdhesionCpb", "200", "Reedition").Code)
    End Sub

End Class
