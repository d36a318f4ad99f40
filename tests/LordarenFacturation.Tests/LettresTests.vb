''' <summary>
''' Tests the letter-style editions through the command line: the cheque return letter with its
''' non-response listing, replies and reminders, then the title detail, the CVO abandonment letter,
''' the butcher order form, and the direct-debit membership and amendment. Each test starts from the
''' Exemple data and alters rows with Executer to set up a case. Reminder tests backdate the
''' follow-up row so that the edition counts as old enough to be chased.
''' </summary>
Public Class LettresTests
    Inherits Base

    ''' <summary>
    ''' Each test instance reloads the sample data.
    ''' </summary>
    Public Sub New()
        Exemple()
    End Sub

    <Fact>
    Public Sub LettreRenvoiCheque_ReponseNonReponsesEtRelance()
        Dim r = Lancer("editer", "LettreRenvoiChequeQuarelia", "2013", "Normal", "1")
        ' 38.40 matches the total of invoice 1.
        Assert.Contains("Montant : 38.40 €", Documents(r.Sortie).Single())
        Dim histo As String = Historique(r.Sortie)
        Assert.Contains($"Historique {histo} (facture 1)", Lancer("non-reponses", "LettreRenvoiChequeQuarelia", "2013", "--departement", "67").Sortie)
        ' Just after the edition, relancer with argument 30 produces no letter.
        Assert.Empty(Documents(Lancer("relancer", "LettreRenvoiChequeQuarelia", "2013", "30").Sortie))

        Executer($"UPDATE EDIT_HISTO_SUIVI SET DateHeureEdition = '2013-03-10 09:00:00' WHERE IdEditHisto = {histo}")
        r = Lancer("relancer", "LettreRenvoiChequeQuarelia", "2013", "30")
        Assert.Single(Documents(r.Sortie))
        ' After backdating, one reminder is printed and the history then lists rank 0 and rank 1.
        Assert.Contains($"Historique {histo} (facture 1) : rang 0 le", r.Sortie)
        Assert.Contains(", rang 1 le", r.Sortie)
    End Sub

    <Fact>
    Public Sub Regles_ReponsesEtRelances()
        Dim histo As String = Historique(Lancer("editer", "LettreRenvoiChequeQuarelia", "2013", "Normal", "1").Sortie)
        Executer($"UPDATE EDIT_HISTO_SUIVI SET DateHeureEdition = '2013-03-10 09:00:00' WHERE IdEditHisto = {histo}")
        ' The department 68 filter leaves out a letter listed under 67.
        Assert.DoesNotContain("Historique", Lancer("non-reponses", "LettreRenvoiChequeQuarelia", "2013", "--departement", "68").Sortie)
        ' Recording an ACCORD reply removes the letter from both the non-response listing and
        ' relancer.
        Assert.Contains("réponse ACCORD", Lancer("reponse", "LettreRenvoiChequeQuarelia", histo, "ACCORD").Sortie)
        Assert.DoesNotContain("Historique", Lancer("non-reponses", "LettreRenvoiChequeQuarelia", "2013").Sortie)
        Assert.Empty(Documents(Lancer("relancer", "LettreRenvoiChequeQuarelia", "2013", "30").Sortie))
        ' An unknown history id makes reponse exit with code 2.
        Assert.Equal(2, Lancer("reponse", "LettreRenvoiChequeQuarelia", "999", "ACCORD").Code)
    End Sub

    <Fact>
    Public Sub DetailTitre_CopieDuTitreDesFacturesFacturees()
        Executer("UPDATE FACTURE_ARTICLE SET Observations = 'Lot 5' WHERE IdFacture = 5")
        Dim doc As String = Documents(Lancer("editer", "DetailTitre", "2013", "Normal", "5", "1").Sortie).Single()
        ' The line amount is 20 × 3.20 = 64.00.
        Assert.Contains("20 | Boucle électronique" & vbLf & "(Lot 5)", doc)
        Assert.Contains("NumTitreComplet : 2013/T000043", doc)
        Assert.Contains("NumDemFact : DF 000012", doc)
        Assert.Contains("Total TTC | 76.80 €", doc)
        ' Without the second argument, invoice 5 yields no detail.
        Assert.Empty(Documents(Lancer("editer", "DetailTitre", "2013", "Normal", "5").Sortie))
    End Sub

    <Fact>
    Public Sub LettreAbandonCvo_LettreEtAppelDeTransfert()
        ' Splitting the single document on the marker puts the letter in piece 1 and the transfer
        ' call in piece 2.
        Dim docs() As String = Documents(Lancer("editer", "LettreAbandonCvo", "2011", "Normal", "6", "7").Sortie).Single().Split("===== ")
        Assert.Contains("MontantCot : 110.40 €", docs(1))
        Assert.Contains($"DtEnvoiInit : {New Date(2011, 2, 15).ToShortDateString()}", docs(1))
        Assert.Contains("NbRappel : 2", docs(1))
        ' NbRappel 2 matches the two listed reminder dates.
        Assert.Contains($"DatesRappel : {New Date(2011, 4, 15).ToShortDateString()}, {New Date(2011, 6, 15).ToShortDateString()}", docs(1))
        Assert.Contains("Espece1 : Bovins (Forfait)", docs(2))
        Assert.Contains("1 | C.V.O transférée à l'A.T.M" & vbLf & "(Transfert 2011) | 12.00 € | 12.00 € | 2", docs(2))
        Assert.Contains("Total TTC | 110.40 €", docs(2))

        Executer("UPDATE FACTURE SET Annee = 2010 WHERE IdFacture = 6; UPDATE TYPE_COTISATION SET Campagne = 2010 WHERE IdTypeCotisation = 2")
        Executer("UPDATE FACTURE_ARTICLE SET IdTarifArticle = 7 WHERE IdFacture = 6 AND Ligne = 1")
        ' Moving invoice 6 to 2010 and changing its tariff article leaves nothing to print.
        Assert.Empty(Documents(Lancer("editer", "LettreAbandonCvo", "2010", "Normal", "6").Sortie))
    End Sub

    <Fact>
    Public Sub BonCommandeChevillot_IndicatifEtQuantites()
        ' Orders 4 and 5 are merged into one form, and an item with no quantity prints empty.
        Dim doc As String = Documents(Lancer("editer", "PorcinBonCommandeChevillot", "2013", "Normal", "4", "5").Sortie).Single()
        Assert.Contains("IndMarquage4 : FR 67AKX", doc)
        Assert.Contains("BOUCLE_100 : 5", doc)
        Assert.Contains("ENCRE_1L : 1", doc)
        Assert.Contains("PINCE_TAGG : " & Environment.NewLine, doc)
        ' Order 5 on its own prints no text naming it.
        Assert.DoesNotContain("commande 5", Lancer("editer", "PorcinBonCommandeChevillot", "2013", "Normal", "5").Sortie)
    End Sub

    <Fact>
    Public Sub AdhesionPrelevement_DossierAuClientSeulement()
        Dim doc As String = Documents(Lancer("editer", "AdhesionPrelevementAutoQuarelia", "2013", "Normal", "67000001", "90000001/2").Sortie).Single()
        Assert.Contains("NomEleveur : EARL DU TILLEUL (comptabilité)", doc)
        Assert.Contains("NumDetenteur : FR 67000001", doc)
        Assert.Contains("Explications : ", doc)
    End Sub

    <Fact>
    Public Sub AvenantPrelevement_AdhesionActiveSeulement()
        Dim doc As String = Documents(Lancer("editer", "AvenantPrelevementAutoQuarelia", "2013", "Normal", "1", "3").Sortie).Single()
        Assert.Contains("RIB : 12345 67890 00011122233 44", doc)
        Assert.Contains("NomBanque : Crédit Exemple Obernai", doc)
        Assert.Contains("Cheptel3 : 67000001", doc)
        ' Splitting on the marker and halving the piece count gives 3.
        Assert.Equal(3, doc.Split("=====").Length \ 2)
    End Sub

End Class
