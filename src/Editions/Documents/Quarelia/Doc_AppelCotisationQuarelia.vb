' Produces a contribution call (invoice) as a Word document for one Cotisation. The year and model
' number are fixed at construction and choose the title, the template under the "Cotisation"
' folder, which entities print, and which optional fields are written. Writing works in this
' order: filter by invoice type and department, check the font, recalculate totals, work out the
' edition date and reminder rank, then fill the form fields and the article, VAT and total tables.
' NettoyageTableaux must run before the tables are filled and again on reset, because rows are
' added below row 2 on the assumption that only one data row remains.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Core.Entities
Imports Lordaren.Core.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.Extensions
Imports GallaTor.Objets
Imports GallaTor.UI.Core
Imports System.IO
Imports Lordaren.InterServices.Objets
Imports Lordaren.Facturation.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.Documents.Quarelia


    <System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Doc_AppelCotisationQuarelia : Inherits BaseMultiDepartementWordDocument(Of Cotisation)

#Region " Champs privés "

        ''' <summary>
        ''' The year and model are read-only after construction and are compared on every title
        ''' lookup, template choice and write.
        ''' </summary>
        Private ReadOnly _Annee As Annee
        Private ReadOnly _NumModele As NumeroModeleDocument

#End Region

#Region " Constructeurs "

        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As Annee)
            ' Defaults the model to Aucun. With Aucun, 2009 gets the "!! ERROR !!" title and no
            ' template, while 2010 to 2013 get the "Facture et Modalités de paiement" template.
            Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)
        End Sub

        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As Annee, ByVal numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires)
            ' A null year throws ArgumentNullException, but only after the base constructor has
            ' already run.
            ArgumentNullException.ThrowIfNull(annee, NameOf(annee))
            _Annee = annee
            _NumModele = numModele
        End Sub
#End Region


#Region " Overrides "

        Public Overrides ReadOnly Property Description As String
            Get
                ' Titles exist only for 2009 to 2013, and 2009 needs Document1, Document2 or Document3.
                ' Any other combination returns an error marker string instead of throwing.
                Select Case _Annee
                    Case 2009
                        If _NumModele = NumeroModeleDocument.Document1 Then
                            Return "67 - Appel Cotisation Elevage Quarelia - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                            Return "68 - Appel Cotisation Elevage Quarelia - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document3 Then
                            Return "Appel Cotisation Elevage Quarelia - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                        Else
                            Return "!! ERROR !!"
                        End If

                    Case 2010, 2011, 2012, 2013
                        Return "Appel Cotisation Elevage Quarelia - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)

                    Case Else
                        Return "!! ERROR !!"
                End Select
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim chemin As String = Path.Combine(Me.ModeleDirectory.FullName, "Cotisation")

            ' For 2009 with Aucun, or for any year outside 2009 to 2013, ModeleFileName is left as
            ' the base set it.
            If _Annee = 2009 Then
                If _NumModele = NumeroModeleDocument.Document1 Then
                    e.ModeleFileName = Path.Combine(chemin, "COTIS_DALROLOR_67_Facture.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                    e.ModeleFileName = Path.Combine(chemin, "COTIS_DALROLOR_68_Facture.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document3 Then
                    e.ModeleFileName = Path.Combine(chemin, "COTIS_DALROLOR_Facture.doc")
                End If
            ElseIf _Annee >= 2010 And _Annee <= 2013 Then
                If _NumModele = NumeroModeleDocument.Document3 Then
                    e.ModeleFileName = Path.Combine(chemin, "COTIS_DALROLOR_Facture.doc")
                Else
                    e.ModeleFileName = Path.Combine(chemin, "COTIS_DALROLOR_Facture et Modalités de paiement.doc")
                End If
            End If

        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The printed herd number comes from the invoice's Tiers, while the department filter
            ' below uses appel.NumeroTiers.
            Dim facture As Facture = e.DataEntity.Facture
            Dim appel As Cotisation = e.DataEntity
            Dim typeCotis As TypeCotisation = appel.TypeCotisation
            Dim cheptel As String = facture.Tiers.FormattedNumeroTiers

            ' Only invoices of type "F" print. Aucun and Document3 accept any department. Document1
            ' accepts only Bas-Rhin herds, and Document2 accepts only herds outside Bas-Rhin. Every
            ' other case cancels.
            If facture.TypeFacture = "F" AndAlso
                (
                    (_NumModele = NumeroModeleDocument.Aucun Or _NumModele = NumeroModeleDocument.Document3) OrElse
                    If(appel.NumeroTiers.ToDepartement = Departement.Bas_Rhin, _NumModele = NumeroModeleDocument.Document1, _NumModele = NumeroModeleDocument.Document2)
                ) Then

                ' The font check matters only for Aucun and Document3, but the non-short-circuit
                ' And calls CheckFont for every model. On failure the message is shown and the
                ' method returns before any field is written, without setting Cancel or Handled.
                If Not GallaTor.Common.WindowsFont.CheckFont("Code 128") And (_NumModele = NumeroModeleDocument.Document3 Or _NumModele = NumeroModeleDocument.Aucun) Then
                    UserMessage.MessageCritical("Edition impossible", "L'édition de cet appel de cotisation n'est pas possible car la police 'Code 128' n'est pas installée correctement sur votre poste.")
                    Exit Sub
                End If

                'On recalcule les montants
                facture.RecalculTotaux()

                'Calcul de la date d'édition et du N° de rappel
                Dim dateEditionLettre As Date
                ' A value of 0 means a first edition; 1 or more is the reminder number printed on
                ' the letter.
                Dim rangLettre As Byte
                ' With no earlier call edition this is a first edition at the current time.
                ' Otherwise, a reprint reuses the stored rank and date, and a new edition becomes
                ' the next reminder.
                If facture.EditionAppelCotisation Is Nothing Then
                    'en édition initiale
                    dateEditionLettre = Date.Now
                    rangLettre = 0
                Else
                    'en reprint (édition) de rappel
                    If e.ModeEdition = ModeEditionDocument.Reedition Or e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
                        'en reprint => récupération infos du rappel
                        rangLettre = e.EditHistoView.Rang
                        dateEditionLettre = e.EditHistoView.DateHeureEdition
                    Else
                        'en nouvelle édition d'appel
                        dateEditionLettre = Date.Now
                        ' If the last follow-up had rank 1, this letter is reminder 2. A computed
                        ' rank above 255 makes CByte throw OverflowException.
                        rangLettre = CByte(facture.EditionAppelCotisation.DernierSuivi.Rang + 1)
                    End If
                End If

                'Gestion du N° de rang de la lettre (1er, 2ème, 3ème...) 
                Dim rang As String
                Dim rangOrdinal As String
                Dim espaceRap As String
                ' For example, rank 0 gives three empty strings, rank 1 gives "1", "er" and
                ' "RAPPEL", and rank 3 gives "3", "ème" and "RAPPEL".
                If rangLettre = 0 Then
                    rang = "" : rangOrdinal = "" : espaceRap = ""
                ElseIf rangLettre = 1 Then
                    rang = rangLettre.ToNumberString : rangOrdinal = "er" : espaceRap = "RAPPEL"
                Else
                    rang = rangLettre.ToNumberString : rangOrdinal = "ème" : espaceRap = "RAPPEL"
                End If


                'Gestion du n° d'Espece
                Dim especeLib As String
                Dim especeLibPourEntrgmt As String
                Dim especeAbrege As String
                ' Produces three species labels for different fields. The FOIP sub-type appends "
                ' (Forfait)" only to the long bovine label, for example "Bovins (Forfait)". Any
                ' code other than BO or OC puts "#ERROR#" in all three labels.
                Select Case typeCotis.Espece.ValRef
                    Case "BO"
                        especeLib = "Bovins"
                        especeLibPourEntrgmt = "bovine"
                        especeAbrege = "Bovine"
                        If typeCotis.CodeSousTypeCotisation = "FOIP" Then
                            especeLib &= " (Forfait)"
                        End If
                    Case "OC"
                        especeLib = "Ovins / Caprins"
                        especeLibPourEntrgmt = "ovine / caprine"
                        especeAbrege = "Ovi./Cap."
                    Case Else
                        especeLib = "#ERROR#"
                        especeLibPourEntrgmt = "#ERROR#"
                        especeAbrege = "#ERROR#"
                End Select


                With e.Document
                    'Page de garde
                    'Première page, partie haute & 3 lignes en bas à gauche
                    .FormFieldSetValue("Cheptel1", cheptel)
                    .FormFieldSetValue("NumFact1", facture.LibelleNumeroOrdreComplet)
                    .FormFieldSetValue("Rg1", rang)
                    .FormFieldSetValue("Exp1", rangOrdinal)
                    .FormFieldSetValue("Rap1", espaceRap)
                    .FormFieldSetValue("NomEleveur1", facture.Destinataire1)
                    .FormFieldSetValue("Adresse", facture.AdresseSeuleFormatted.ToPrintString)
                    .FormFieldSetValue("CPVille1", facture.CodePostalCommune)
                    .FormFieldSetValue("DtEdition", dateEditionLettre.ToShortDateString)
                    .FormFieldSetValue("Annee1", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("Espece1", especeLib)
                    .FormFieldSetValue("Annee2", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("Espece2", especeLibPourEntrgmt)
                    ' The same invoice total including tax is written again later as Montant2,
                    ' MontantTalon and, for Aucun, MontantVir.
                    .FormFieldSetValue("Montant1", facture.Net.Ttc.ToCurrencyString(2))

                    'Seconde page avec articles de cotis ...
                    'On supprime les lignes du tableau
                    NettoyageTableaux(e.Document)

                    'Ajout des lignes éventuelles
                    If facture.Articles.Count > 1 Then
                        ' Row 2 is the single data row left by NettoyageTableaux, so Count-1 rows
                        ' are added below it. For example, 3 articles add 2 rows and fill rows 2
                        ' to 4. With 0 or 1 article, nothing is added.
                        .TableauAjouterLignesDessous("Tableau_Articles", 2, facture.Articles.Count - 1)
                    End If

                    ' The VAT table follows the same rule: one row per VAT group, starting at row
                    ' 2.
                    If facture.GroupesTva.Count > 1 Then
                        .TableauAjouterLignesDessous("Tableau_TVA", 2, facture.GroupesTva.Count - 1)
                    End If

                    'Articles
                    Dim i As Integer = 0
                    ' One format covers the whole quantity column: N2 when the articles'
                    ' NombreElementsContainsDecimales flag is set, otherwise N0.
                    Dim formatQte As String = If(facture.Articles.NombreElementsContainsDecimales, "N2", "N0")
                    For Each article As Article In facture.Articles
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 1, article.NombreElement.ToCustomString(formatQte))
                        ' When an article has observations, they go on a second line of the label
                        ' cell, in parentheses after a line feed.
                        If String.IsNullOrEmpty(article.Observations) Then
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2, article.TarifArticleLibelle)
                        Else
                            .TableauSetValeurCellule("Tableau_Articles", 2 + i, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(article.TarifArticleLibelle, article.Observations))
                        End If
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 4, article.Net.HT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_Articles", 2 + i, 5, article.TarifArticleCodeTva)
                        i += 1
                    Next

                    'GroupeTVA
                    Dim listeGroupesTva As New List(Of GroupeTva)
                    ' The groups are copied out of the keyed collection into a list so they can be
                    ' sorted with GroupeTva's default comparer. If GroupeTva implements no
                    ' comparison, Sort throws InvalidOperationException.
                    For Each kvp As KeyValuePair(Of Integer, GroupeTva) In facture.GroupesTva
                        listeGroupesTva.Add(kvp.Value)
                    Next
                    listeGroupesTva.Sort()
                    ' The row counter restarts so the VAT rows also begin at row 2.
                    i = 0
                    For Each tva As GroupeTva In listeGroupesTva
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 1, tva.CodeTva)
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 2, tva.TotalHT.ToCurrencyString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 3, tva.TauxTva.ToPourcentString(2))
                        .TableauSetValeurCellule("Tableau_TVA", 2 + i, 4, tva.TotalTva.ToCurrencyString(2))
                        i += 1
                    Next
                    'totaux
                    .TableauSetValeurCellule("Tableau_Total", 1, 2, facture.Net.HT.ToCurrencyString(2))
                    ' Column 2 of Tableau_Total holds the totals before tax, VAT and including tax
                    ' in rows 1 to 3. NettoyageTableaux clears that same column.
                    .TableauSetValeurCellule("Tableau_Total", 2, 2, facture.Net.Tva.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Total", 3, 2, facture.Net.Ttc.ToCurrencyString(2))


                    ' A first edition shows the invoice's own due date. A reminder's due date is
                    ' the edition date plus the delay for that rank; for example, if
                    ' DonneDelaiPaiementRappel returns 15, a letter dated the 10th is due on the
                    ' 25th.
                    If rangLettre = 0 Then
                        .FormFieldSetValue("DtLimite", facture.DateLimitePaiement.ToShortDateString)
                    Else
                        .FormFieldSetValue("DtLimite", dateEditionLettre.AddDays(Cotisation.DonneDelaiPaiementRappel(rangLettre)).ToShortDateString)
                    End If
                    .FormFieldSetValue("Espece3", especeAbrege)
                    .FormFieldSetValue("Annee3", facture.Annee.Notation4Chiffres)
                    .FormFieldSetValue("NumFactSeul", facture.LibelleNumeroOrdre)
                    .FormFieldSetValue("Montant2", facture.Net.Ttc.ToCurrencyString(2))


                    '3ème page différente : relevé d'identité bancaire à compléter par l'éleveur
                    .FormFieldSetValue("Annee4", facture.Annee.Notation4Chiffres)
                    ' The long species label is reused here, unlike Espece3, which takes the
                    ' abbreviated one.
                    .FormFieldSetValue("Espece4", especeLib)

                    '4ème page : Modèle de lettre de rappel a envoyer à l'éleveur

                    'Page 4 : Partie haute avec code barre 
                    .FormFieldSetValue("Rg2", rang)
                    ' The rank fields repeat the values computed above, so reminder number and
                    ' suffix match on both pages.
                    .FormFieldSetValue("Exp2", rangOrdinal)
                    .FormFieldSetValue("Rap2", espaceRap)
                    .FormFieldSetValue("Cheptel2", cheptel)
                    .FormFieldSetValue("NumFact2", facture.LibelleNumeroOrdreComplet)
                    .FormFieldSetValue("NomEleveur2", facture.Destinataire1)
                    .FormFieldSetValue("CPVille2", facture.CodePostalCommune)


                    'Page 4 - 3 lignes en bas à gauche
                    .FormFieldSetValue("Annee5", facture.Annee.Notation4Chiffres)
                    ' Filled for every model, even though only Aucun writes the extra due-date and
                    ' transfer fields below.
                    .FormFieldSetValue("MontantTalon", facture.Net.Ttc.ToCurrencyString(2))

                    ' The barcode is written only for Aucun and Document3, the same models that
                    ' require the Code 128 font.
                    If _NumModele = NumeroModeleDocument.Document3 Or _NumModele = NumeroModeleDocument.Aucun Then
                        ' The printed barcode sequence comes from the Cotisation itself, not from
                        ' the invoice.
                        .FormFieldSetValue("CodeBarre", appel.SequenceCodeBarrePourImpression)
                    End If

                    ' Only Aucun's template has these fields. DtLimite1 and DtLimite2 follow the
                    ' same first-edition and reminder rule as DtLimite.
                    If _NumModele = NumeroModeleDocument.Aucun Then
                        If rangLettre = 0 Then
                            .FormFieldSetValue("DtLimite1", facture.DateLimitePaiement.ToShortDateString)
                            .FormFieldSetValue("DtLimite2", facture.DateLimitePaiement.ToShortDateString)
                        Else
                            .FormFieldSetValue("DtLimite1", dateEditionLettre.AddDays(Cotisation.DonneDelaiPaiementRappel(rangLettre)).ToShortDateString)
                            .FormFieldSetValue("DtLimite2", dateEditionLettre.AddDays(Cotisation.DonneDelaiPaiementRappel(rangLettre)).ToShortDateString)
                        End If
                        .FormFieldSetValue("MontantVir", facture.Net.Ttc.ToCurrencyString(2))
                        .FormFieldSetValue("Espece5", especeAbrege)
                        .FormFieldSetValue("Annee6", facture.Annee.Notation4Chiffres)
                        .FormFieldSetValue("NumCotis", facture.LibelleNumeroOrdre)
                    End If
                End With
            Else
                ' This covers non-"F" invoices and department and model combinations rejected by
                ' the filter.
                e.Cancel = True
            End If

            ' Handled is set both after writing and after cancelling.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))
            'Lettre
            NettoyageTableaux(e.Document)
            ' Clearing the tables on reset returns them to one empty data row, so the next
            ' entity's row count starts from row 2.
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Rows are deleted from the last down to row 3, so removing a row never shifts the index
        ''' of a row still to be deleted. If a table has 2 rows or fewer, its loop does not run. Row
        ''' 2 is then emptied rather than deleted, because it is the row that new rows are inserted
        ''' below.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(ByVal doc As WordDocument)
            With doc
                'Articles
                For i As Integer = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", i)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)

                'Groupes TVA
                For i As Integer = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", i)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)

                'Totaux
                .TableauEffaceContenuColonne("Tableau_Total", 2)
            End With
        End Sub

#End Region

    End Class

End Namespace
