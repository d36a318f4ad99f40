' Produces a receipt for an invoice. The load handler selects the receipt template under
' Facturation. Begin-write works out the address, edition date and receipt label, and fills the
' header form fields. It then resets the article and VAT tables with NettoyageTableaux, grows them
' to the invoice's line counts, and fills them along with the totals table. The reset handler
' calls the same NettoyageTableaux, so a written template can return to its one-row state before
' the next invoice is written into it.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_Recu
        Inherits LordarenWordDocument(Of Facture)

        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Int32)
            MyBase.New(services, nombreExemplaires)
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Recu Chambre Regionale"
            End Get
        End Property

        ''' <inheritdoc/>
        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Facturation", "DALROLOR_Recu.doc")

        End Sub

        ''' <summary>
        '''   <inheritdoc />
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Facture, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            Dim facture As Facture = e.DataEntity

            ' Données facture
            Dim prestation As Prestation = facture.Prestation

            ' Informations Client
            Dim numeroTiers As String = facture.Tiers.FormattedNumeroTiers

            Dim chpt As Cheptel = Nothing
            ' Only an Eleveur tiers that actually is a Cheptel supplies its mailing address;
            ' TryCast yields Nothing for other types. Any other tiers falls back to the invoice,
            ' whose own IAdresse members then fill the name and address fields.
            If facture.Tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
                chpt = TryCast(facture.Tiers, Cheptel)
            End If

            ' Adresse de Facturation (ici, c'est l'adresse BELTEREX)
            Dim adrFact As GallaTor.Domain.Entities.IAdresse
            If chpt Is Nothing Then
                adrFact = facture
            Else
                adrFact = chpt.AdresseCourrier
            End If

            ' On recalcule les totaux de la facture, par mesure de sécurité
            facture.RecalculTotaux()

            ' Gestion Date Edition
            Dim dateEdition As Date
            ' A receipt that was already printed keeps the date of its first recorded edition, so
            ' reprints show the original date. A first print uses the current date.
            If facture.EditionRecu Is Nothing Then
                dateEdition = Date.Now
            Else
                dateEdition = facture.EditionRecu.SuiviInitial.DateHeureEdition
            End If

            ' Préparation des données
            Dim str_TypeRecu As String
            ' The receipt type is the prestation's print label. When LibelleAnneeMoisCL is not
            ' empty, " - " and that label are appended.
            If String.IsNullOrEmpty(facture.LibelleAnneeMoisCL) Then
                str_TypeRecu = prestation.LibellePrestationForPrint
            Else
                str_TypeRecu = prestation.LibellePrestationForPrint & " - " & facture.LibelleAnneeMoisCL
            End If

            ' Informations du chèque
            Dim paye As Paiement = facture.Paiements(0)

            With e.Document

                ' Remplissage des champs du document
                .FormFieldSetValue("NumRecu", facture.LibelleNumeroOrdreComplet)

                Dim cmd As Commande = facture.Commande
                If cmd Is Nothing Then
                    .FormFieldSetValue("NumCommande", " - ")
                Else
                    .FormFieldSetValue("NumCommande", cmd.LibelleNumeroCommandeComplet)
                End If

                .FormFieldSetValue("DtSaisie", facture.DateCreation.ToShortDateString())

                .FormFieldSetValue("NomEleveur", adrFact.Destinataire1)
                .FormFieldSetValue("Adresse", adrFact.AdresseSeuleFormatted.ToPrintString())
                .FormFieldSetValue("CPVille", adrFact.CodePostalCommune)
                .FormFieldSetValue("DtEdition", dateEdition.ToShortDateString())
                .FormFieldSetValue("NumTiers", numeroTiers)
                ' The accounting code is shown in parentheses, or the field is set empty when the
                ' tiers has no code.
                If String.IsNullOrEmpty(facture.Tiers.CodeOctagri) Then
                    .FormFieldSetValue("NumCompta", "")
                Else
                    .FormFieldSetValue("NumCompta", "(" & facture.Tiers.CodeOctagri & ")")
                End If
                .FormFieldSetValue("NomEleveurFact", facture.Destinataire1)
                .FormFieldSetValue("AdresseFact", facture.AdresseSeuleFormatted.ToPrintString())
                .FormFieldSetValue("CPVilleFact", facture.CodePostalCommune)

                .FormFieldSetValue("TypeRecu", str_TypeRecu)

                ' Only the first payment is used. When that entry is Nothing, the payment date and
                ' mode fields are not written.
                If paye IsNot Nothing Then
                    .FormFieldSetValue("DtPaiement", paye.DatePaiement.ToShortDateString)
                    .FormFieldSetValue("ModePaiement", paye.LibelleTypePaiement)
                End If

                ' Purge des tableaux
                NettoyageTableaux(e.Document)

                ' Ajout ligne supp. du Tableau des Articles si N° Article >1

                ' Article(1) + Reste => i.e une Ligne deja Existante
                If facture.Articles.Count > 1 Then
                    ' NettoyageTableaux has just left a single data row at row 2, so Count - 1
                    ' rows are added under it. For example, 3 articles add 2 rows, giving data
                    ' rows 2, 3 and 4, which the loop below fills from offset 2. With one article
                    ' or none, nothing is added.
                    .TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                End If

                If facture.GroupesTva.Count > 1 Then
                    .TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                End If

                ' Gestion du Tableau des Articles
                Dim icntLigneTA As Int32 = 0
                ' One number format covers every article row: N2 when
                ' NombreElementsContainsDecimales is true for the list, N0 otherwise. Whole counts
                ' therefore print without decimals unless some row needs them.
                Dim formatChiffreArticle As String = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
                For Each art As Article In facture.Articles

                    .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 1, art.NombreElement.ToCustomString(formatChiffreArticle))
                    ' Observations are added on a new line in parentheses, unless they are empty
                    ' or the invoice's prestation category is CLAIT.
                    If String.IsNullOrEmpty(art.Observations) Or facture.CodeCategoriePrestation = "CLAIT" Then
                        .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 2, art.TarifArticleLibelle)
                    Else
                        .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(art.TarifArticleLibelle, art.Observations))
                    End If
                    .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 3, art.TarifArticleMontantUnitHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 4, art.Net.HT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + icntLigneTA, 5, art.TarifArticleCodeTva)
                    icntLigneTA += 1

                Next

                ' Remplissage du Tableau de TVA
                Dim lstTva As New List(Of GroupeTva)
                ' The VAT groups sit in an Int32-keyed collection. Their values are copied to a
                ' list and sorted with GroupeTva's own ordering, so the table rows follow that
                ' sort rather than the collection's enumeration order.
                For Each kvp As KeyValuePair(Of Int32, GroupeTva) In facture.GroupesTva
                    lstTva.Add(kvp.Value)
                Next
                lstTva.Sort()

                icntLigneTA = 0
                For Each tva As GroupeTva In lstTva
                    .TableauSetValeurCellule("Tableau_TVA", 2 + icntLigneTA, 1, tva.CodeTva)
                    .TableauSetValeurCellule("Tableau_TVA", 2 + icntLigneTA, 2, tva.TotalHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + icntLigneTA, 3, tva.TauxTva.ToPourcentString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + icntLigneTA, 4, tva.TotalTva.ToCurrencyString(2))
                    icntLigneTA += 1
                Next

                ' Remplissage du Tableau de Total
                .TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                ' The totals table holds the invoice's net HT, VAT and TTC in column 2 of rows 1
                ' to 3.
                .TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                .TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))

            End With

            e.Handled = True

        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Facture, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            ArgumentNullException.ThrowIfNull(e)

            ' Reset uses the same cleanup as the write: rows added to the article and VAT tables
            ' are removed, and the rows that remain are cleared.
            NettoyageTableaux(e.Document)

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Brings the three tables back to their template shape. The article and VAT tables keep
        ''' only rows 1 and 2, with row 2 emptied, and the totals table has its value column
        ''' cleared. It runs before rows are added in the write; otherwise rows left from an earlier
        ''' write would add to the new ones.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(ByVal doc As GallaTor.Office.Interop.WordDocument)
            With doc

                ' Nettoyage ligne ajoutée dans le document. La première ligne du Tableau des articles existe déjà.
                For cle As Int32 = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    ' Rows are deleted from the last one down to row 3, so no deletion shifts the
                    ' index of a row still to be deleted. Rows 1 and 2 stay, and with two rows or
                    ' fewer the loop does not run.
                    .TableauSupprimeLigne("Tableau_Articles", cle)
                Next

                ' Nettoyage  contenue de la première ligne
                .TableauEffaceContenuLigne("Tableau_Articles", 2)

                ' Nettoyage ligne ajoutée dans le document, du Tableau des TVA
                For cle As Int32 = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", cle)
                Next

                ' Nettoyage  contenue de la première ligne
                .TableauEffaceContenuLigne("Tableau_TVA", 2)

                ' Nettoyage  contenue des valeurs du Tableau Total
                .TableauEffaceContenuColonne("Tableau_Total", 2)

            End With

        End Sub

    End Class
End Namespace
