Imports System.IO
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.Publipostages.Quarelia
Imports Lordaren.Facturation.Objets

''' <summary>
''' Exercises the billing editions end to end, both through the command-line entry Lancer and by
''' driving edition objects directly. Each test starts from the sample data loaded by Exemple and
''' edits rows with Executer. It then runs a command and checks the printed text through Documents,
''' the history id through Historique, and table contents through Lire. Order inside a test matters:
''' a first Normal edition writes history, which later Normal runs, reprints and date checks depend
''' on. Other tests check which invoices each edition accepts, how ranks and year ranges are
''' enforced, and how order forms are validated, saved and mapped to their editions.
''' </summary>
Public Class EditionTests
    Inherits Base

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test begins from freshly loaded sample
    ''' data.
    ''' </summary>
    Public Sub New()
        Exemple()
    End Sub


    <Fact>
    Public Sub Editions_ListeLesEditionsAvecLeurModeleEtLeursAnnees()
        Dim r = Lancer("editions")
        Assert.Contains("RecuBovin | 20103 | Reçu - Bovins | 2009-2013 | hors liste", r.Sortie)
        Assert.Contains("AvisPrelevementAutoCotisationBovine | 20105 | Avis de prélèvement - Cotisation Bovins | 2010-2013 | hors liste", r.Sortie)
    End Sub

    <Fact>
    Public Sub Recu_ImprimeUneFoisPuisSeReimprimeDepuisLHistoriqueALaPremiereDate()
        Dim premiere = Lancer("editer", "RecuBovin", "2013", "Normal", "1")
        Dim doc As String = Documents(premiere.Sortie).Single()
        Dim histo As String = Historique(premiere.Sortie)
        Assert.Contains("NumRecu : CRAEL/2013/000015", doc)
        ' Documents text may carry CR characters, so they are stripped before matching the
        ' vbLf-joined expectation.
        Assert.Contains("NomEleveur : EARL DU TILLEUL - M. HOFFMANN" & vbLf & "Adresse : Ferme du Tilleul, Lieu-dit Bruch", doc.Replace(vbCr, ""))
        Assert.Contains($"DtPaiement : {New DateOnly(2013, 3, 5).ToShortDateString()}" & vbLf & "ModePaiement : Chèque", doc.Replace(vbCr, ""))
        ' The line amount is 10 × 3.20 = 32.00.
        Assert.Contains("10 | Boucle électronique" & vbLf & "(Lot de mars) | 3.20 € | 32.00 € | 2", doc)
        Assert.Contains("Total TTC | 38.40 €", doc)

        ' A second Normal edition of the same invoice prints nothing, since the first one already
        ' wrote history.
        Assert.Empty(Documents(Lancer("editer", "RecuBovin", "2013", "Normal", "1").Sortie))
        ' Backdating the history row shows that a reprint prints the stored first edition date, 10
        ' March 2013, not the date of the run.
        Executer($"UPDATE EDIT_HISTO_SUIVI SET DateHeureEdition = '2013-03-10 09:00:00' WHERE IdEditHisto = {histo}")
        Dim r = Lancer("reediter", "RecuBovin", histo, "Reedition")
        Assert.Contains($"DtEdition : {New Date(2013, 3, 10).ToShortDateString()}", Documents(r.Sortie).Single())
        ' The reprint must leave exactly one follow-up row for this history.
        Assert.Equal(1, Lire($"SELECT * FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = {histo}").Rows.Count)
    End Sub

    <Fact>
    Public Sub AvisPrelevement_ModeleSimpleOuRemiseAvecLeControleurLaitier()
        ' Invoices 2 and 3 give two notices: the first uses the simple template with no discount,
        ' the second the discount template.
        Dim docs() As String = Documents(Lancer("editer", "AvisPrelevementAutoControleLaitier", "2013", "Normal", "2", "3").Sortie)
        Assert.Equal(2, docs.Length)
        Assert.StartsWith("===== Avis de pr", docs(0))
        Assert.DoesNotContain("Remise", docs(0))
        Assert.Contains("ControleurLaitier : Votre contr", docs(0))
        Assert.Contains("S12 - M. DUPONT", docs(0))
        Assert.Contains("TypeAvis : Contrôle laitier - 2013-03", docs(0))
        Assert.Contains("InfoBanque : Crédit Exemple Obernai", docs(0))
        ' 37.50 at 5.50 % gives 2.0625 of tax, printed as 2.06.
        Assert.Contains("1 | 37.50 € | 5.50 % | 2.06 €", docs(0))
        Assert.Contains("Remise : Remise 3.00 %", docs(1))
        ' A 3 % discount on 12.50 gives 12.125, and 2.50 × 12.125 = 30.3125, printed as 30.31.
        Assert.Contains("2.50 | Passage du contrôleur | 12.50 € | 12.125 € | 30.31 € | 1", docs(1))
        Assert.Single(Lire("SELECT * FROM EDIT_HISTO WHERE TypeDocument = 2 AND TypeLien = 'Facture' AND IdLien = '3'").Rows)

        ' Outside the C.L category, the observations go on a second line under the label.
        Executer("UPDATE FACTURE_ARTICLE SET Observations = 'Lot 4' WHERE IdFacture = 4")
        Dim r = Lancer("editer", "AvisPrelevementAutoBovin", "2013", "Normal", "4")
        ' 78.400 is 80.00 less 2 %.
        Assert.Contains("1 | Cotisation de base" & vbLf & "(Lot 4) | 80.00 € | 78.400 €", Documents(r.Sortie).Single())
        Executer("UPDATE FACTURE SET TauxRemiseFacture = 0 WHERE IdFacture = 4")
        Dim histo As String = Historique(r.Sortie)
        ' After the discount is set to 0, the reprint shows 80.00, so a reprint recomputes from
        ' the current invoice rows.
        Assert.Contains("1 | Cotisation de base" & vbLf & "(Lot 4) | 80.00 € | 80.00 €", Documents(Lancer("reediter", "AvisPrelevementAutoBovin", histo, "Reedition").Sortie).Single())
    End Sub

    <Fact>
    Public Sub AvisPrelevementCotisation_ParCotisationOuParFacture()
        Executer("UPDATE FACTURE_ARTICLE SET Observations = 'Lot 4' WHERE IdFacture = 4")
        ' Invoice 4 prints only with the --facture option; without it the command gives no
        ' document.
        Dim doc As String = Documents(Lancer("editer", "AvisPrelevementAutoCotisationBovine", "2013", "Normal", "4", "--facture").Sortie).Single()
        Assert.Contains("TypeAvis : Cotisation bovine - Campagne 2013", doc)
        Assert.Contains("Cotisation de base" & vbLf & "(Lot 4)", doc)
        Assert.Empty(Documents(Lancer("editer", "AvisPrelevementAutoCotisationBovine", "2013", "Normal", "4").Sortie))

        ' Adding invoice 4 directly to the per-contribution object leaves Elements empty, as the
        ' command does without --facture.
        Dim avis As New AvisPrelevementAutoCotisationOC(Nothing, New Annee(2013))
        avis.AjouterElement(Facture.Load(4))
        Assert.Empty(avis.Elements)
    End Sub

    <Fact>
    Public Sub Regles_ValiditeDesElementsParEdition()
        ' AjouterElement drops invoices that do not fit the edition and does not throw.
        Dim recus As New RecuControleLaitier(Nothing, New Annee(2013))
        recus.AjouterElement(Facture.Load(2))
        Assert.Empty(recus.Elements)
        Dim recusBovins As New RecuBovin(Nothing, New Annee(2012))
        recusBovins.AjouterElement(Facture.Load(1))
        Assert.Empty(recusBovins.Elements)
        Dim ovins As New AvisPrelevementAutoOvinCaprin(Nothing, New Annee(2013))
        ovins.AjouterElement(Facture.Load(2))
        Assert.Empty(ovins.Elements)
        Dim avis As New AvisPrelevementAutoBovin(Nothing, New Annee(2013))
        avis.AjouterElement(Facture.Load(2))
        avis.AjouterElement(Facture.Load(4))
        avis.AjouterElement(Facture.Load(2))
        ' The duplicate invoice 2 is ignored, and order of first insertion is kept.
        Assert.Equal({2, 4}, avis.Elements.Select(Function(f) f.IdFacture))

        ' A receipt of a herd that has ceased since is made out to its holder of the time.
        Executer("INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1) VALUES ('67000003', 1, '67000003', '2005-01-01', '2013-06-30', 'M. ANCIEN');
                  INSERT INTO ADRESSE (Numero, TypeTiers, TypeAdresse, Destinataire1, AdresseSeule, CodePostal, Commune) VALUES ('67000003', 1, 'COURRIER', 'M. ANCIEN', '2 rue Haute', '67120', 'MOLSHEIM');
                  CREATE TEMP TABLE t AS SELECT * FROM FACTURE WHERE IdFacture = 1; UPDATE t SET IdFacture = 17, Annee = 2012, Numero = '67000003', DateCreation = '2012-05-02'; INSERT INTO FACTURE SELECT * FROM t;
                  INSERT INTO FACTURE_ARTICLE (IdFacture, Ligne, IdTarifArticle, NombreElement, MontantUnitBrutHT) VALUES (17, 1, 4, 2, 3.20);")
        ' Invoice 17 is cloned from invoice 1 through a temp table and then moved to 2012 and to
        ' holder 67000003, whose activity ended after that date.
        Assert.Contains("NomEleveur : M. ANCIEN", Documents(Lancer("editer", "RecuBovin", "2012", "Normal", "17").Sortie).Single())
    End Sub

    <Fact>
    Public Sub Regles_RangsReeditionsEtAnneesDesEditions()
        ' Preview returns no document and writes no history, so Charger still returns Nothing.
        Dim avis As New AvisPrelevementAutoControleLaitier(Nothing, New Annee(2013))
        avis.AjouterElement(Facture.Load(2))
        Assert.Empty(avis.Editer(ModeEditionDocument.Preview))
        Assert.Null(EditHistoFact.Charger(Facture.Load(2), TypeDocEdit.AvisPrelevement))
        Assert.Single(avis.Editer(ModeEditionDocument.Normal))
        Assert.Single(avis.Editer(ModeEditionDocument.Normal))
        Assert.Single(avis.Editer(ModeEditionDocument.RéeditionRappel))
        ' After two Normal calls and one reminder call, the history holds exactly two views, with
        ' ranks 0 and 1.
        Assert.Equal({0, 1}, EditHistoFact.Charger(Facture.Load(2), TypeDocEdit.AvisPrelevement).EditHistoViewCollection.Select(Function(v) CInt(v.Rang)))

        ' Each receipt starts from the blank template: the second invoice has no payment.
        Executer("CREATE TEMP TABLE t AS SELECT * FROM FACTURE WHERE IdFacture = 1; UPDATE t SET IdFacture = 16, NumeroOrdre = 50; INSERT INTO FACTURE SELECT * FROM t;
                  INSERT INTO FACTURE_ARTICLE (IdFacture, Ligne, IdTarifArticle, NombreElement, MontantUnitBrutHT) VALUES (16, 1, 4, 2, 3.20);")
        ' Invoice 16 copies invoice 1 with another order number but has no payment, so its receipt
        ' must show an empty payment mode.
        Dim recus() As String = Documents(Lancer("editer", "RecuBovin", "2013", "Normal", "1", "16").Sortie)
        Assert.Contains("ModePaiement : Chèque", recus(0))
        Assert.Contains("ModePaiement : " & Environment.NewLine, recus(1))

        Lancer("editer", "AvenantPrelevementAutoQuarelia", "2013", "Normal", "1")
        ' The Reedition run comes after a Normal run on the same invoice, and it is refused with a
        ' message on Erreurs.
        Dim r = Lancer("editer", "AvenantPrelevementAutoQuarelia", "2013", "Reedition", "1")
        Assert.Empty(Documents(r.Sortie))
        Assert.Contains("ne se réédite pas", r.Erreurs)
        ' 2015 falls outside the 2009–2013 range, so the command exits with code 2.
        r = Lancer("editer", "LettreRenvoiChequeQuarelia", "2015", "Normal", "1")
        Assert.Equal(2, r.Code)
        Assert.Contains("2009 à 2013", r.Erreurs)
    End Sub

    <Fact>
    Public Sub BonCommande_MetAJourValideEnregistreEtNommeLesEditions()
        Dim r = Lancer("bon-commande", "1")
        Assert.Contains("Commande CRAEL/2013/000001 enregistrée : secteur CL S12, PASSAGE x3, COTBASE x1, total TTC 135.56", r.Sortie)
        Assert.Contains("Édition : AvisPrelevementAutoControleLaitier | Avis de prélèvement - Contrôle Laitier", r.Sortie)
        Assert.Contains("Édition : RecuControleLaitier | Reçu - Contrôle Laitier", r.Sortie)
        Assert.Equal("S12", CStr(Lire("SELECT SecteurCL FROM COMMANDE WHERE IdCommande = 1").Rows(0)(0)))

        Assert.Contains("non valide", Lancer("bon-commande", "2").Sortie)
        ' A month of '00' alone still leaves order 2 invalid. It becomes valid once both MoisCL
        ' and SecteurCL are set.
        Executer("UPDATE COMMANDE SET MoisCL = '00' WHERE IdCommande = 2")
        Assert.Contains("non valide", Lancer("bon-commande", "2").Sortie)
        Executer("UPDATE COMMANDE SET MoisCL = 'B0', SecteurCL = 'S12' WHERE IdCommande = 2")
        Assert.Contains("enregistrée", Lancer("bon-commande", "2").Sortie)

        Assert.Contains("FORFAIT x1, VISITE x2, total TTC 120", Lancer("bon-commande", "3").Sortie)
        Executer("UPDATE CDE_ARTICLE SET NombreElement = 0 WHERE IdCommande = 3 AND RangArticle = 2")
        Assert.Contains("FORFAIT x0, VISITE x0", Lancer("bon-commande", "3").Sortie)
    End Sub

    <Fact>
    Public Sub BonCommande_SansProductionBovineDemandeConfirmation()
        ' Order 2 is bound to the bovine interventions form and all production rows are deleted,
        ' so the command needs a console answer.
        Executer("INSERT INTO BON_COMMANDE VALUES (3, 'IB_2015', 'Lordaren.Facturation.Objets.ModeleCommande.Quarelia.BonInterventionsBovins');
                  UPDATE COMMANDE SET IdBonCommande = 3 WHERE IdCommande = 2;
                  DELETE FROM CHEPTEL_PRODUCTION;")
        Dim entree As TextReader = Console.In
        Try
            ' The scripted answers feed the prompts of the runs that follow. The first run,
            ' answered "n", reports the order invalid.
            Console.SetIn(New StringReader("n" & vbLf & "oui" & vbLf))
            Assert.Contains("non valide", Lancer("bon-commande", "2").Sortie)
            Assert.Contains("Édition : AvisPrelevementAutoBovin", Lancer("bon-commande", "2").Sortie)
            Assert.Contains("enregistrée", Lancer("bon-commande", "2").Sortie)
        Finally
            ' Restoring Console.In keeps the scripted reader from leaking into other tests.
            Console.SetIn(entree)
        End Try
    End Sub

End Class
