' Fills a Word template for a membership fee call, or a numbered reminder, from a Cotisation and
' its invoice. The loading hook picks the template file. The write hook first checks that the
' barcode font is installed and that there are no optional articles. It then works out the edition
' rank and date, sets named form fields over three pages, and fills the article, VAT and total
' tables. The tables must first be reduced by NettoyageTableaux to one blank data row (row 2),
' because row insertion and cell writes count from that row; the reset hook runs the same cleanup.
Imports System.Runtime.Versioning
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.Objets.References
Imports GallaTor.Common
Imports GallaTor.UI.Core
Imports GallaTor.Extensions
Imports Lordaren.Facturation.Objets
Imports Lordaren.Core.Editions

Namespace Editions.Documents.DorbeTec
''' <summary>
''' Together the two attributes mark the class as usable only on Windows from version 6.1.7600
''' onward, so the platform analyzer flags calls from other targets.
''' </summary>
<UnsupportedOSPlatform("windows")>
<SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Doc_AppelCotisation_DorbeTec
    Inherits LordarenWordDocument(Of Cotisation)

    ''' <summary>
    ''' Passes the service provider and copy count straight to the base document; the class keeps no
    ''' state of its own.
    ''' </summary>
    Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
        MyBase.New(services, nombreExemplaires)
    End Sub

    Public Overrides ReadOnly Property Description As String
        Get
            Return "Appel de cotisation - DorbeTec"
        End Get
    End Property

    Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
        MyBase.OnLoadingDocuments(e)
        ArgumentNullException.ThrowIfNull(e, NameOf(e))
        ' Resolves to ModeleDirectory\Cotisation\COTIS_DorbeTec_Facture.doc; the write hook
        ' addresses that file's form fields and its tables Tableau_Articles, Tableau_TVA and
        ' Tableau_Total by name.
        e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_DorbeTec_Facture.doc")
    End Sub

    ''' <summary>
    ''' Handled is set at the end both after a full write and after a cancel for optional articles;
    ''' the missing-font and unknown-selection-mode paths return before reaching it.
    ''' </summary>
    Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
        MyBase.OnDocumentBeginWriteData(e)
        ArgumentNullException.ThrowIfNull(e, NameOf(e))
        Dim dateEdition As Date
        ' On récupère la cotisation
        Dim cot As Cotisation = e.DataEntity
        Dim typeCot As TypeCotisation = cot.TypeCotisation
        Dim fct As Facture = cot.Facture
        ' The department comes from the invoice's tiers number and is used only for the
        ' bank-account warning further down.
        Dim DeptTiers As Departement = fct.NumeroTiers.ToDepartement
        Dim comptaOrganisme As InterServices.Objets.Comptabilite = cot.Comptabilite
        ' On récupère le n° de tiers pour l'imprimer en code barre
        Dim NumeroTiers As String = fct.Tiers.FormattedNumeroTiers
        ' On vérifie la présence de la police de code-barres :
        If Not WindowsFont.CheckFont("Code 128") Then
            ' Stops before any field is written, so the template keeps its placeholders.
            UserMessage.MessageCritical("Edition impossible", "L'édition de cet appel de cotisation n'est pas possible car la police 'Code 128' n'est pas installée correctement sur votre poste.")
            Exit Sub
        End If
        ' On vérifie que le type de cotisation ne contient pas d'article facultatif :
        If typeCot.AvecArticleFacultatif Then
            ' A fee type with optional articles is cancelled outright: no field or table is
            ' touched.
            e.Cancel = True
        Else
            ' On vérifie les totaux sont corrects avant l'édition :
            fct.RecalculTotaux()
            ' On vérifie s'il s'agit d'un premier appel de cotisation ou d'un rappel
            ' S'il s'agit d'une consultation ou d'un re-tirage on prend la date de l'édition effectuée
            Dim rangEdition As Byte
            ' Three cases set the rank. With no earlier edition it is a first call, rank 0, dated
            ' now. A reprint in either reedition mode reuses the rank and date stored in the
            ' history, so the copy matches what was sent. Otherwise it is a new reminder, one
            ' above the last follow-up rank; for example a last rank of 1 gives rank 2, dated now.
            If fct.EditionAppelCotisation Is Nothing Then
                dateEdition = Date.Now
                rangEdition = 0
            ElseIf e.ModeEdition = ModeEditionDocument.Reedition Or e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
                rangEdition = e.EditHistoView.Rang
                dateEdition = e.EditHistoView.DateHeureEdition
            Else
                dateEdition = Date.Now
                rangEdition = fct.EditionAppelCotisation.DernierSuivi.Rang + 1
            End If
            Dim rg As String, exp As String, rap As String
            ' Rank 0 leaves the three reminder fields empty. Rank 1 prints "1" "er" "RAPPEL". Rank
            ' 2 and above print the number with "ème", so rank 2 reads "2ème RAPPEL".
            If rangEdition = 0 Then
                rg = ""
                exp = ""
                rap = ""
            ElseIf rangEdition = 1 Then
                rg = rangEdition.ToNumberString
                exp = "er"
                rap = "RAPPEL"
            Else
                rg = rangEdition.ToNumberString
                exp = "ème"
                rap = "RAPPEL"
            End If
            ' On récupère l'espèce
            Dim espece As String
            ' Only the codes BO and OC have a label; any other species code prints the literal
            ' "#ERROR#" on both pages rather than stopping the edition.
            Select Case typeCot.Espece.ValRef
                Case "BO"
                    espece = "Bovins"
                Case "OC"
                    espece = "Ovins/Caprins"
                Case Else
                    espece = "#ERROR#"
            End Select

            ' Et on écrit les données dans le document Word :
            With e.Document
                ' Page 1 : 

                ' Première page : 
                .FormFieldSetValue("Cheptel1", NumeroTiers)
                .FormFieldSetValue("NumFact1", fct.LibelleNumeroOrdreComplet)
                .FormFieldSetValue("Rg1", rg)
                .FormFieldSetValue("Exp1", exp)
                .FormFieldSetValue("Rap1", rap)
                .FormFieldSetValue("NomEleveur", fct.Destinataire1)
                .FormFieldSetValue("Adresse", fct.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", fct.CodePostalCommune)
                .FormFieldSetValue("DtEdition", dateEdition.ToShortDateString)
                .FormFieldSetValue("Annee1", fct.Annee.Notation4Chiffres)
                .FormFieldSetValue("Espece1", espece)
                Dim baseCalcul As String
                Dim formatBaseCalcul As String = "N2"
                ' The format string is concatenated into the pattern so that the head count
                ' renders as {1:N2} or {1:N0}; for example 37.25 prints as "37.25", or as "37"
                ' when the fee type rounds bovine counts.
                If typeCot.NombreBovinsArrondi Then formatBaseCalcul = "N0"
                Select Case cot.CodeModeSelection
                    Case "LB"
                        ' LB quotes the head count present on the last day of the year before
                        ' cot.Annee, while SQ quotes the average herd over that previous year;
                        ' DTOC prints fixed text without any count.
                        baseCalcul = ("au nombre de bovins présents dans votre cheptel au {0}, soit {1:" & formatBaseCalcul & "} bovins").ToFormat((cot.Annee - 1).DernierJour.ToShortDateString, cot.NombreBovins)
                    Case "SQ"
                        baseCalcul = ("à l'effectif moyen de votre cheptel en {0}, soit {1:" & formatBaseCalcul & "} bovins").ToFormat((cot.Annee - 1).Notation4Chiffres, cot.NombreBovins)
                    Case "DTOC"
                        baseCalcul = "au total de reproducteurs (ovins + caprins) déclarés lors du dernier recensement annuel"
                    Case Else
                        ' Fields set above on page 1 stay filled, but the edition stops here
                        ' without setting Handled.
                        UserMessage.MessageCritical("Edition impossible", "Cette édition ne gère pas le mode de sélection '{0}'.".ToFormatInvariant(cot.CodeModeSelection))
                        Exit Sub
                End Select
                .FormFieldSetValue("LibBaseCalcul", baseCalcul)
                ' A first call uses the invoice's own payment due date. A reminder counts
                ' Cotisation.DonneDelaiPaiementRappel(rank) days from the edition date, so a
                ' reprint reproduces the deadline from the historical date.
                If rangEdition = 0 Then
                    .FormFieldSetValue("DtLimite", fct.DateLimitePaiement.ToShortDateString)
                Else
                    .FormFieldSetValue("DtLimite", dateEdition.AddDays(Cotisation.DonneDelaiPaiementRappel(rangEdition)).ToShortDateString)
                End If

                ' Deuxième page  
                .FormFieldSetValue("Cheptel2", NumeroTiers)
                .FormFieldSetValue("NumFactSeul", fct.LibelleNumeroOrdreComplet)
                ' On injecte les infos bancaires spécifiques 
                Dim optionsComptaChambre As InterServices.Objets.OptionsComptabilite = comptaOrganisme.GetOptions(Date.Now)
                .FormFieldSetValue("Iban", optionsComptaChambre.Iban)
                .FormFieldSetValue("Bic", optionsComptaChambre.Bic)
                ' Spécifique 2015 pour le Bas-Rhin : on ajoute un avertissement : 
                If cot.Campagne = 2015 And DeptTiers = Departement.Bas_Rhin Then
                    .FormFieldSetValue("txtAvertissement", "ATTENTION : NOUVEAU COMPTE BANCAIRE !")
                Else
                    .FormFieldSetValue("txtAvertissement", String.Empty)
                End If

                ' Information GDS première colonne :
                Dim infoRecto As String = String.Empty
                Dim infoVerso As String = String.Empty
                ' These tests use cot.CodeEspece rather than typeCot.Espece. OC fills both
                ' columns, BO fills only the first, and any other code leaves both empty.
                If cot.CodeEspece = "OC" Then
                    infoRecto &= "Le G.D.S représente les intérêts collectifs des éleveurs auprès de l’Administration vétérinaire. La cotisation permet de vous tenir informé des règles sanitaires et vous assure la gratuité des analyses de dépistage des maladies réglementées. "
                    infoVerso &= "Par mon adhésion, j’accepte que les laboratoires vétérinaires transmettent mes résultats d’analyses au G.D.S. Le G.D.S s’engage à respecter la confidentialité des résultats. "
                End If
                If cot.CodeEspece = "BO" Then
                    infoRecto &= "Par mon adhésion, j’accepte que le laboratoire L2A ainsi que les laboratoires laitiers me transmettent mes résultats par mail et transmettent mes résultats d’analyses au G.D.S. Le G.D.S s’engage à respecter la confidentialité des résultats. "
                End If
                .FormFieldSetValue("InfoGDS1", infoRecto)
                .FormFieldSetValue("InfoGDS2", infoVerso)

                .FormFieldSetValue("Annee2", fct.Annee.Notation4Chiffres)
                .FormFieldSetValue("Espece2", espece)
                .FormFieldSetValue("Rg2", rg)
                .FormFieldSetValue("Exp2", exp)
                .FormFieldSetValue("Rap2", rap)

                ' Troisième page : 
                .FormFieldSetValue("Cheptel3", NumeroTiers)
                .FormFieldSetValue("NomEleveur1", fct.Destinataire1)
                .FormFieldSetValue("NumFact2", fct.LibelleNumeroOrdreComplet)
                .FormFieldSetValue("Annee3", fct.Annee.Notation4Chiffres)
                .FormFieldSetValue("MontantTalon", fct.Net.Ttc.ToCurrencyString(2))
                .FormFieldSetValue("CodeBarre", cot.SequenceCodeBarrePourImpression)

                ' On vide les tableau
                NettoyageTableaux(e.Document)
                ' Insertion de lignes dans le tableau d'articles et de TVA s'il y a de la place :
                ' Tableau d'articles
                If fct.Articles.Count > 1 Then
                    ' Row 2 is the single data row left by the cleanup. Adding Count - 1 rows
                    ' below it gives rows 2 to Count + 1, so 3 articles use rows 2, 3 and 4; zero
                    ' or one article adds nothing.
                    .TableauAjouterLignesDessous("Tableau_Articles", 2, fct.Articles.Count - 1)
                End If
                ' Tableau de TVA
                If fct.GroupesTva.Count > 1 Then
                    .TableauAjouterLignesDessous("Tableau_TVA", 2, fct.GroupesTva.Count - 1)
                End If

                ' On rempli les tableaux :
                Dim index As Integer = 0
                ' One format applies to the whole quantity column: if any article has a decimal
                ' quantity, every quantity prints with N2.
                Dim formatNombre As String = If(fct.Articles.NombreElementsContainsDecimales, "N2", "N0")
                ' index counts from 0, so article n (from 0) is written to row 2 + n, which
                ' matches the rows inserted above.
                For Each article As Article In fct.Articles
                    ' Libelle de l'article
                    .TableauSetValeurCellule("Tableau_Articles", 2 + index, 1, article.NombreElement.ToCustomString(formatNombre))
                    If String.IsNullOrEmpty(article.Observations) Then
                        .TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, article.TarifArticleLibelle)
                    Else
                        ' Observations go on a second line of the same cell, in parentheses, below
                        ' the tariff label.
                        .TableauSetValeurCellule("Tableau_Articles", 2 + index, 2, ("{0}" & vbLf & "({1})").ToFormatInvariant(article.TarifArticleLibelle, article.Observations))
                    End If
                    'Le tarif en prix unitaire HT
                    .TableauSetValeurCellule("Tableau_Articles", 2 + index, 3, article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                    'Le montant de l'ensemble de l'article en HT
                    .TableauSetValeurCellule("Tableau_Articles", 2 + index, 4, article.Net.HT.ToCurrencyString(2))
                    'Le code TVA
                    .TableauSetValeurCellule("Tableau_Articles", 2 + index, 5, article.TarifArticleCodeTva)
                    index += 1
                Next article

                ' Tableau synthétique de TVA 
                Dim listeGroupeTva As New List(Of GroupeTva)
                ' Only the dictionary values are kept; ordering comes from GroupeTva's own
                ' comparison in Sort, not from the integer keys.
                For Each kvp As KeyValuePair(Of Integer, GroupeTva) In fct.GroupesTva
                    listeGroupeTva.Add(kvp.Value)
                Next kvp
                listeGroupeTva.Sort()
                index = 0
                For Each groupe As GroupeTva In listeGroupeTva
                    'Le code TVA
                    .TableauSetValeurCellule("Tableau_TVA", 2 + index, 1, groupe.CodeTva)
                    'Le montant total HT
                    .TableauSetValeurCellule("Tableau_TVA", 2 + index, 2, groupe.TotalHT.ToCurrencyString(2))
                    'Le taux
                    .TableauSetValeurCellule("Tableau_TVA", 2 + index, 3, groupe.TauxTva.ToPourcentString(2))
                    'Le montant total taxe
                    .TableauSetValeurCellule("Tableau_TVA", 2 + index, 4, groupe.TotalTva.ToCurrencyString(2))
                    index += 1
                Next groupe

                ' Tableau de totaux
                .TableauSetValeurCellule("Tableau_Total", 1, 2, fct.Net.HT.ToCurrencyString(2))
                ' Tableau_Total has fixed rows with no insertion: HT in row 1, VAT in row 2 and
                ' TTC in row 3, all in column 2. NettoyageTableaux blanks that column.
                .TableauSetValeurCellule("Tableau_Total", 2, 2, fct.Net.Tva.ToCurrencyString(2))
                .TableauSetValeurCellule("Tableau_Total", 3, 2, fct.Net.Ttc.ToCurrencyString(2))
            End With
        End If

        ' Marks the write as done by this override.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The reset clears only the three tables; form fields keep their last values until the next
    ''' write overwrites them.
    ''' </summary>
    Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
        MyBase.OnDocumentResetWrittenData(e)
        ArgumentNullException.ThrowIfNull(e, NameOf(e))
        NettoyageTableaux(e.Document)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Row 1 is treated as the header and row 2 as the template data row. Rows are deleted from the
    ''' last down to 3, so earlier row numbers do not shift during the loop; a 5-row table loses
    ''' rows 5, 4 and 3, then row 2 is emptied. A table with two rows or fewer skips the loop.
    ''' </summary>
    Private Shared Sub NettoyageTableaux(doc As WordDocument)
        With doc
            ' On supprime les lignes inutiles du tableau d'articles et de TVA
            For i As Integer = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                .TableauSupprimeLigne("Tableau_Articles", i)
            Next
            .TableauEffaceContenuLigne("Tableau_Articles", 2)
            ' On supprime les lignes inutiles du tableau de TVA 
            For i As Integer = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                .TableauSupprimeLigne("Tableau_TVA", i)
            Next
            .TableauEffaceContenuLigne("Tableau_TVA", 2)
            ' Et le tableau de totaux :
            .TableauEffaceContenuColonne("Tableau_Total", 2)
        End With
    End Sub

End Class
End Namespace
