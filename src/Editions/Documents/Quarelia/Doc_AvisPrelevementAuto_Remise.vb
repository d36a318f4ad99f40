' Fills a Word template with a discount notice for an invoice paid by automatic debit.
' OnLoadingDocuments picks the template under the Facturation folder. OnDocumentBeginWriteData
' cancels the invoice when its discount rate is zero; otherwise it writes form fields and the
' article, VAT and total tables. NettoyageTableaux cuts the two growing tables back to a single
' empty data row. It runs both before each write and on reset, so every invoice sizes its tables
' from the same starting shape.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports System.IO

Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_AvisPrelevementAuto_Remise
        Inherits LordarenWordDocument(Of Facture)

#Region " Constructeur "

        Public Sub New(
            services As IServiceProvider,
            nombreExemplaires As Integer
            )
            MyBase.New(
                services,
                nombreExemplaires
                )
        End Sub

#End Region

#Region " Propri�t�s "

        ''' <summary>
        ''' Fixed label for this edition; it does not depend on the invoice.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Return "Avis de pr�l�vement Chambre R�gionale"
            End Get
        End Property

#End Region

#Region " OnLoadingDocuments "

        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e)
            ' Only the file name is set here; everything else on the event arguments is left as
            ' the base call set it.
            e.ModeleFileName = Path.Combine(
                Me.ModeleDirectory.FullName,
                "Facturation",
                "DALROLOR_Avis de prelevement Remise.doc"
                )
        End Sub

#End Region

#Region " OnDocumentBeginWriteData / OnDocumentResetWrittenData "

        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e)
            ' The invoice comes from the event. Its Prestation is read once and reused for the
            ' notice title and the milk-recording block.
            Dim facture = e.DataEntity
            Dim prestation As Prestation = facture.Prestation
            ' A zero discount leaves nothing to announce, so the document is cancelled and no
            ' field is written. Handled is still set at the end.
            If facture.TauxRemiseFacture = 0D Then
                e.Cancel = True
            Else
                ' ----- Tiers
                Dim numeroTiers = facture.Tiers.FormattedNumeroTiers
                ' For a breeder whose Tiers really is a Cheptel, the herd's mailing address is
                ' used. For any other case, the invoice's own address is used through IAdresse.
                Dim cheptel As Cheptel = Nothing
                If facture.Tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
                    cheptel = TryCast(facture.Tiers, Cheptel)
                End If
                Dim adresse = If(cheptel Is Nothing, CType(facture, GallaTor.Domain.Entities.IAdresse), cheptel.AdresseCourrier)
                ' ----- Totaux
                facture.RecalculTotaux()
                ' ----- Edition
                Dim dateEdition = If(facture.EditionAvisPrelevement Is Nothing,
                                     Date.Now,
                                     facture.EditionAvisPrelevement.SuiviInitial.DateHeureEdition)
                ' ----- Ecriture
                With e.Document
                    .FormFieldSetValue("NumAvis", facture.LibelleNumeroOrdreComplet)
                    .FormFieldSetValue("NumTitre", facture.LibelleNumeroTitreComplet)
                    Dim commande = facture.Commande
                    If commande Is Nothing Then
                        .FormFieldSetValue("NumCommande", " - ")
                    Else
                        .FormFieldSetValue("NumCommande", commande.LibelleNumeroCommandeComplet)
                    End If
                    .FormFieldSetValue("DtSaisie", facture.DateCreation.ToShortDateString)
                    .FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                    .FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                    .FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                    .FormFieldSetValue("DtEdition", dateEdition.ToShortDateString)
                    .FormFieldSetValue("NumTiers", numeroTiers)

                    ' The accounting code is shown in parentheses, for example "(A12)". When it is
                    ' null or empty, the field is blanked instead.
                    If String.IsNullOrEmpty(facture.Tiers.CodeOctagri) Then
                        .FormFieldSetValue("NumCompta", "")
                    Else
                        .FormFieldSetValue("NumCompta", "(" & facture.Tiers.CodeOctagri & ")")
                    End If
                    .FormFieldSetValue("NomEleveurFact", facture.Destinataire1)
                    .FormFieldSetValue("AdresseFact", facture.AdresseSeuleFormatted.ToPrintString)
                    .FormFieldSetValue("CPVilleFact", facture.CodePostalCommune)

                    ' The title is the print label of the service, with " - " and the month label
                    ' appended when one exists. For example, with labels "Analyses" and "Mars",
                    ' the title is "Analyses - Mars".
                    Dim typeAvis = If(String.IsNullOrEmpty(facture.LibelleAnneeMoisCL),
                                      prestation.LibellePrestationForPrint,
                                      prestation.LibellePrestationForPrint & " - " & facture.LibelleAnneeMoisCL)
                    .FormFieldSetValue("TypeAvis", typeAvis)
                    ' P2 formats the rate as a percentage with two decimals, so a rate of 0.05
                    ' prints as "Remise 5.00 %" (the exact form depends on culture). The same rate
                    ' feeds the message sentence below.
                    .FormFieldSetValue("Remise", "Remise {0:P2}".ToFormat(facture.TauxRemiseFacture))
                    .FormFieldSetValue("MessageRemise", "Une remise de {0:P2} vous a �t� accord�e sur cette prestation car vous avez choisi de payer par pr�l�vement automatique.".ToFormat(facture.TauxRemiseFacture))
                    .FormFieldSetValue("DtEcheance", facture.DemandeFacturation.DateReglement.ToShortDateString)
                    ' ----- Information banque
                    If facture.AdhesionPrelevement IsNot Nothing Then
                        .FormFieldSetValue("InfoBanque", facture.AdhesionPrelevement.NomBanque & " n� " & facture.AdhesionPrelevement.RibComplet & ".")
                    Else
                        .FormFieldSetValue("InfoBanque", ".")
                    End If
                    ' ----- Informations CL
                    typeAvis = " "
                    ' The controller is printed only when the invoice has a sector, its service
                    ' belongs to category CLAIT, and that sector exists. The sector is looked up
                    ' only after SecteurExists confirms it.
                    If Not String.IsNullOrEmpty(facture.SecteurCL) Then
                        If prestation IsNot Nothing Then
                            If prestation.CodeCategorie = "CLAIT" Then
                                Dim secteurCL As Secteur = Nothing
                                If Secteur.SecteurExists(facture.SecteurCL) Then
                                    secteurCL = Secteur.GetSecteur(facture.SecteurCL)
                                End If
                                If secteurCL IsNot Nothing Then
                                    typeAvis = "Votre contr�leur laitier : " & secteurCL.NumeroSecteur & " - " & secteurCL.NomControleur
                                End If
                            End If
                        End If
                    End If
                    .FormFieldSetValue("ControleurLaitier", typeAvis)
                    ' ----- Lignes articles
                    NettoyageTableaux(e.Document)
                    ' Count - 1 rows are added after row 2, so rows 2 to Count + 1 exist. For
                    ' example, 3 articles add 2 rows and fill rows 2, 3 and 4 as cpt goes 0, 1, 2.
                    ' A single article reuses row 2 without adding any rows.
                    If facture.Articles.Count > 1 Then .TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                    If facture.GroupesTva.Count > 1 Then .TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                    Dim cpt = 0
                    ' One format serves every row. Quantities use two decimals if any article has
                    ' a decimal quantity; otherwise all are whole numbers.
                    Dim formatQte = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
                    For Each a In facture.Articles
                        .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 1, a.NombreElement.ToCustomString(formatQte))
                        ' Observations appear on a second line in parentheses under the article
                        ' label. Category CLAIT never shows them, even when they are present.
                        If String.IsNullOrEmpty(a.Observations) Or facture.CodeCategoriePrestation = "CLAIT" Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 2, a.TarifArticleLibelle)
                        Else
                            .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(a.TarifArticleLibelle, a.Observations))
                        End If
                        ' Gross unit price uses 2 decimals, unit total uses 3, and net excluding
                        ' tax uses 2.
                        .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 3, a.MontantUnitBrutHT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 4, a.MontantUnitTotalHT.ToCurrencyString(3))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 5, a.Net.HT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + cpt, 6, a.TarifArticleCodeTva)
                        cpt += 1
                    Next
                    ' ----- Groupes TVA
                    Dim groupes As New List(Of GroupeTva)
                    For Each g As KeyValuePair(Of Integer, GroupeTva) In facture.GroupesTva
                        groupes.Add(g.Value)
                    Next
                    groupes.Sort()
                    ' The counter restarts, so VAT rows also begin at row 2.
                    cpt = 0
                    For Each g In groupes
                        .TableauSetValeurCellule("Tableau_TVA", 2 + cpt, 1, g.CodeTva)
                        .TableauSetValeurCellule("Tableau_TVA", 2 + cpt, 2, g.TotalHT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + cpt, 3, g.TauxTva.ToPourcentString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + cpt, 4, g.TotalTva.ToCurrencyString(2))
                        cpt += 1
                    Next
                    ' ----- Totaux
                    .TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                    ' Rows 1 to 3 of column 2 of the totals table hold net excluding tax, tax, and
                    ' tax-included totals.
                    .TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))
                End With
            End If
            ' Handled is set on both the cancelled and the written paths.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ArgumentNullException.ThrowIfNull(e)
            ' ----- Nettoyage tableaux
            NettoyageTableaux(e.Document)
            e.Handled = True
        End Sub

        Private Shared Sub NettoyageTableaux(doc As WordDocument)
            With doc
                ' Rows are deleted from the last one down to row 3. Going backwards keeps the
                ' index of each remaining row stable while deleting. Row 2 is kept and only
                ' emptied.
                For i = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", i)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)
                ' -----
                For i = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", i)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)
                ' -----
                .TableauEffaceContenuColonne("Tableau_Total", 2)
            End With
        End Sub

#End Region

    End Class

End Namespace
