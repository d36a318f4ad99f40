''' <summary>
''' Runs the bovine, bovine forfait and ovine/caprine levy calls through the editer, masse,
''' reediter, relancer, reponse and non-reponses commands, on the example data with the barcode font
''' installed. Each run writes one file holding several titled documents, which Titres and Champ
''' pick apart. The tests check which documents and fields appear for each year and mode, how
''' reminder ranks are recorded, and how a recorded answer clears a call from the unanswered list.
''' </summary>
Public Class CotisationsTests
    Inherits Base

    Public Sub New()
        Exemple()
        InstallerPoliceCodeBarre()
    End Sub

    ''' <summary>
    ''' The titles of the documents of the single output of a run, in order.
    ''' </summary>
    Private Shared Function Titres(sortie As String) As String()
        ' Keeps the "===== title =====" lines of the single file a run wrote, trimming the "=" and
        ' spaces at both ends; Single fails the test when the run wrote no file or several.
        Return Documents(sortie).Single().Split(Environment.NewLine).Where(Function(l) l.StartsWith("===== ")).Select(Function(l) l.Trim("="c, " "c)).ToArray()
    End Function

    Private Shared Function Champ(sortie As String, nom As String) As String()
        ' Every value of field nom in the single file, one per document that carries it, so a
        ' repeated field gives several entries.
        Return Documents(sortie).Single().Split(Environment.NewLine).Where(Function(l) l.StartsWith(nom & " : ")).Select(Function(l) l.Substring(nom.Length + 3)).ToArray()
    End Function

    <Fact>
    Public Sub CotisationBovine_PremiereEditionReimpressionEtRappels()
        Executer("UPDATE FACTURE_ARTICLE SET Observations = 'Lot 8' WHERE IdFacture = 8 AND Ligne = 1")
        Dim r = Lancer("editer", "CotisationBovineQuarelia", "2013", "PremierePrise", "8")
        Assert.Equal(3, Titres(r.Sortie).Length)
        Assert.Contains("Cotisation de base" & vbLf & "(Lot 8)", Documents(r.Sortie).Single())
        Assert.StartsWith("3." & vbTab & "Votre livre des bovins", Champ(r.Sortie, "Complement1Titre").Single())
        Assert.StartsWith("Liste d", Titres(r.Sortie)(1))
        Assert.Equal({"751.20 €"}, Champ(r.Sortie, "Montant1"))
        ' The due date and amount come from invoice 8. The Recto/Verso warning goes to the error
        ' output without stopping the run.
        Assert.Contains(New Date(2013, 3, 15).ToShortDateString(), Champ(r.Sortie, "DtLimite"))
        Assert.Equal({"Ì2013000008SÎ"}, Champ(r.Sortie, "CodeBarre"))
        Assert.Contains("Recto/Verso", r.Erreurs)

        ' RePrise prints the same three documents but records no reminder rank.
        r = Lancer("editer", "CotisationBovineQuarelia", "2013", "RePrise", "8")
        Assert.Equal(3, Titres(r.Sortie).Length)
        Assert.DoesNotContain("rang 1", r.Sortie)

        ' PremierRappel records rank 1, and every document in it carries today plus 15 days as its
        ' due date.
        r = Lancer("editer", "CotisationBovineQuarelia", "2013", "PremierRappel", "8")
        Assert.StartsWith("Lettre - Rappel Cotisation Bovine", Titres(r.Sortie)(0))
        Assert.Equal({"1"}, Champ(r.Sortie, "Rg1"))
        Assert.Equal({Date.Today.AddDays(15).ToShortDateString()}, Champ(r.Sortie, "DtLimite1").Distinct())
        Assert.Contains("rang 1 le", r.Sortie)
    End Sub

    <Fact>
    Public Sub CotisationBovineForfait_AppelEtRappel()
        Dim r = Lancer("editer", "CotisationBovineForfaitQuarelia", "2010", "PremierePrise", "10")
        Assert.StartsWith("Lettre - Appel Cotisation Bovine Forfaitaire", Titres(r.Sortie)(0))
        ' The 2010 forfait letter carries the complement about autumn 2009.
        Assert.StartsWith("4." & vbTab & "A l'automne 2009", Champ(r.Sortie, "Complement1A").Single())
        Assert.Contains("Appel Cotisation Elevage Quarelia - Année 2010", Titres(r.Sortie))
        Assert.StartsWith("Lettre - Rappel Cotisation Bovine", Titres(Lancer("editer", "CotisationBovineForfaitQuarelia", "2010", "PremierRappel", "10").Sortie)(0))
    End Sub

    <Fact>
    Public Sub CotisationOvineCaprine_LettreNoteAppelEtRappel()
        Dim r = Lancer("editer", "CotisationOvineCaprineQuarelia", "2011", "PremierePrise", "9")
        Assert.Equal({"Lettre - Appel Cotisation Ovine/Caprine - Année 2011", "Appel Cotisation Elevage Quarelia - Année 2011"}, Titres(r.Sortie).Where(Function(t) Not t.StartsWith("Information")))
        ' The COULEUR warning goes to the error output, and REOVLA is 40 in every document that
        ' has it.
        Assert.Contains("COULEUR", r.Erreurs)
        Assert.Equal({"40"}, Champ(r.Sortie, "REOVLA").Distinct())
        Assert.StartsWith("Lettre - Rappel Cotisation Ovine/Caprine", Titres(Lancer("editer", "CotisationOvineCaprineQuarelia", "2011", "PremierRappel", "9").Sortie)(0))
    End Sub

    <Fact>
    Public Sub RechercheEnMasse_CotisationsRestantAEditer()
        ' Neither the meat performance category nor department 68 finds invoice 8. Once the
        ' department 67 run has handled it, a run without a department writes nothing, while
        ' RePrise with --editees reprints it.
        Assert.Empty(Documents(Lancer("masse", "CotisationBovineQuarelia", "2013", "3", "PremierePrise", "--cpv").Sortie))
        Assert.Empty(Documents(Lancer("masse", "CotisationBovineQuarelia", "2013", "3", "PremierePrise", "--cpl", "--departement", "68").Sortie))
        Dim r = Lancer("masse", "CotisationBovineQuarelia", "2013", "3", "PremierePrise", "--cpl", "--departement", "67")
        Assert.Contains("(cotisation de la facture 8) : rang 0", r.Sortie)
        Assert.Empty(Documents(Lancer("masse", "CotisationBovineQuarelia", "2013", "3", "PremierePrise", "--cpl").Sortie))
        Assert.Single(Documents(Lancer("masse", "CotisationBovineQuarelia", "2013", "3", "RePrise", "--cpl", "--editees").Sortie))
    End Sub

    <Fact>
    Public Sub ReponsesEtRelancesDesAppels()
        ' The history number printed by the first call is the key for non-reponses and reponse;
        ' after PAYE is recorded, the call leaves the unanswered list.
        Dim r = Lancer("editer", "CotisationBovineQuarelia", "2013", "PremierePrise", "8")
        Dim histo As String = Historique(r.Sortie)
        Assert.Contains($"Historique {histo}", Lancer("non-reponses", "CotisationBovineQuarelia", "2013", "--departement", "67").Sortie)
        Assert.Contains("rang 1", Lancer("relancer", "CotisationBovineQuarelia", "2013", "0").Sortie)
        Lancer("reponse", "CotisationBovineQuarelia", histo, "PAYE")
        Assert.DoesNotContain("Historique", Lancer("non-reponses", "CotisationBovineQuarelia", "2013").Sortie)
    End Sub

    <Fact>
    Public Sub Regles_DocumentsSelonLAnneeEtLeModele()
        ' Each title is cut to 32, 46 and 7 characters so that only its fixed start is compared.
        Assert.Equal({"Lettre - Appel Cotisation Bovine", "Appel Cotisation Elevage Quarelia - Année 2010", "Modalit"},
                     Titres(Lancer("editer", "CotisationBovineQuarelia", "2010", "PremierePrise", "10").Sortie).Select(Function(t, i) t.Substring(0, {32, 46, 7}(i))))
        ' Invoice 8 asked for 2014 fails with exit code 2, and the year is named in the errors.
        Dim r = Lancer("editer", "CotisationBovineQuarelia", "2014", "PremierePrise", "8")
        Assert.Equal(2, r.Code)
        Assert.Contains("2014", r.Erreurs)

        ' A first edition of a levy already called is recorded as the next reminder; a reprint
        ' shows the first call, a reprint of a reminder the last reminder.
        Lancer("editer", "CotisationBovineQuarelia", "2013", "PremierePrise", "8")
        r = Lancer("editer", "CotisationBovineQuarelia", "2013", "PremierePrise", "8")
        Assert.Equal({"1"}, Champ(r.Sortie, "Rg1"))
        Assert.Contains(", rang 1 le", r.Sortie)
        Dim histo As String = Historique(r.Sortie)
        Assert.Equal({""}, Champ(Lancer("reediter", "CotisationBovineQuarelia", histo, "RePrise").Sortie, "Rg1"))
        Assert.Equal({"1"}, Champ(Lancer("reediter", "CotisationBovineQuarelia", histo, "DeuxiemeRappel").Sortie, "Rg1"))

        ' Without the font, the reprint keeps two of its three documents and warns about Code 128
        ' instead of writing nothing.
        Environment.SetEnvironmentVariable("LORDAREN_POLICES", Nothing)
        r = Lancer("editer", "CotisationBovineQuarelia", "2013", "RePrise", "8")
        Assert.Equal(2, Titres(r.Sortie).Length)
        Assert.Contains("Code 128", r.Erreurs)
    End Sub

End Class
