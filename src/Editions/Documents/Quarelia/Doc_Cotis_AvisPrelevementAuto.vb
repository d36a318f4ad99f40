' Fills a Word template with a direct debit notice for a contribution invoice, using its form
' fields and three tables for articles, VAT and totals. The template path is fixed. The write step
' fills the notice only for qualifying invoices and cancels it for all others. NettoyageTableaux
' resets the article and VAT tables to one empty data row (row 2) and clears the totals column. It
' runs before writing and again on reset, so every entity starts from the same layout. Rows are
' then added to match the article and VAT group counts before cells are written by row index.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia
 Friend NotInheritable Class Doc_Cotis_AvisPrelevementAuto
  Inherits LordarenWordDocument(Of Cotisation)

  Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
   MyBase.New(services, nombreExemplaires)
  End Sub

  Public Overrides ReadOnly Property Description As String
   Get
    Return "Avis de pr�l�vement Cotisation Annuelle - Chambre R�gionale Elevage"
   End Get
  End Property

  Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
   MyBase.OnLoadingDocuments(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' The template path is always ModeleDirectory, then the Facturation folder, then the file name;
   ' no year or model choice is made here.
   e.ModeleFileName = IO.Path.Combine(
    ModeleDirectory.FullName,
    "Facturation",
    "COTIS_DALROLOR_Avis de prelevement Remise.doc")
  End Sub

  Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentBeginWriteData(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' Document de pr�l�vement auto DALROLOR
   Dim Facture = e.DataEntity.Facture
   Dim Prestation = Facture.Prestation
   Dim TypeCotiz = e.DataEntity.TypeCotisation
   Dim Cheptel As Cheptel = Nothing

   ' Only an invoice paid by direct debit, with a title and a non-zero discount rate, gets the
   ' notice; any other invoice is cancelled and marked handled in the Else branch.
   If Facture.EstPrelevement AndAlso Facture.HasTitre AndAlso Facture.TauxRemiseFacture <> 0 Then
    Dim NumTiers = Facture.Tiers.FormattedNumeroTiers
    ' The address comes from the herd only when the third party is a breeder and is really a
    ' Cheptel instance; TryCast yields Nothing otherwise, and the invoice's own address is used.
    If Facture.Tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
     Cheptel = TryCast(Facture.Tiers, Cheptel)
    End If

    Dim AdresseReference As Domain.Entities.IAdresse
    If Cheptel Is Nothing Then
     AdresseReference = Facture
    Else
     AdresseReference = Cheptel.AdresseCourrier
    End If

    ' Totals are recalculated before any amount, VAT group or net value is read below, so the
    ' printed figures match the current articles.
    Facture.RecalculTotaux()

    ' A notice already edited keeps the date of its first edition, so a reprint shows the same
    ' date; a first edition uses the current date.
    Dim DateEdit = If(
     Facture.EditionAvisPrelevement Is Nothing,
     Date.Now,
     Facture.EditionAvisPrelevement.SuiviInitial.DateHeureEdition)

    With e.Document
     .FormFieldSetValue("NumAvis", Facture.LibelleNumeroOrdreComplet)
     .FormFieldSetValue("NumTitre", Facture.LibelleNumeroTitreComplet)
     .FormFieldSetValue("NomEleveur", AdresseReference.Destinataire1)
     .FormFieldSetValue("Adresse", AdresseReference.AdresseSeuleFormatted.ToPrintString)
     .FormFieldSetValue("CPVille", AdresseReference.CodePostalCommune)
     .FormFieldSetValue("DtEdition", DateEdit.ToShortDateString)
     .FormFieldSetValue("NumTiers", NumTiers)
     ' An empty or missing accounting code leaves the field blank; otherwise it is wrapped in
     ' parentheses, so a code ABC prints as (ABC).
     If String.IsNullOrEmpty(Facture.Tiers.CodeOctagri) Then
      .FormFieldSetValue("NumCompta", "")
     Else
      .FormFieldSetValue("NumCompta", String.Concat("(", Facture.Tiers.CodeOctagri, ")"))
     End If

     ' Facturation
     .FormFieldSetValue("NomEleveurFact", Facture.Destinataire1)
     .FormFieldSetValue("AdresseFact", Facture.AdresseSeuleFormatted.ToPrintString)
     .FormFieldSetValue("CPVilleFact", Facture.CodePostalCommune)

     ' R�glement
     .FormFieldSetValue("TypeAvis",
      "{0} - Campagne {1}".ToFormatInvariant(
      Prestation.LibellePrestationForPrint,
      TypeCotiz.Campagne.Notation4Chiffres))

     ' Format P2 multiplies the rate by 100 and keeps two decimals, so a rate of 0.05 shows as
     ' 5.00 percent.
     .FormFieldSetValue("Remise",
      "Remise {0:P2}".ToFormat(Facture.TauxRemiseFacture))

     .FormFieldSetValue("MessageRemise",
      "Une remise de {0:P2} vous a �t� accord�e sur cette prestation car vous avez choisi de payer par pr�l�vement automatique.".ToFormat(Facture.TauxRemiseFacture))

     .FormFieldSetValue("DtEcheance", Facture.DemandeFacturation.DateReglement.ToShortDateString)

     ' Without a direct debit adhesion the bank line is reduced to a single period.
     If Facture.AdhesionPrelevement IsNot Nothing Then
      .FormFieldSetValue("InfoBanque", String.Concat(Facture.AdhesionPrelevement.NomBanque, " n� ", Facture.AdhesionPrelevement.RibComplet, "."))
     Else
      .FormFieldSetValue("InfoBanque", ".")
     End If

     ' Nettoyage des tableaux
     NettoyageTableaux(e.Document)

     ' Ajout d'�ventuelles lignes
     If Facture.Articles.Count > 1 Then
      ' The tables were just reset to one data row, row 2, so Count - 1 rows are added below it;
      ' with 3 articles, 2 rows are added and the articles land in rows 2, 3 and 4.
      .TableauAjouterLignesDessous("Tableau_Articles", 2, Facture.Articles.Count - 1)
     End If

     ' The VAT table grows the same way, one row per VAT group from row 2; with a single group no
     ' row is added.
     If Facture.GroupesTva.Count > 1 Then
      .TableauAjouterLignesDessous("Tableau_TVA", 2, Facture.GroupesTva.Count - 1)
     End If

     ' Ecriture des articles
     Dim i = 0
     ' One number format is chosen for the whole quantity column: two decimals when the articles'
     ' quantities need them, none otherwise.
     Dim FormatNombre = If(Facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
     For Each Article In Facture.Articles
      .TableauSetValeurCellule("Tableau_Articles", 2 + i, 1, Article.NombreElement.ToCustomString(FormatNombre))
      ' The label is printed alone when there are no observations or the category code is CLAIT;
      ' otherwise the observations follow on a new line in parentheses. Or evaluates both tests,
      ' which here only read values.
      If String.IsNullOrEmpty(Article.Observations) Or Facture.CodeCategoriePrestation = "CLAIT" Then
       .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2, Article.TarifArticleLibelle)
      Else
       .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2,
        ("{0}" & vbLf & "({1})").ToFormatInvariant(
         Article.TarifArticleLibelle,
         Article.Observations))
      End If
      ' Unit gross and net amounts use two decimals, the unit total HT uses three, and column 6
      ' carries the article's VAT code.
      .TableauSetValeurCellule("Tableau_Articles", 2 + i, 3, Article.MontantUnitBrutHT.ToCurrencyString(2))
      .TableauSetValeurCellule("Tableau_Articles", 2 + i, 4, Article.MontantUnitTotalHT.ToCurrencyString(3))
      .TableauSetValeurCellule("Tableau_Articles", 2 + i, 5, Article.Net.HT.ToCurrencyString(2))
      .TableauSetValeurCellule("Tableau_Articles", 2 + i, 6, Article.TarifArticleCodeTva)
      i += 1
     Next

     ' Ecriture de la TVA
     Dim ListeGroupeTva As New List(Of GroupeTva)(Facture.GroupesTva.Count)
     ' The VAT groups are read as key/value pairs and only the values are kept, so their printed
     ' order comes from the Sort call and the GroupeTva comparison, not from the collection.
     For Each GroupeTvaArticle In Facture.GroupesTva
      ListeGroupeTva.Add(GroupeTvaArticle.Value)
     Next

     ' Trier les groupes par code TVA
     ListeGroupeTva.Sort()

     ' The counter is reset so VAT groups also start at row 2, matching the rows added earlier.
     i = 0
     For Each GroupeTvaArticle In ListeGroupeTva
      .TableauSetValeurCellule("Tableau_TVA", 2 + i, 1, GroupeTvaArticle.CodeTva)
      .TableauSetValeurCellule("Tableau_TVA", 2 + i, 2, GroupeTvaArticle.TotalHT.ToCurrencyString(2))
      .TableauSetValeurCellule("Tableau_TVA", 2 + i, 3, GroupeTvaArticle.TauxTva.ToPourcentString(2))
      .TableauSetValeurCellule("Tableau_TVA", 2 + i, 4, GroupeTvaArticle.TotalTva.ToCurrencyString(2))
      i += 1
     Next

     ' Total
     .TableauSetValeurCellule("Tableau_Total", 1, 2, Facture.Net.HT.ToCurrencyString(2))
     ' The totals table holds HT, VAT and incl.-tax amounts in rows 1 to 3 of column 2, all taken
     ' from the invoice net after the recalculation above.
     .TableauSetValeurCellule("Tableau_Total", 2, 2, Facture.Net.Tva.ToCurrencyString(2))
     .TableauSetValeurCellule("Tableau_Total", 3, 2, Facture.Net.Ttc.ToCurrencyString(2))
    End With

    e.Handled = True
   Else
    ' Cancel together with Handled drops the notice for this entity without writing any field.
    e.Handled = True
    e.Cancel = True
   End If
  End Sub

  ''' <summary>
  ''' Reset only restores the table layout through NettoyageTableaux; form fields keep the values
  ''' written last.
  ''' </summary>
  Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentResetWrittenData(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   NettoyageTableaux(e.Document)

   e.Handled = True
  End Sub

  ''' <summary>
  ''' Deletes article and VAT rows from the last down to row 3, so a deletion never shifts a row
  ''' still to be removed. It then empties row 2 of each and column 2 of the totals table. A table
  ''' with two rows or fewer skips the loop.
  ''' </summary>
  Private Shared Sub NettoyageTableaux(ByVal doc As Office.Interop.WordDocument)
   With doc
    ' Articles
    For li = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
     .TableauSupprimeLigne("Tableau_Articles", li)
    Next
    .TableauEffaceContenuLigne("Tableau_Articles", 2)

    ' TVA
    For li = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
     .TableauSupprimeLigne("Tableau_TVA", li)
    Next
    .TableauEffaceContenuLigne("Tableau_TVA", 2)

    ' Total
    .TableauEffaceContenuColonne("Tableau_Total", 2)
   End With
  End Sub
 End Class
End Namespace
