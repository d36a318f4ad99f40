Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.Process.Extractions.Quarelia

''' <summary>
''' Tests the CPB levy orders through the commandes-cpb command and CotisationEcbQuareliaExtractor.
''' It uses the herds, memberships, 0.2 VAT sector and yearly tariff set up in the constructor; the
''' prestation is added only by the tests that need it.
''' </summary>
Public Class CotisationCpbTests
    Inherits Base

    ''' <summary>
    ''' Herds in the E.C.B: 67000001 in C.L, 67000002 in meat performance, 67000003 in both (meat performance ending in 2015),
    ''' 68000004 in neither, 67000005 out of the E.C.B in 2015.
    ''' </summary>
    Public Sub New()
        ' The tariff is 20 until the end of 2014 and 25.5 from 2015, so the order year picks the
        ' unit price. NumeroDetenteur is NULL on every herd.
        Executer("INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1, Commune, NombreBovins) VALUES ('67000001', 1, NULL, '2010-01-01', NULL, 'A', 'X', 10), ('67000002', 1, NULL, '2010-01-01', NULL, 'B', 'X', 20),
                      ('67000003', 1, NULL, '2010-01-01', NULL, 'C', 'X', 30), ('68000004', 1, NULL, '2010-01-01', NULL, 'D', 'X', 40), ('67000005', 1, NULL, '2010-01-01', NULL, 'E', 'X', 50);
                  INSERT INTO ADHESION_SERVICE VALUES ('67000001', 'ECB', '2000-01-01', NULL), ('67000001', 'CL', '2000-01-01', NULL),
                      ('67000002', 'ECB', '2000-01-01', NULL), ('67000002', 'CPV', '2015-06-01', NULL),
                      ('67000003', 'ECB', '2000-01-01', NULL), ('67000003', 'CL', '2000-01-01', NULL), ('67000003', 'CPV', '2000-01-01', '2015-02-01'),
                      ('68000004', 'ECB', '2000-01-01', NULL), ('67000005', 'ECB', '2000-01-01', '2014-12-31');
                  INSERT INTO TVA_SECTEUR VALUES (2, '2', 0.2);
                  INSERT INTO TARIF_ARTICLE (CodeOrganisme, CodeGroupe, CodeReference, Libelle, MontantUnitHT, IdSecteurTva, DateDebut, DateFin) VALUES
                      ('CRAEL', 'CPB', 'COTIS', 'Cotisation', 20, 2, '2009-01-01', '2014-12-31'), ('CRAEL', 'CPB', 'COTIS', 'Cotisation', 25.5, 2, '2015-01-01', NULL);")
    End Sub

    ''' <summary>
    ''' Adds prestation 7 (CRAEL, CPB_COT). Without it nothing is searched or ordered, as
    ''' SansPrestation checks.
    ''' </summary>
    Private Shared Sub Prestation()
        Executer("INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie) VALUES (7, 'CRAEL', 'CPB_COT', 'CPB')")
    End Sub

    <Fact>
    Public Sub CommandesCpb_EnregistreUneCommandeParCheptelCocheAuTarifDeLAnnee()
        Prestation()
        ' With all four flags, every herd gets a 2014 order in herd number order. 67000005 is
        ' included because its membership ends on 31 December 2014.
        Dim r = Lancer("commandes-cpb", "2014", "--hcp", "--cpl", "--cpv", "--cplv")
        Assert.Equal(0, r.Code)
        Assert.Equal({"Commande enregistrée : 67000001 A", "Commande enregistrée : 67000002 B", "Commande enregistrée : 67000003 C", "Commande enregistrée : 67000005 E", "Commande enregistrée : 68000004 D"},
                     r.Sortie.Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries))
        Dim t As DataTable = Lire("SELECT c.*, a.NombreElement, a.MontantHT AS MontantArticle, a.IdTarifArticle FROM COMMANDE c JOIN CDE_ARTICLE a ON a.IdCommande = c.IdCommande WHERE c.Numero = '67000001'")
        Assert.Equal(1, t.Rows.Count)
        ' Worked order for 67000001: one element at the 2014 price of 20, VAT 20 × 0.2 = 4, total
        ' 24, value date 31 December 2014, prestation 7, tariff article 1, no payment type.
        Assert.Equal(({"2014", "1", "7", "CRAEL", "F", "", "2014-12-31", "20", "4", "24", "1", "20", "1"}),
                     {"Annee", "TypeTiers", "IdPrestation", "CodeOrganisme", "TypeFacture", "TypePaiement", "DateValeur", "MontantHT", "MontantTva", "MontantTtc", "NombreElement", "MontantArticle", "IdTarifArticle"}.Select(Function(c) Convert.ToString(t.Rows(0)(c), Globalization.CultureInfo.InvariantCulture)))

        ' A second identical run prints nothing, so herds already ordered for the year are not
        ' ordered again.
        Assert.Equal("", Lancer("commandes-cpb", "2014", "--hcp", "--cpl", "--cpv", "--cplv").Sortie)
    End Sub

    <Fact>
    Public Sub Rechercher_ParCategorieDepartementEtMaximum_PuisSeulsLesCochesSontCommandes()
        Prestation()
        Dim extracteur As New CotisationEcbQuareliaExtractor()
        ' Reads the herd numbers held in the extractor's data after the latest search.
        Dim cheptels = Function() CType(extracteur.Data, CotisationCpbCollection).Select(Function(c) c.NumCheptel).ToArray()
        ' The 2015 searches set the flags one group at a time. 67000005, out of the E.C.B since
        ' 2014, never comes back.
        extracteur.Rechercher(New Annee(2015), "", Nothing, 0, True, False, False, False)
        Assert.Equal({"68000004"}, cheptels())
        extracteur.Rechercher(New Annee(2015), "", Nothing, 0, False, True, False, False)
        Assert.Equal({"67000001"}, cheptels())
        extracteur.Rechercher(New Annee(2015), "", Nothing, 0, False, False, True, True)
        Assert.Equal({"67000002", "67000003"}, cheptels())
        ' Bas_Rhin keeps the 67 herds, and the maximum of 2 keeps 67000001 and 67000002.
        extracteur.Rechercher(New Annee(2015), "", Departement.Bas_Rhin, 2, True, True, True, True)
        Assert.Equal({"67000001", "67000002"}, cheptels())

        ' Only the second line is ticked. GenerateCommandes orders that line, 67000002, and the
        ' unticked 67000001 stays in the data.
        CType(extracteur.Data, CotisationCpbCollection)(1).Selected = True
        Assert.Equal((1, 2), (extracteur.NombreSelectionne, extracteur.NombreTotal))
        extracteur.GenerateCommandes(New Annee(2015), "")
        Assert.Equal({"67000001"}, cheptels())
        Assert.Equal("67000002", CStr(Lire("SELECT Numero FROM COMMANDE").Rows.Cast(Of DataRow).Single()(0)))
    End Sub

    <Fact>
    Public Sub SansPrestation_RienNEstRechercheNiCommande()
        ' With no prestation row the extractor has no prestation: even with every flag and
        ' SelectAll it finds nothing and writes no order.
        Dim extracteur As New CotisationEcbQuareliaExtractor()
        Assert.Null(extracteur.Prestation)
        extracteur.Rechercher(New Annee(2015), "", Nothing, 0, True, True, True, True)
        extracteur.SelectAll()
        extracteur.GenerateCommandes(New Annee(2015), "")
        Assert.Equal(0, extracteur.NombreTotal)
        Assert.Equal(0, Lire("SELECT * FROM COMMANDE").Rows.Count)
    End Sub

End Class
