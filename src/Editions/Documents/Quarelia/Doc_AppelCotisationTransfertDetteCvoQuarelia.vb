' Fills a Word template for a cancelled copy of a livestock contribution invoice, using a Facture
' and the Cotisation attached to it. OnLoadingDocuments picks the template file.
' OnDocumentBeginWriteData then recomputes totals, collects the selected articles of the
' contribution and of its linked transfer contribution, and groups them by VAT. It then writes the
' form fields and three tables. NettoyageTableaux cuts the article and VAT tables back to a single
' data row and clears the totals column. It runs before rows are added and again from
' OnDocumentResetWrittenData, so the document can be rewritten without leftover rows.
Imports System.ArgumentNullException
Imports System.Globalization.CultureInfo
Imports GallaTor.Extensions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Office.Interop
Namespace Editions.Documents.Quarelia
    Friend NotInheritable Class Doc_AppelCotisationTransfertDetteCvoQuarelia
        Inherits BaseMultiDepartementWordDocument(Of Facture)


        ''' <summary>
        ''' Year used only by Description; every year written into the document comes from the
        ''' invoice's own Annee instead.
        ''' </summary>
        Private ReadOnly _Annee As GallaTor.Objets.References.Annee

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Integer,
                       ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, nombreExemplaires)
            ' A null year is rejected with ArgumentNullException here, because Description reads
            ' it with no further check.
            ThrowIfNull(annee, NameOf(annee))
            Me._Annee = annee
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return "COPIE ANNULEE : Appel Cotisation Elevage Quarelia - Ann�e {0}".ToFormatInvariant(Me._Annee.Notation4Chiffres)
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ThrowIfNull(e, NameOf(e))
            ' The template is read from the Cotisation subfolder of the base class's template
            ' directory.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "Cotisation", "COTIS_DALROLOR_Facture Cvo Annulee.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ThrowIfNull(e, NameOf(e))

            Dim facture As Facture = e.DataEntity
            ' Precondition: the invoice must carry a ComplementCotisation that has a
            ' TypeCotisation, since both are read here with no null check.
            Dim cotisation As Cotisation = e.DataEntity.ComplementCotisation
            Dim typeDette As TypeCotisation = cotisation.TypeCotisation

            Dim numeroTiers As String = facture.Tiers.FormattedNumeroTiers

            facture.RecalculTotaux()

            ' The edition date is the date of the first recorded edition of the contribution call,
            ' not the current clock, so EditionAppelCotisation must exist.
            Dim dateHeureEdition As Date = facture.EditionAppelCotisation.SuiviInitial.DateHeureEdition

            Dim espece As String
            Dim especePourTexteLongComplet As String
            Dim especePourTitre2 As String

            ' The template needs three wordings of the species: a plural label for Espece1, an
            ' adjective for the body text in Espece2 and a short title form for Espece3. An
            ' unknown species code prints #ERROR# in all three instead of throwing.
            Select Case typeDette.Espece.ValRef
                Case "BO"
                    espece = "Bovins"
                    especePourTexteLongComplet = "bovine"
                    especePourTitre2 = "Bovine"
                    ' Only the short label gets the flat-rate suffix for the FOIP sub-type, giving
                    ' "Bovins (Forfait)"; the other two wordings stay unchanged.
                    If typeDette.CodeSousTypeCotisation = "FOIP" Then
                        espece &= " (Forfait)"
                    End If
                Case "OC"
                    espece = "Ovins / Caprins"
                    especePourTexteLongComplet = "ovine / caprine"
                    especePourTitre2 = "Ovi./Cap."
                Case Else
                    'Espece inconnu
                    espece = "#ERROR#"
                    especePourTexteLongComplet = "#ERROR#"
                    especePourTitre2 = "#ERROR#"
            End Select


            'Regroupement par TVA
            Dim groupeTvaDictionary As New GroupeTvaDictionary
            ' Selected articles of the contribution come first, then those of the linked transfer
            ' contribution. This order sets the article table rows. Each article is also added to
            ' the VAT grouping that feeds the VAT table and column 5 of the article table.
            Dim listeArticleSelectionnes As New List(Of CotisationArticle)

            'Articles SELECTIONNES 
            For Each article In cotisation.ArticlesTous.Values
                If article.Selectionne Then
                    listeArticleSelectionnes.Add(article)
                    groupeTvaDictionary.AddArticle(article)
                End If
            Next

            For Each article In cotisation.CotisationTransfertAtm.ArticlesTous.Values
                If article.Selectionne Then
                    listeArticleSelectionnes.Add(article)
                    groupeTvaDictionary.AddArticle(article)
                End If
            Next

            ' The grand total is the sum of the selected articles' Net amounts, not the invoice
            ' total, so Montant1 and Tableau_Total match the printed rows.
            Dim montantNetTotal As New Montant
            For Each article In listeArticleSelectionnes
                montantNetTotal.Add(article.Net)
            Next

            Dim doc As WordDocument = e.Document

            ' Recipient and address fields come from the invoice itself; Cheptel1 gets the
            ' formatted tiers number.
            doc.FormFieldSetValue("Cheptel1", numeroTiers)
            doc.FormFieldSetValue("NumFact1", facture.LibelleNumeroOrdreComplet)
            doc.FormFieldSetValue("NomEleveur1", facture.Destinataire1)
            doc.FormFieldSetValue("Adresse", facture.AdresseSeuleFormatted.ToPrintString)
            doc.FormFieldSetValue("CPVille1", facture.CodePostalCommune)
            doc.FormFieldSetValue("DtEdition", dateHeureEdition.ToShortDateString)
            doc.FormFieldSetValue("Annee1", facture.Annee.Notation4Chiffres)
            doc.FormFieldSetValue("Espece1", espece)
            doc.FormFieldSetValue("Annee2", facture.Annee.Notation4Chiffres)
            doc.FormFieldSetValue("Espece2", especePourTexteLongComplet)

            doc.FormFieldSetValue("Montant1", montantNetTotal.Ttc.ToCurrencyString(2))

            ' The tables must be back to one data row before rows are added; otherwise rows from
            ' an earlier write would remain and the row count would be wrong.
            NettoyageTableaux(e.Document)

            ' Row 2 is the first data row and survives the reset, so only Count - 1 rows are
            ' inserted under it. For example, 3 articles add 2 rows and fill rows 2 to 4. An empty
            ' list leaves row 2 blank.
            If listeArticleSelectionnes.Count > 1 Then
                doc.TableauAjouterLignesDessous("Tableau_Articles", 2, listeArticleSelectionnes.Count - 1)
            End If

            'Tableau TVA
            If groupeTvaDictionary.Count > 1 Then
                doc.TableauAjouterLignesDessous("Tableau_TVA", 2, groupeTvaDictionary.Count - 1)
            End If

            Dim index As Integer = 0
            ' Quantities print with two decimals when the invoice's article collection reports
            ' decimal quantities, otherwise as whole numbers.
            Dim formatNombreElements As String = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
            For Each regroupementArticle In listeArticleSelectionnes
                doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 1, regroupementArticle.NombreElement.ToCustomString(formatNombreElements))

                ' When an article has observations, they go on a second line in parentheses under
                ' the tariff label.
                If String.IsNullOrEmpty(regroupementArticle.Observations) Then
                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, regroupementArticle.TarifArticleLibelle)
                Else
                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(regroupementArticle.TarifArticleLibelle, regroupementArticle.Observations))
                End If

                doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 3, regroupementArticle.TarifArticleMontantUnitHT.ToCurrencyString(2))
                doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 4, regroupementArticle.Net.HT.ToCurrencyString(2))
                ' The VAT code is read from the group the article joined, looked up by the
                ' article's VAT sector id, so every article has a matching group.
                doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 5, groupeTvaDictionary.Item(regroupementArticle.TarifArticleCodeIdSecteurTva).CodeTva)

                index += 1
            Next


            ' The groups are copied into a list and sorted with GroupeTva's own comparison, so the
            ' VAT table order does not depend on dictionary order.
            Dim listeGroupeTva As New List(Of GroupeTva)
            For Each valeur In groupeTvaDictionary
                listeGroupeTva.Add(valeur.Value)
            Next

            listeGroupeTva.Sort()
            index = 0
            For Each grpTva In listeGroupeTva
                doc.TableauSetValeurCellule("Tableau_TVA", 2 + index, 1, grpTva.CodeTva)
                doc.TableauSetValeurCellule("Tableau_TVA", 2 + index, 2, grpTva.TotalHT.ToCurrencyString(2))
                doc.TableauSetValeurCellule("Tableau_TVA", 2 + index, 3, grpTva.TauxTva.ToPourcentString(2))
                doc.TableauSetValeurCellule("Tableau_TVA", 2 + index, 4, grpTva.TotalTva.ToCurrencyString(2))
                index += 1
            Next

            'Total g�n�ral
            doc.TableauSetValeurCellule("Tableau_Total", 1, 2, montantNetTotal.HT.ToCurrencyString(2))
            ' Together with the row above, rows 1 to 3 of the totals table hold HT, VAT and TTC in
            ' column 2, all taken from the summed selected articles.
            doc.TableauSetValeurCellule("Tableau_Total", 2, 2, montantNetTotal.Tva.ToCurrencyString(2))
            doc.TableauSetValeurCellule("Tableau_Total", 3, 2, montantNetTotal.Ttc.ToCurrencyString(2))

            doc.FormFieldSetValue("DtLimite", facture.DateLimitePaiement.ToShortDateString)
            doc.FormFieldSetValue("Espece3", especePourTitre2)
            doc.FormFieldSetValue("Annee3", facture.Annee.Notation4Chiffres)
            doc.FormFieldSetValue("NumFactSeul", facture.LibelleNumeroOrdre)

            doc = Nothing
            e.Handled = True

        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            ThrowIfNull(e, NameOf(e))
            ' Puts the tables back into their template shape so the document can be written again.
            NettoyageTableaux(e.Document)

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Rows are deleted from the last one down to row 3, so deleting one never shifts the index
        ''' of a row still to be deleted. Rows 1 and 2 are kept, and row 2 is then emptied. A table
        ''' with two rows or fewer skips the loop. The totals table keeps its rows and only column 2
        ''' is cleared.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(ByVal doc As WordDocument)

            With doc
                'Tableau_Articles
                For i As Integer = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", i)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)
                'Tableau_TVA
                For i As Integer = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", i)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)
                'Tableau_Total
                .TableauEffaceContenuColonne("Tableau_Total", 2)
            End With

        End Sub

    End Class
End Namespace
