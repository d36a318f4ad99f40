' Writes a service copy of a title from a Facture into a Word template: header fields, the
' recipient's address, an article table, a VAT table and a totals table. OnDocumentBeginWriteData
' first recalculates the invoice totals and fills the fields. It then calls NettoyageTableaux to
' reduce both tables to a single blank data row, grows them to the needed size and fills them row
' by row from row 2. OnDocumentResetWrittenData calls the same cleanup, so a reset returns the
' tables to that single-row state.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Domain.Entities
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Entities
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>Copie service d'un titre Chambre R�gionale</summary>
    Friend NotInheritable Class Doc_DetailTitre
        Inherits LordarenWordDocument(Of Facture)

        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return "Copie service d'un titre Chambre R�gionale"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR_DetailTitre.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            Dim facture As Facture = e.DataEntity
            Dim prestation As Prestation = facture.Prestation

            ' *** Initialisation des variables pour acc�s plus rapide
            Dim dtEditionTitre As Date
            Dim numeroTiersFormatted As String
            Dim cheptel As Cheptel = Nothing
            Dim adresse As IAdresse

            ' Prestation
            Dim prestationLibelle As String

            ' Initialisation des variables
            numeroTiersFormatted = facture.Tiers.FormattedNumeroTiers
            ' Only breeders are looked up as a Cheptel; TryCast gives Nothing when the
            ' tiers is not one.
            If facture.Tiers.NumeroTiers.TypeTiers = TypeTiersEnum.Eleveur Then
                cheptel = TryCast(facture.Tiers, Cheptel)
            End If

            ' A breeder found as a Cheptel uses its mailing address. In every other case,
            ' including a breeder whose tiers is not a Cheptel, the invoice itself serves as the
            ' address.
            adresse = If(cheptel Is Nothing, DirectCast(facture, IAdresse), cheptel.AdresseCourrier)

            ' Runs before any total or VAT group is read, so Net and GroupesTva below reflect the
            ' current articles.
            facture.RecalculTotaux()

            ' The edition date is the first edition of the receipt when a receipt exists;
            ' otherwise it is the current date and time.
            dtEditionTitre = If(facture.EditionRecu Is Nothing, Date.Now, facture.EditionRecu.SuiviInitial.DateHeureEdition)

            ' *** Formatages sp�cifiques
            ' Prestation
            prestationLibelle = If(String.IsNullOrEmpty(facture.LibelleAnneeMoisCL),
                                    prestation.LibellePrestationForPrint,
                                    prestation.LibellePrestationForPrint & " - " & facture.LibelleAnneeMoisCL)

            ' *** Ecriture des valeurs
            With e.Document
                .FormFieldSetValue("NumFact", facture.LibelleNumeroOrdreComplet)
                Dim commande As Commande = facture.Commande
                ' A missing order still fills the field, with " - "; a missing billing request
                ' likewise gets " - " and the "--/--/----" date placeholder.
                If commande Is Nothing Then
                    .FormFieldSetValue("NumCommande", " - ")
                Else
                    .FormFieldSetValue("NumCommande", commande.LibelleNumeroCommandeComplet)
                End If
                .FormFieldSetValue("DtSaisie", facture.DateCreation.ToShortDateString)
                Dim demandeFac As DemandeFacturation = facture.DemandeFacturation
                If demandeFac Is Nothing Then
                    .FormFieldSetValue("NumDemFact", " - ")
                    .FormFieldSetValue("DtDemFact", "--/--/----")
                Else
                    .FormFieldSetValue("NumDemFact", demandeFac.LibelleNumeroDemandeComplet)
                    .FormFieldSetValue("DtDemFact", demandeFac.DateValidation.ToShortDateString)

                End If

                .FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                .FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                .FormFieldSetValue("DtEdition", dtEditionTitre.ToShortDateString)
                .FormFieldSetValue("NumTitreComplet", facture.LibelleNumeroTitreComplet)
                .FormFieldSetValue("NumTiers", numeroTiersFormatted)
                ' A blank or missing accounting code writes an empty string; otherwise the code is
                ' wrapped in parentheses.
                If String.IsNullOrEmpty(facture.Tiers.CodeOctagri) Then
                    .FormFieldSetValue("NumCompta", "")
                Else
                    .FormFieldSetValue("NumCompta", "(" & facture.Tiers.CodeOctagri & ")")
                End If

                ' These three fields use the invoice's own address, whereas NomEleveur, Adresse
                ' and CPVille above use the address chosen for the recipient.
                .FormFieldSetValue("NomEleveurFact", facture.Destinataire1)
                .FormFieldSetValue("AdresseFact", facture.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVilleFact", facture.CodePostalCommune)

                .FormFieldSetValue("TypeFact", prestationLibelle)

                ' Nettoyage des tableaux
                NettoyageTableaux(e.Document)

                ' Ajout de lignes si besoin
                If facture.Articles.Count > 1 Then
                    ' The cleaned table has one data row at row 2, so only Count - 1 rows are
                    ' added under it. For example, 3 articles add 2 rows, giving rows 2 to 4,
                    ' which the loop fills with indexLigne 0 to 2.
                    .TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                End If
                If facture.GroupesTva.Count > 1 Then
                    .TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                End If

                ' Ecriture
                Dim indexLigne As Integer = 0
                ' One format covers the whole column. When the collection reports decimal counts,
                ' every count prints with N2 (2.5 as 2.50); otherwise every count prints with N0.
                Dim formatInsertion As String = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")

                For Each article As Article In facture.Articles
                    .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 1, article.NombreElement.ToCustomString(formatInsertion))
                    ' Observations are shown only when they are present and the category is not
                    ' "CLAIT". They go on a second line, in parentheses, under the tariff label.
                    If String.IsNullOrEmpty(article.Observations) Or facture.CodeCategoriePrestation = "CLAIT" Then
                        .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 2, article.TarifArticleLibelle)
                    Else
                        .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 2, StringExtensions.ToFormatInvariant("{0}" & vbLf & "({1})", article.TarifArticleLibelle, article.Observations))
                    End If
                    .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 4, article.Net.HT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + indexLigne, 5, article.TarifArticleCodeTva)
                    indexLigne += 1
                Next

                ' The VAT groups are copied out of the keyed collection and sorted with
                ' GroupeTva's own ordering, so the rows follow that ordering rather than the
                ' collection's key order.
                Dim listeTva As New List(Of GroupeTva)
                For Each elt As KeyValuePair(Of Integer, GroupeTva) In facture.GroupesTva
                    listeTva.Add(elt.Value)
                Next
                listeTva.Sort()

                indexLigne = 0
                For Each groupeTva As GroupeTva In listeTva
                    .TableauSetValeurCellule("Tableau_TVA", 2 + indexLigne, 1, groupeTva.CodeTva)
                    .TableauSetValeurCellule("Tableau_TVA", 2 + indexLigne, 2, groupeTva.TotalHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + indexLigne, 3, groupeTva.TauxTva.ToPourcentString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + indexLigne, 4, groupeTva.TotalTva.ToCurrencyString(2))
                    indexLigne += 1
                Next

                ' *** Totaux
                .TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                ' The totals go in column 2 of rows 1 to 3: HT, then VAT, then TTC.
                .TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                .TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))
            End With

            e.Handled = True
        End Sub
        ''' <summary>
        ''' Unlike the begin handler, the reset clears the tables, so the next write starts from one
        ''' blank data row in each.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            ArgumentNullException.ThrowIfNull(e)

            ' *** Nettoyage individuel des tableaux ?
            NettoyageTableaux(e.Document)

            e.Handled = True
        End Sub
        ''' <summary>
        ''' Rows are removed from the last one down to row 3, so deleting a row never shifts an
        ''' index still to be visited. Rows 1 and 2 are kept and row 2 is blanked; with 5 rows, rows
        ''' 5, 4 and 3 are removed. In the totals table, only column 2 (the values) is cleared.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(ByVal doc As WordDocument)
            With doc
                ' Suppression des lignes ?
                For indexLigne As Integer = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", indexLigne)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)
                For indexLigne As Integer = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", indexLigne)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)
                ' Tableau total
                .TableauEffaceContenuColonne("Tableau_Total", 2)
            End With
        End Sub

    End Class

End Namespace
