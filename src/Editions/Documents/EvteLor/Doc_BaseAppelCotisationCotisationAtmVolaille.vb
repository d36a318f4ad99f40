' Fills Word templates for contribution editions from a Cotisation and its invoice. The abstract
' base writes a payment request: header fields, one table row per invoice article, one per VAT
' group, a totals table and a second block with the barcode. An edition rank is computed first (0
' for a first call, 1 or more for reminders). That rank drives the reminder labels and the payment
' deadline. NettoyageTableaux returns the tables to a single empty data row before each write and
' on reset, so rows are always added from the same starting point. The letter class picks a
' template by year and writes only the addressee and date fields.
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Common
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.UI.Core

Namespace Editions.Documents.EvteLor

    ''' <summary>
    ''' Abstract payment-request edition. Subclasses pass a template number, which only changes the
    ''' label appended to the Annee1 field; all other writing is shared.
    ''' </summary>
    <Runtime.Versioning.UnsupportedOSPlatform("windows")> _
    <Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")> _
    Friend MustInherit Class Doc_BaseAppelCotisationCotisationAtmVolaille
        Inherits BaseMultiDepartementWordDocument(Of Cotisation)

        ''' <summary>
        ''' Document1 appends " (CHAIR)" to the year, Document2 appends " (LABEL)", and any other
        ''' value prints the bare year.
        ''' </summary>
        Private ReadOnly _NumModele As NumeroModeleDocument

        Protected Sub New(services As IServiceProvider, nombreExemplaires As Integer, numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires)
            _NumModele = numModele
        End Sub

        ''' <summary>
        ''' Only invoices of type "F" are written; any other type is cancelled. Every field depends
        ''' on the rank and date worked out first, so the data blocks must stay in this order.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e)

            Dim facture = e.DataEntity.Facture
            Dim cotis = e.DataEntity
            Dim typeCotis = cotis.TypeCotisation

            Dim cheptelNumberFormatted = facture.Tiers.FormattedNumeroTiers

            If facture.TypeFacture = "F" Then

                ' A missing font shows a critical message and returns before anything is written,
                ' so neither e.Cancel nor e.Handled is set on this path.
                If Not WindowsFont.CheckFont("Code 128") Then
                    UserMessage.MessageCritical("Edition impossible", "L'édition de cet appel de cotisation n'est pas possible car la police 'Code 128' n'est pas installée correctement sur votre poste.")
                    Return
                End If

                ' Totals are recomputed before Net and GroupesTva are read for the tables and the
                ' deadline block below.
                facture.RecalculTotaux()

                'Get Rang, DateEdition.
                Dim rangEdition As Byte
                Dim dateEdition As Date
                ' With no prior edition this is a first call: rank 0, dated with the invoicing
                ' date when the type requires it, else now. With a prior edition, Reedition and
                ' RéeditionRappel reuse the rank stored in history. Any other mode produces a new
                ' reminder, one rank past the last follow-up, dated now.
                If facture.EditionAppelCotisation Is Nothing Then
                    'Edition d'un appel de cotisation
                    dateEdition = If(typeCotis.UtiliserDateMiseFacturation,
                                             facture.DateMiseFacturation.ToDateTime(),
                                             Date.Now)
                    rangEdition = 0
                Else
                    If e.ModeEdition = ModeEditionDocument.Reedition Then
                        'Edition d'un rappel / Ré-édition d'un rappel
                        rangEdition = e.EditHistoView.Rang
                        dateEdition = If(typeCotis.UtiliserDateMiseFacturation,
                                             facture.DateMiseFacturation.ToDateTime(),
                                             e.EditHistoView.DateHeureEdition)
                    ElseIf e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
                        'Consultation d'un suivi
                        rangEdition = e.EditHistoView.Rang
                        ' A reprint of a reminder always shows the history date, even when
                        ' UtiliserDateMiseFacturation is set.
                        dateEdition = e.EditHistoView.DateHeureEdition
                    Else
                        dateEdition = Date.Now
                        ' For example, if the last follow-up has rank 2, this edition is rank 3.
                        ' CByte raises OverflowException if the next rank would exceed 255.
                        rangEdition = CByte(facture.EditionAppelCotisation.DernierSuivi.Rang + 1)
                    End If
                End If

                ' Rank 0 blanks all three reminder fields. Rank 1 gets the suffix "er" and rank 2
                ' or more gets "ème", both with "RAPPEL". For example, rank 3 prints as the
                ' number, then "ème", then "RAPPEL".
                Dim rgFormatted As String
                Dim expFormatted As String
                Dim rap As String
                If rangEdition = 0 Then
                    rgFormatted = String.Empty
                    expFormatted = String.Empty
                    rap = String.Empty
                ElseIf rangEdition = 1 Then
                    rgFormatted = rangEdition.ToNumberString()
                    expFormatted = "er"
                    rap = "RAPPEL"
                Else
                    rgFormatted = rangEdition.ToNumberString()
                    expFormatted = "ème"
                    rap = "RAPPEL"
                End If

                'Edition Body part - Write now
                With e.Document
                    ' Fields ending in 1 fill the letter body. The same values are written again
                    ' later into fields ending in 2 for the second block.
                    .FormFieldSetValue("Cheptel1", cheptelNumberFormatted)
                    .FormFieldSetValue("NumFact1", facture.LibelleNumeroOrdreComplet)
                    .FormFieldSetValue("Rg1", rgFormatted)
                    .FormFieldSetValue("Exp1", expFormatted)
                    .FormFieldSetValue("Rap1", rap)
                    .FormFieldSetValue("NomEleveur1", facture.Destinataire1)

                    .FormFieldSetValue("Adresse", facture.AdresseSeuleFormatted.ToPrintString())
                    .FormFieldSetValue("CPVille1", facture.CodePostalCommune)
                    .FormFieldSetValue("DtEdition", dateEdition.ToShortDateString())

                    If _NumModele = NumeroModeleDocument.Document1 Then
                        .FormFieldSetValue("Annee1", facture.Annee.Notation4Chiffres & " (CHAIR)")
                    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                        .FormFieldSetValue("Annee1", facture.Annee.Notation4Chiffres & " (LABEL)")
                    Else
                        .FormFieldSetValue("Annee1", facture.Annee.Notation4Chiffres)
                    End If

                    ' After cleaning, each table holds one empty data row at row 2. Adding Count -
                    ' 1 rows below it gives exactly one row per item. For example, 3 articles add
                    ' 2 rows, filling rows 2 to 4. With zero or one item nothing is added.
                    NettoyageTableaux(e.Document)
                    If facture.Articles.Count > 1 Then
                        .TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                    End If
                    If facture.GroupesTva.Count > 1 Then
                        .TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                    End If


                    ' i is the offset from the first data row, so item n goes to row 2 + n.
                    Dim i As Integer = 0
                    For Each article In facture.Articles
                        ' Articles of these two special types show their quantity multiplied by
                        ' 1000 with no decimals, and their unit price with 3 decimals per
                        ' thousand. For example, a quantity of 2.5 prints as 2500. Other articles
                        ' use 2 decimals only when flagged as having decimal quantities.
                        If article.TarifArticleRefTypeSpecial = "CVOV" Or
                           article.TarifArticleRefTypeSpecial = "CDVO" Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 1, (article.NombreElement * 1000).ToCustomString("N0"))
                        ElseIf article.NombreElementAvecDecimales Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 1, article.NombreElement.ToCustomString("N2"))
                        Else
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 1, article.NombreElement.ToCustomString("N0"))
                        End If
                        ' Observations, when present, go on a new line in parentheses under the
                        ' article label.
                        If String.IsNullOrEmpty(article.Observations) Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2, article.TarifArticleLibelle)
                        Else
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(article.TarifArticleLibelle, article.Observations))
                        End If
                        If article.TarifArticleRefTypeSpecial = "CVOV" Or
                           article.TarifArticleRefTypeSpecial = "CDVO" Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(3) & " (les 1000)")
                        Else
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                        End If
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 4, article.Net.HT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 5, article.TarifArticleCodeTva)
                        i += 1
                    Next

                    ' The VAT groups are read from key/value pairs and copied into a list. Sorting
                    ' by GroupeTva's own ordering fixes the row order instead of relying on
                    ' enumeration order.
                    Dim groupesTva = New List(Of GroupeTva)
                    For Each kvp In facture.GroupesTva
                        groupesTva.Add(kvp.Value)
                    Next
                    groupesTva.Sort()

                    i = 0
                    For Each groupeTva In groupesTva
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 1, groupeTva.CodeTva)
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 2, groupeTva.TotalHT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 3, groupeTva.TauxTva.ToPourcentString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 4, groupeTva.TotalTva.ToCurrencyString(2))
                        i += 1
                    Next

                    ' Column 2 of the totals table holds net excluding tax, VAT, and net including
                    ' tax in rows 1 to 3.
                    .TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))

                    ' A first call uses the invoice's own deadline. A reminder adds the
                    ' rank-specific delay from Cotisation.DonneDelaiPaiementRappel to the edition
                    ' date. For example, a delay of 15 days gives a deadline 15 days after the
                    ' printed edition date.
                    If rangEdition = 0 Then
                        .FormFieldSetValue("DtLimite", facture.DateLimitePaiement.ToShortDateString())
                    Else
                        .FormFieldSetValue("DtLimite", dateEdition.AddDays(Cotisation.DonneDelaiPaiementRappel(rangEdition)).ToShortDateString())
                    End If
                    .FormFieldSetValue("Annee3", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("NumFactSeul", facture.LibelleNumeroOrdre)
                    .FormFieldSetValue("Montant2", facture.Net.Ttc.ToCurrencyString(2))
                    .FormFieldSetValue("Annee4", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("Rg2", rgFormatted)
                    .FormFieldSetValue("Exp2", expFormatted)
                    .FormFieldSetValue("Rap2", rap)
                    .FormFieldSetValue("Cheptel2", cheptelNumberFormatted)
                    .FormFieldSetValue("NumFact2", facture.LibelleNumeroOrdreComplet)
                    .FormFieldSetValue("NomEleveur2", facture.Destinataire1)
                    .FormFieldSetValue("CPVille2", facture.CodePostalCommune)
                    .FormFieldSetValue("Annee5", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("MontantTalon", facture.Net.Ttc.ToCurrencyString(2))
                    .FormFieldSetValue("CodeBarre", cotis.SequenceCodeBarrePourImpression)
                End With

            Else
                ' Non-"F" invoices are cancelled but still marked handled below.
                e.Cancel = True
            End If

            e.Handled = True

        End Sub

        ''' <summary>
        ''' Only the tables need resetting; every form field is overwritten by the next write.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ArgumentNullException.ThrowIfNull(e)

            NettoyageTableaux(e.Document)
            e.Handled = True

        End Sub

        ''' <summary>
        ''' Deletes rows from the last down to row 3, so the indices of rows still to delete do not
        ''' shift. It then empties row 2, keeping row 1 and one blank data row for
        ''' OnDocumentBeginWriteData to extend. With fewer than 3 rows the loops do nothing. Column
        ''' 2 of the totals table is cleared as well.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(doc As WordDocument)

            With doc
                'Nettoyage Tableaux - Lignes supplémentaires
                Dim tableauNombreLignes = .TableauNombreLignes("Tableau_Articles")
                For i = tableauNombreLignes To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", i)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)

                tableauNombreLignes = .TableauNombreLignes("Tableau_TVA")
                For i = tableauNombreLignes To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", i)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)

                .TableauEffaceContenuColonne("Tableau_Total", 2)

            End With

        End Sub

    End Class

    ''' <summary>
    ''' Cover letter for a contribution edition. Its template is chosen by the year given at
    ''' construction.
    ''' </summary>
    Friend NotInheritable Class Doc_Lettre_AppelCotisationAtmVolaille
        Inherits LordarenWordDocument(Of Cotisation)

        Private ReadOnly _Annee As GallaTor.Objets.References.Annee

        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, nombreExemplaires)
            ArgumentNullException.ThrowIfNull(annee)
            _Annee = annee
        End Sub

        ''' <summary>
        ''' Only the years 2015 to 2023 give a real description; any other year returns the "!!
        ''' ERROR !!" marker.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim desc As String
                Select Case _Annee
                    Case 2015, 2016, 2017, 2018, 2019, 2020, 2021, 2022, 2023
                        desc = "Lettre - Appel Cotisation Atm Volaille - Campagne {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    Case Else
                        desc = "!! ERROR !!"
                End Select
                Return desc
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e)

            ' Templates are looked up under the Cotisation folder of the model directory, in a
            ' sub-folder named after the year. For a year outside 2015 to 2023, ModeleFileName is
            ' left as the base class set it.
            Dim chemin = System.IO.Path.Combine(ModeleDirectory.FullName, "Cotisation")
            If _Annee = 2015 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2015", "COTIS_ALSVO_Courrier Volailles Campagne 2015.doc")
            ElseIf _Annee = 2016 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2016", "COTIS_ALSVO_Courrier Volailles Campagne 2016.doc")
            ElseIf _Annee = 2017 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2017", "COTIS_ALSVO_Courrier Volailles Campagne 2017.doc")
            ElseIf _Annee = 2018 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2018", "COTIS_ALSVO_Courrier Volailles Campagne 2018.doc")
            ElseIf _Annee = 2019 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2019", "COTIS_ALSVO_Courrier Volailles Campagne 2019.doc")
            ElseIf _Annee = 2020 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2020", "COTIS_ALSVO_Courrier Volailles Campagne 2020.doc")
            ElseIf _Annee = 2021 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2021", "COTIS_ALSVO_Courrier Volailles Campagne 2021.doc")
            ElseIf _Annee = 2022 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2022", "COTIS_ALSVO_Courrier Volailles Campagne 2022.doc")
            ElseIf _Annee = 2023 Then
                e.ModeleFileName = System.IO.Path.Combine(chemin, "2023", "COTIS_ALSVO_Courrier Volailles Campagne 2023.doc")
            End If

        End Sub

        ''' <summary>
        ''' Writing is delegated to Write; the event is then marked handled so the base processing
        ''' treats the document as filled.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            Write(e)
            e.Handled = True
        End Sub

        Private Shared Sub Write(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            Dim facture = e.DataEntity.Facture
            Dim cotis = e.DataEntity
            Dim typeCotis = cotis.TypeCotisation

            Dim cheptelNumberFormatted = facture.Tiers.FormattedNumeroTiers
            ' The letter is addressed from the mailing address of the contribution's Tiers, not
            ' from the invoice address used by the payment request.
            Dim adresseCourrierTiers = cotis.Tiers.AdresseCourrier
            ' Unlike the payment request, there is no reminder reprint case. Any mode other
            ' than reprint uses the current date unless the invoicing date applies.
            Dim dateEdition = If(e.ModeEdition = ModeEditionDocument.Reedition,
                                    If(typeCotis.UtiliserDateMiseFacturation,
                                             facture.DateMiseFacturation.ToDateTime(),
                                             e.EditHistoView.DateHeureEdition),
                                    If(typeCotis.UtiliserDateMiseFacturation,
                                             facture.DateMiseFacturation.ToDateTime(),
                                             Date.Now))

            With e.Document
                .FormFieldSetValue("Cheptel", cheptelNumberFormatted)
                .FormFieldSetValue("NomEleveur", adresseCourrierTiers.Destinataire1)
                .FormFieldSetValue("Adresse", adresseCourrierTiers.AdresseSeuleFormatted.ToPrintString())
                .FormFieldSetValue("CPVille", adresseCourrierTiers.CodePostalCommune)
                .FormFieldSetValue("DtEdition", dateEdition.ToShortDateString())
            End With

        End Sub

        ''' <summary>
        ''' There are no tables to clean here, because Write only sets form fields that the next
        ''' write replaces.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub

    End Class

End Namespace
