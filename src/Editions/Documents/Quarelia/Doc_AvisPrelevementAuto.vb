' Fills a Word template for a direct-debit notice, using an invoice. OnDocumentBeginWriteData
' writes only when the invoice's discount rate is zero and cancels the edition otherwise. It
' writes the recipient and invoice addresses, dates, order, bank details and an optional
' milk-recording controller line, then the article, VAT and total tables. NettoyageTableaux puts
' the tables back to one data row and an empty totals column. It runs before rows are added and
' again from OnDocumentResetWrittenData.
Imports System.ArgumentNullException
Imports System.Globalization.CultureInfo
Imports System.IO
Imports GallaTor.Extensions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Office.Interop
Namespace Editions.Documents.Quarelia
    Friend NotInheritable Class Doc_AvisPrelevementAuto
        Inherits LordarenWordDocument(Of Facture)

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Avis de pr�l�vement Chambre R�gionale"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ThrowIfNull(e, NameOf(e))
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR_Avis de prelevement.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ThrowIfNull(e, NameOf(e))

            Dim cheptel As Elevage.Objets.Arsoe.Cheptel = Nothing
            Dim facture As Facture = e.DataEntity
            Dim prestation As Prestation = facture.Prestation


            ' A non-zero invoice discount rate cancels the notice; the event is still marked as
            ' handled at the end of the method.
            If facture.TauxRemiseFacture = 0 Then
                Dim dateHeureEdition As Date
                Dim typeAvis As String

                Dim numTiers As String = facture.Tiers.FormattedNumeroTiers
                If facture.Tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
                    ' A cheptel is looked for only on breeder tiers; TryCast yields Nothing when
                    ' the tiers is not a Cheptel.
                    cheptel = TryCast(facture.Tiers, Elevage.Objets.Arsoe.Cheptel)
                End If

                Dim adresse As GallaTor.Domain.Entities.IAdresse

                ' The recipient block uses the cheptel's mailing address when one was found and
                ' the invoice itself otherwise, because the invoice serves as an IAdresse. The
                ' invoice address is also printed on its own in the fields ending in Fact.
                If cheptel Is Nothing Then
                    adresse = facture
                Else
                    adresse = cheptel.AdresseCourrier
                End If

                facture.RecalculTotaux()

                ' A notice that was edited before keeps the date of its first edition; a first
                ' edition uses the current time.
                If facture.EditionAvisPrelevement Is Nothing Then
                    dateHeureEdition = DateTime.Now
                Else
                    dateHeureEdition = facture.EditionAvisPrelevement.SuiviInitial.DateHeureEdition
                End If

                Dim doc As WordDocument = e.Document
                doc.FormFieldSetValue("NumAvis", facture.LibelleNumeroOrdreComplet)
                doc.FormFieldSetValue("NumTitre", facture.LibelleNumeroTitreComplet)

                Dim commande As Commande = facture.Commande
                ' Without an order, NumCommande shows a dash between spaces.
                If commande Is Nothing Then
                    doc.FormFieldSetValue("NumCommande", " - ")
                Else
                    doc.FormFieldSetValue("NumCommande", commande.LibelleNumeroCommandeComplet)
                End If

                doc.FormFieldSetValue("DtSaisie", facture.DateCreation.ToShortDateString)
                doc.FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                doc.FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                doc.FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                doc.FormFieldSetValue("DtEdition", dateHeureEdition.ToShortDateString)
                doc.FormFieldSetValue("NumTiers", numTiers)

                ' NumCompta shows the tiers's accounting code in parentheses, or stays empty when
                ' there is none.
                If String.IsNullOrEmpty(facture.Tiers.CodeOctagri) Then
                    doc.FormFieldSetValue("NumCompta", "")
                Else
                    doc.FormFieldSetValue("NumCompta", "(" & facture.Tiers.CodeOctagri & ")")
                End If

                doc.FormFieldSetValue("NomEleveurFact", facture.Destinataire1)
                doc.FormFieldSetValue("AdresseFact", facture.AdresseSeuleFormatted.ToPrintString)
                doc.FormFieldSetValue("CPVilleFact", facture.CodePostalCommune)

                ' TypeAvis is the prestation's print label, followed by " - " and the year-month
                ' label when the invoice has one.
                If String.IsNullOrEmpty(facture.LibelleAnneeMoisCL) Then
                    typeAvis = prestation.LibellePrestationForPrint
                Else
                    typeAvis = prestation.LibellePrestationForPrint & " - " & facture.LibelleAnneeMoisCL
                End If

                doc.FormFieldSetValue("TypeAvis", typeAvis)

                doc.FormFieldSetValue("DtEcheance", facture.DemandeFacturation.DateReglement.ToShortDateString)

                ' Bank name and RIB are written when the invoice has a direct-debit agreement;
                ' otherwise only a full stop is printed.
                If facture.AdhesionPrelevement IsNot Nothing Then
                    doc.FormFieldSetValue("InfoBanque", facture.AdhesionPrelevement.NomBanque & " n� " & facture.AdhesionPrelevement.RibComplet & ".")
                Else
                    doc.FormFieldSetValue("InfoBanque", ".")
                End If

                ' typeAvis is reused for the controller line, with a single space as the default
                ' so the field prints blank when no controller applies.
                typeAvis = " "

                ' The controller line is written only for CLAIT prestations that have a sector
                ' code, and only when that sector exists. GetSecteur is reached only after
                ' SecteurExists confirms the sector.
                If Not String.IsNullOrEmpty(facture.SecteurCL) AndAlso prestation IsNot Nothing AndAlso prestation.CodeCategorie = "CLAIT" Then
                    Dim secteur As Elevage.Objets.Arsoe.Secteur = Nothing
                    If Elevage.Objets.Arsoe.Secteur.SecteurExists(facture.SecteurCL) Then
                        secteur = Elevage.Objets.Arsoe.Secteur.GetSecteur(facture.SecteurCL)
                    End If

                    If secteur IsNot Nothing Then
                        typeAvis = "Votre contr�leur laitier : " & secteur.NumeroSecteur & " - " & secteur.NomControleur
                    End If

                End If

                doc.FormFieldSetValue("ControleurLaitier", typeAvis)

                'GESTION DES ARTICLES
                NettoyageTableaux(e.Document)

                ' Rows are sized from the invoice's own articles and VAT groups. Row 2 survives
                ' the reset, so Count - 1 rows are added; for example, 4 articles add 3 rows and
                ' fill rows 2 to 5.
                If facture.Articles.Count > 1 Then
                    doc.TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                End If

                If facture.GroupesTva.Count > 1 Then
                    doc.TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                End If

                Dim index As Integer = 0

                Dim formatNombreElements As String = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
                For Each article In facture.Articles
                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 1, article.NombreElement.ToCustomString(formatNombreElements))

                    ' For CLAIT invoices observations are never printed. Otherwise, non-empty
                    ' observations go on a second line in parentheses.
                    If String.IsNullOrEmpty(article.Observations) Or facture.CodeCategoriePrestation = "CLAIT" Then
                        doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, article.TarifArticleLibelle)
                    Else
                        doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(article.TarifArticleLibelle, article.Observations))
                    End If

                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 4, article.Net.HT.ToCurrencyString(2))
                    ' The VAT code comes straight from the article's tariff, with no lookup in the
                    ' VAT groups.
                    doc.TableauSetValeurCellule("Tableau_Articles", 2 + index, 5, article.TarifArticleCodeTva)

                    index += 1
                Next

                'Tableau TVA
                Dim listeGroupeTva As New List(Of GroupeTva)
                ' The groups are copied out of the invoice's dictionary and sorted with
                ' GroupeTva's comparison, so the rows do not follow dictionary order.
                For Each valeur In facture.GroupesTva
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
                doc.TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                ' Together with the row above, rows 1 to 3 of the totals table take HT, VAT and
                ' TTC from the invoice's Net amount, which RecalculTotaux refreshed earlier.
                doc.TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                doc.TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))

                doc = Nothing

            Else
                e.Cancel = True

            End If

            ' Handled is set whether the notice was written or cancelled.
            e.Handled = True

        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ThrowIfNull(e, NameOf(e))
            ' Puts the tables back into their template shape so the notice can be written again.
            NettoyageTableaux(e.Document)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Deletes rows from the bottom up to row 3, so the index of a row still to be deleted
        ''' never shifts, and then empties row 2. The totals table keeps its rows and only column 2
        ''' is cleared. The write step needs this exact shape before it inserts Count - 1 rows.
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
