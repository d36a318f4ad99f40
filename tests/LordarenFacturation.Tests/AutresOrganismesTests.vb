''' <summary>
''' Checks the levy calls and letters of other organisations (the DorbeTec and ATM poultry models)
''' through the editer, relancer, reponse and non-reponses commands. Each test starts from the
''' example data, with the "Code 128" barcode font made to count as installed. Documents and Ligne
''' read fields back out of the written files. The tests cover bank and barcode fields, optional
''' parts, reminder ranks, year-dependent document sets, and the refusals: unknown selection mode,
''' nothing to reprint, and missing font.
''' </summary>
Public Class AutresOrganismesTests
    Inherits Base

    Public Sub New()
        Exemple()
        InstallerPoliceCodeBarre()
    End Sub

    ''' <summary>
    ''' Returns the text after "nom : " on the first line of the document that starts with it. For
    ''' "Iban" it skips 4 + 3 = 7 characters. First throws when no line has the field, so a missing
    ''' field fails the test.
    ''' </summary>
    Private Shared Function Ligne(document As String, nom As String) As String
        Return document.Split(Environment.NewLine).First(Function(l) l.StartsWith(nom & " : ")).Substring(nom.Length + 3)
    End Function

    <Fact>
    Public Sub CotisationDorbeTec_AppelStandardOuAvecFacultatifEtRappel()
        ' A single run over invoices 11 and 12 writes two separate files; Documents keeps the
        ' printed order, and the indexes below rely on that order.
        Dim docs() As String = Documents(Lancer("editer", "CotisationBovineDorbeTec", "2015", "Normal", "11", "12").Sortie)
        Assert.StartsWith("===== Appel de cotisation - DorbeTec", docs(0))
        Assert.Equal("FR76 1000 0000 0000 0000 0000 001", Ligne(docs(0), "Iban"))
        Assert.Equal("EXGDFRPP", Ligne(docs(0), "Bic"))
        ' The barcode value is compared as exact text; it is only produced when the font counts as
        ' installed, which the constructor arranges.
        Assert.Equal("Ì5010100011yÎ", Ligne(docs(0), "CodeBarre"))
        Assert.StartsWith("===== Appel de cotisation (avec", docs(1))
        ' Splitting on "=====" gives two pieces per title plus one, so integer division by 2
        ' counts titles: one title gives 3 pieces and 3 \ 2 = 1.
        Assert.Equal(1, docs(1).Split("=====").Length \ 2)
        Assert.Equal(("105.60", "134.40"), (Ligne(docs(1), "MtCoup1"), Ligne(docs(1), "MtCoup2")))
        ' Rappel mode on invoice 11 alone writes one document whose reminder rank field is 1.
        Assert.Equal("1", Ligne(Documents(Lancer("editer", "CotisationBovineDorbeTec", "2015", "Rappel", "11").Sortie).Single(), "Rg1"))
        Assert.Single(Documents(Lancer("editer", "CotisationOvineCaprineDorbeTec", "2015", "Normal", "13").Sortie))
    End Sub

    <Fact>
    Public Sub LettreRenvoiChequeDorbeTec_ReponsesEtRelances()
        Dim r = Lancer("editer", "LettreRenvoiChequeDorbeTec", "2015", "Normal", "11")
        Assert.StartsWith("===== Renvoi ch", Documents(r.Sortie).Single())
        Dim histo As String = Historique(r.Sortie)
        ' Before any answer is recorded, the relancer command lists the letter for rank 1.
        Assert.Contains("rang 1", Lancer("relancer", "LettreRenvoiChequeDorbeTec", "2015", "0").Sortie)
        ' Recording RECU against the printed history number removes the letter from the
        ' non-reponses listing.
        Lancer("reponse", "LettreRenvoiChequeDorbeTec", histo, "RECU")
        Assert.DoesNotContain("Historique", Lancer("non-reponses", "LettreRenvoiChequeDorbeTec", "2015").Sortie)
    End Sub

    <Fact>
    Public Sub CotisationAtmVolaille_DocumentsDepuis2015EtRappel()
        ' The invoice line's observation is printed in brackets after a line feed under the
        ' article label.
        Executer("UPDATE FACTURE_ARTICLE SET Observations = 'Lot 14' WHERE IdFacture = 14")
        Dim doc As String = Documents(Lancer("editer", "CotisationAtmVolaille", "2015", "Edit", "14").Sortie).Single()
        Assert.Contains("Cotisation ATM pour 1000 volailles" & vbLf & "(Lot 14)", doc)
        ' Edit mode for 2015 writes four titled documents into one file, among them the membership
        ' attestation and an accounting copy.
        Assert.Equal(4, doc.Split("=====").Length \ 2)
        Assert.Contains("Attestation d'adhésion ATM", doc)
        Assert.Contains("(Copie compta.)", doc)
        Assert.Contains("12,500 | Cotisation ATM pour 1000 volailles", doc)
        ' DtEdition is a fixed date here, not today's date, so the assertion holds whatever day
        ' the test runs.
        Assert.Equal(New Date(2015, 5, 20).ToShortDateString(), Ligne(doc, "DtEdition"))
        ' Edit_2eEdition writes only the reminder: a single title with rank 1.
        Dim rappel As String = Documents(Lancer("editer", "CotisationAtmVolaille", "2015", "Edit_2eEdition", "14").Sortie).Single()
        Assert.Equal(1, rappel.Split("=====").Length \ 2)
        Assert.Equal("1", Ligne(rappel, "Rg1"))
        ' The same invoice asked for 2011 in Edit_2eEdition mode still yields exactly one file.
        Assert.Single(Documents(Lancer("editer", "CotisationAtmVolaille", "2011", "Edit_2eEdition", "14").Sortie))
    End Sub

    <Fact>
    Public Sub CotisationAtmVolaille2010_ChairEtLabel()
        ' The Chair and Label models add their kind in brackets after the year. The third run on
        ' invoice 15 reports rank 2.
        Assert.Equal("2010 (CHAIR)", Ligne(Documents(Lancer("editer", "CotisationAtmVolailleChair", "2010", "Edit", "15").Sortie).Single(), "Annee1"))
        Assert.Equal("2010 (LABEL)", Ligne(Documents(Lancer("editer", "CotisationAtmVolailleLabel", "2010", "Rappel", "15").Sortie).Single(), "Annee1"))
        Assert.Equal("2", Ligne(Documents(Lancer("editer", "CotisationAtmVolailleChair", "2010", "Edit_2eEdition", "15").Sortie).Single(), "Rg1"))
    End Sub

    <Fact>
    Public Sub Regles_ModeleEtRefusDesAppels()
        ' Two changes are made at once: an unknown selection mode on invoice 11's levy, and type P
        ' on invoice 14.
        Executer("UPDATE COTISATION SET CodeModeSelection = 'XX' WHERE IdFacture = 11; UPDATE FACTURE SET TypeFacture = 'P' WHERE IdFacture = 14")
        ' With the unknown mode no file is written, and the error names the mode.
        Dim r = Lancer("editer", "CotisationBovineDorbeTec", "2015", "Normal", "11")
        Assert.Empty(Documents(r.Sortie))
        Assert.Contains("mode de sélection 'XX'", r.Erreurs)
        ' Preview of the type P invoice writes nothing, still exits with code 0, and reports that
        ' there is nothing to reprint.
        r = Lancer("editer", "CotisationAtmVolaille", "2015", "Preview", "14")
        Assert.Equal((0, 0), (r.Code, Documents(r.Sortie).Length))
        Assert.Contains("rien à rééditer", r.Erreurs)
        ' Edit mode still prints invoice 14, but without the ATM levy call title.
        Assert.DoesNotContain("Appel Cotisation ATM Volaille - Année 2015", Documents(Lancer("editer", "CotisationAtmVolaille", "2015", "Edit", "14").Sortie).Single())

        ' Clearing the font folder makes the barcode font missing, so a call that needs a barcode
        ' writes no file and names Code 128 in its errors.
        Environment.SetEnvironmentVariable("LORDAREN_POLICES", Nothing)
        r = Lancer("editer", "CotisationBovineDorbeTec", "2015", "Normal", "12")
        Assert.Empty(Documents(r.Sortie))
        Assert.Contains("Code 128", r.Erreurs)
    End Sub

End Class
