' Fills a Word template for a contribution call that lists optional articles, from a Cotisation,
' its invoice and its contribution type. OnLoadingDocuments picks the template file.
' OnDocumentBeginWriteData recomputes the invoice totals, derives a reminder rank and an edition
' date from the invoice's contribution-call history, and writes form fields and table rows. It
' cancels the document when the contribution type has no optional article. NettoyageTableaux
' resets the article, VAT and total tables before rows are added and also on the reset path, so
' each write starts from row 1 plus one emptied data row per table.
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Common
Imports GallaTor.Extensions

Namespace Editions.Documents.DorbeTec

    <Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Doc_AppelCotisation_DorbeTec_Facultatif
        Inherits LordarenWordDocument(Of Cotisation)

#Region " Constructeurs "

        ''' <summary>
        ''' Both arguments go straight to the base document; this class holds no state of its own.
        ''' </summary>
        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

#End Region

#Region " GallaTor.Objets.Editions.BaseDocument "

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Appel de cotisation (avec éléments facultatifs) - DorbeTec "
            End Get
        End Property

#End Region

#Region " Lordaren.Core.Editions.LordarenWordDocument(Of Cotisation) "

        ''' <summary>
        ''' Permet d'indiquer le modèle à utiliser pour éditer le document.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The template is resolved in a Cotisation subfolder of the base ModeleDirectory;
            ' every form field and table name written below must exist in that file.
            e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_DorbeTec_Facture_AvecFacultatif.doc")
        End Sub

        ''' <summary>
        ''' Ecriture des données dans le modèle.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' Facture, Tiers, Comptabilite and TypeCotisation are dereferenced without checks, so
            ' the contribution must carry an invoice with a third party, an accounting object and
            ' a type.
            Dim Cotisation As Cotisation = e.DataEntity
            Dim TypeCotisation As TypeCotisation = Cotisation.TypeCotisation
            Dim Facture As Facture = Cotisation.Facture
            ' The department derived from the third-party number is only used for the bank-account
            ' warning further down.
            Dim DeptTiers As GallaTor.Objets.References.Departement = Facture.NumeroTiers.ToDepartement
            Dim Comptabilite As Lordaren.InterServices.Objets.Comptabilite = Cotisation.Comptabilite
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers

            ' When the 'Code 128' font is missing, a critical message is shown and the method
            ' returns before any field is written.
            If WindowsFont.CheckFont("Code 128") = False Then
                GallaTor.UI.Core.UserMessage.MessageCritical("Edition impossible",
                                                    "L'édition de cet appel de cotisation n'est pas possible car la police 'Code 128' n'est pas installée correctement sur votre poste.")
                Exit Sub
            End If

            ' Contributions whose type has no optional article are cancelled and marked handled,
            ' so this template is never produced for them.
            If TypeCotisation.AvecArticleFacultatif = False Then
                e.Cancel = True
                e.Handled = True
                Exit Sub
            End If

            ' Totals are recomputed before any amount is read, so the article nets, VAT groups and
            ' totals below reflect the current lines.
            Facture.RecalculTotaux()

            '****************************'
            '*   RECUPERATION DU RANG   *'
            '****************************'
            Dim DtEdition As Date
            Dim Rang As Byte
            ' The Nothing test comes first, so even a reprint falls back to rank 0 and the current
            ' time when no contribution-call edition exists. A reprint reuses the stored rank and
            ' timestamp so the copy matches the original. A new edition is one above the last
            ' follow-up: a last rank of 1 gives rank 2, dated now. CByte throws OverflowException
            ' if the sum exceeds 255.
            If Facture.EditionAppelCotisation Is Nothing Then
                DtEdition = Date.Now
                Rang = 0
            ElseIf (e.ModeEdition = GallaTor.Objets.Editions.ModeEditionDocument.Reedition _
                    Or e.ModeEdition = GallaTor.Objets.Editions.ModeEditionDocument.RéeditionRappel) Then
                Rang = e.EditHistoView.Rang
                DtEdition = e.EditHistoView.DateHeureEdition
            Else
                DtEdition = Date.Now
                Rang = CByte(Facture.EditionAppelCotisation.DernierSuivi.Rang + 1)
            End If

            '*******************************************'
            '*   CREATION DE LIBELLES COMPLEMENTAIRES  *'
            '*******************************************'
            Dim Rg As String
            Dim Exp As String
            Dim Rap As String
            ' The rank drives the reminder wording. Rank 0 leaves all three labels blank. Rank 1
            ' gives the rank text with 'er' and 'RAPPEL'. Rank 3 gives the rank text with 'ème'
            ' and 'RAPPEL'.
            If (Rang = 0) Then
                Rg = ""
                Exp = ""
                Rap = ""
            ElseIf (Rang = 1) Then
                Rg = Rang.ToNumberString
                Exp = "er"
                Rap = "RAPPEL"
            Else
                Rg = Rang.ToNumberString
                Exp = "ème"
                Rap = "RAPPEL"
            End If

            '********************************************************'
            '*   RECUPERATION DES ESPECES SUR LESQUELES PORTE L'APPEL  *'
            '********************************************************'
            Dim LibelleEspece As String

            ' Only the two species codes below get a label; any other code prints the '#ERROR#'
            ' marker in both species fields instead of stopping the edition.
            Select Case TypeCotisation.Espece.ValRef
                Case "BO"
                    LibelleEspece = "Bovins"
                Case "OC"
                    LibelleEspece = "Ovins/Caprins"
                Case Else
                    LibelleEspece = "#ERROR#"
            End Select

            '******************************'
            '*   ECRITURE DES DONNEES DU  *'
            '*          DOCUMENT          *'
            '******************************'
            With e.Document

                '**************************************************'
                '*   DONNEES CONCERNANT LE DEBUT DU DOCUMENT (N°1)  *'
                '**************************************************'
                .FormFieldSetValue("Cheptel1", NumTiers)
                .FormFieldSetValue("NumFact1", Facture.LibelleNumeroOrdreComplet)
                .FormFieldSetValue("Rg1", Rg)
                .FormFieldSetValue("Exp1", Exp)
                .FormFieldSetValue("Rap1", Rap)
                .FormFieldSetValue("NomEleveur", Facture.Destinataire1)
                .FormFieldSetValue("Adresse", Facture.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", Facture.CodePostalCommune)
                ' DtEdition is either the reprint's stored timestamp or the current time,
                ' formatted as a short date in the current culture.
                .FormFieldSetValue("DtEdition", DtEdition.ToShortDateString)
                .FormFieldSetValue("Annee1", Facture.Annee.Notation4Chiffres)
                .FormFieldSetValue("Espece1", LibelleEspece)

                '***********************************************************'
                '*   CALCUL DE NOMBRE DE DECIMALES POUR LES NOMBRES DE BOVINS  *'
                '***********************************************************'
                Dim Format As String = "N2"
                ' The format is spliced into the placeholder below, giving '{1:N0}' or '{1:N2}'; a
                ' count of 42.75 prints as 43 with N0 and as 42.75 with N2, with culture
                ' separators.
                If (TypeCotisation.NombreBovinsArrondi) Then Format = "N0"

                '**********************************************'
                '*   CREATION DES TEXTES LIES AUX SELECTIONS  *'
                '**********************************************'
                Dim LibelleBaseCalcul As String
                ' LB and SQ embed the bovine count with the format chosen above, along with a
                ' value derived from Cotisation.Annee - 1. DTOC uses fixed wording. Any other code
                ' shows a critical message and returns after the fields already set above.
                Select Case Cotisation.CodeModeSelection
                    Case "LB"
                        LibelleBaseCalcul = StringExtensions.ToFormat("au nombre de bovins présents dans votre cheptel au {0}, soit {1:" & Format & "} bovins",
                                                                        (Cotisation.Annee - 1).DernierJour.ToShortDateString,
                                                                        Cotisation.NombreBovins)
                    Case "SQ"
                        LibelleBaseCalcul = StringExtensions.ToFormat("à l'effectif moyen de votre cheptel en {0}, soit {1:" & Format & "} bovins",
                                                                        (Cotisation.Annee - 1).Notation4Chiffres,
                                                                        Cotisation.NombreBovins)
                    Case "DTOC"
                        LibelleBaseCalcul = "au total de reproducteurs (ovins + caprins) déclarés lors du dernier recensement annuel"
                    Case Else
                        GallaTor.UI.Core.UserMessage.MessageCritical("Edition impossible",
                                                            StringExtensions.ToFormatInvariant("Cette édition ne gère pas le mode de sélection '{0}'.", Cotisation.CodeModeSelection))
                        Exit Sub
                End Select

                '*********************************************************'
                '*   INSERTION SUITE AU CALCUL DE LA BASE DE SELECTION   *'
                '*********************************************************'
                .FormFieldSetValue("LibBaseCalcul", LibelleBaseCalcul)

                '*************************************'
                '*   AJOUT DES INFOS CONCERNANT LE   *'
                '*        COMPTE BANCAIRE          *'
                '*************************************'
                If (Rang = 0) Then
                    ' A first call uses the invoice's own payment deadline. A reminder uses the
                    ' edition date plus the number of days returned by DonneDelaiPaiementRappel
                    ' for that rank, so a result of 15 gives the edition date + 15 days.
                    .FormFieldSetValue("DtLimite", Facture.DateLimitePaiement.ToShortDateString)
                Else
                    .FormFieldSetValue("DtLimite", DtEdition.AddDays(Cotisation.DonneDelaiPaiementRappel(Rang)).ToShortDateString)
                End If
                .FormFieldSetValue("Cheptel2", NumTiers)
                .FormFieldSetValue("NumFactSeul", Facture.LibelleNumeroOrdreComplet)

                Dim Options As Lordaren.InterServices.Objets.OptionsComptabilite
                ' Bank options are looked up for the current date, not for DtEdition, so a reprint
                ' shows the IBAN and BIC valid today.
                Options = Comptabilite.GetOptions(Date.Now)

                .FormFieldSetValue("Iban", Options.Iban)
                .FormFieldSetValue("Bic", Options.Bic)

                ' The warning is written only for the single campaign and department tested here;
                ' every other case explicitly writes an empty value into the field.
                If (Cotisation.Campagne = 2015 And DeptTiers = GallaTor.Objets.References.Departement.Bas_Rhin) Then
                    .FormFieldSetValue("txtAvertissement", "ATTENTION : NOUVEAU COMPTE BANCAIRE !")
                Else
                    .FormFieldSetValue("txtAvertissement", String.Empty)
                End If

                '**************************************************************'
                '*   DONNEES CONCERNANT LA DEUXIEME PARTIE DU DOCUMENT (N°2)  *'
                '**************************************************************'
                .FormFieldSetValue("Annee2", Facture.Annee.Notation4Chiffres)
                .FormFieldSetValue("Espece2", LibelleEspece)
                .FormFieldSetValue("Rg2", Rg)
                .FormFieldSetValue("Exp2", Exp)
                .FormFieldSetValue("Rap2", Rap)
                .FormFieldSetValue("Cheptel3", NumTiers)
                .FormFieldSetValue("NomEleveur1", Facture.Destinataire1)
                .FormFieldSetValue("NumFact2", Facture.LibelleNumeroOrdreComplet)
                .FormFieldSetValue("CPVille2", Facture.CodePostal & " " & Facture.Commune)
                .FormFieldSetValue("Cheptel4", NumTiers)
                ' The first coupon amount leaves out the optional items and the second adds them:
                ' 120 and 30 give 150, both written with two decimals.
                .FormFieldSetValue("MtCoup1", Cotisation.TotalTtcSansFacultatif.ToNumberInvariantString(2))
                .FormFieldSetValue("MtCoup2", Decimal.Add(Cotisation.TotalTtcSansFacultatif, Cotisation.TotalTtcFacultatifSeul).ToNumberInvariantString(2))

                '*********************************************'
                '*   AJOUT DU CODE BARRE FORMATE POUR EDITION *'
                '*********************************************'
                .FormFieldSetValue("CodeBarre", Cotisation.SequenceCodeBarrePourImpression)

                '***********************************************************************'
                '*   NETTOYAGE DES TABLEAUX AVANT COMPLETION DES LIGNES PREMIERES LIGNES *'
                '***********************************************************************'
                NettoyageTableaux(e.Document)

                '*************************************************************************************************'
                '*   ECRITURE DES INFOS CONCERNANT LES ARTICLES, LES GROUPES DE TVA ET LES TOTAUX DOCUMENT (N°2)  *'
                '*************************************************************************************************'
                ' Construction d'une liste avec les articles destinés à être facturés
                Dim Articles As New List(Of Article)
                ' Construction d'une liste avec les cotisations-articles minorées
                Dim ListeArticlesMinores As New HashSet(Of Integer)
                ' Construction d'une liste avec les articles destinés à apparaitre en minoration
                Dim ArticlesMinores As New List(Of CotisationArticle)
                ' Construction d'un indicateur spécifiant si des articles sont minorés ou non
                Dim AvecMinoration As Boolean = False
                ' Construction d'une liste avec les articles non minorés
                Dim ArticlesPlafonnes As New List(Of Article)
                ' Alimentation de la liste d'articles minorés à partir de la collection sur la cotisation
                For Each Article As KeyValuePair(Of String, CotisationArticle) In Cotisation.ArticlesTous
                    ' Tariff codes of the contribution's optional articles are gathered into a
                    ' set; membership in that set is what later marks an invoice line as optional.
                    If (Article.Value.Facultatif) Then
                        ' Ajout de la cotisation-article minorée à la liste
                        ListeArticlesMinores.Add(Article.Value.CodeTarifArticle)
                        ArticlesMinores.Add(Article.Value)
                    End If
                Next

                ' Scan de chaque article à facturer
                For Each ArticleCourant As Article In Facture.Articles

                    ' On teste si l'article n'est pas destiné à apparaitre en minoration
                    If Not ListeArticlesMinores.Contains(ArticleCourant.CodeTarifArticle) Then
                        ' Every invoice line goes into Articles in invoice order, optional or not.
                        ' AvecMinoration becomes True as soon as one line's tariff code is in the
                        ' optional set; lines A and B (optional) give two rows and set the flag.
                        ArticlesPlafonnes.Add(ArticleCourant)
                    Else
                        ' Si et seulement si l'article est minoré, alors on l'indique
                        AvecMinoration = True
                    End If

                    ' Mais de toutes façons, on l'ajoute à la fin de la liste
                    Articles.Add(ArticleCourant)
                Next

                '*************************************************'
                '*   AJOUT DES LIGNES SUPPLEMENTAIRES AU BESOIN  *'
                '*************************************************'
                If Articles.Count > 1 Then
                    ' The template has a single data row, row 2, so n articles need n - 1 rows
                    ' added below it. Four articles add 3 rows and fill rows 2 to 5. With no
                    ' article, row 2 stays empty.
                    .TableauAjouterLignesDessous("Tableau_Articles", 2, Articles.Count - 1)
                End If
                '****************************************************'
                '*   ECRITURE DES INFOS CONCERNANT LES ARTICLES (N°2)  *'
                '****************************************************'
                Dim Ligne As Integer = 0
                ' The element-count format is decided once for the whole table from the invoice
                ' lines, so all rows show either two decimals or none.
                Dim Format2 As String = If(Facture.Articles.NombreElementsContainsDecimales(), "N2", "N0")

                For Each Article As Article In Articles
                    ' Rows are addressed as 2 + Ligne because row 2 is the first data row kept by
                    ' NettoyageTableaux.
                    .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 1, Article.NombreElement.ToCustomString(Format2))
                    ' When observations exist, they go on a second line of the label cell, in
                    ' parentheses after the tariff label.
                    If String.IsNullOrEmpty(Article.Observations) Then
                        .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 2, Article.TarifArticleLibelle)
                    Else
                        .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 2, StringExtensions.ToFormatInvariant("{0}" & vbLf & "({1})",
                                Article.TarifArticleLibelle, Article.Observations))
                    End If
                    .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 3, Article.TarifArticleMontantUnitHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 4, Article.Net.HT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_Articles", 2 + Ligne, 5, Article.TarifArticleCodeTva)
                    Ligne += 1
                Next

                '************************************************************************'
                '*   CONSTRUCTION DES GROUPES DE TVA POUR AFFICHAGE DANS LE TABLEAU TVA  *'
                '************************************************************************'
                Dim GroupeTvaDic As New GroupeTvaDictionary
                ' VAT groups are built from the same article list as the table, so the VAT rows
                ' summarise exactly the lines printed above.
                For Each art As Article In Articles
                    GroupeTvaDic.AddArticle(art)
                Next

                '********************************************'
                '*   CONSTRUCTION DE LA LISTE DES GROUPES DE  *'
                '*     TVA TRIEE PAR TAUX DE TVA DECROISSANT  *'
                '********************************************'
                Dim ListeGroupeTriee As New List(Of GroupeTva)
                For Each GrTva As KeyValuePair(Of Integer, GroupeTva) In GroupeTvaDic
                    ListeGroupeTriee.Add(GrTva.Value)
                Next
                ListeGroupeTriee.Sort()     ' Tri décroissant par taux de TVA grâce à la classe GroupeTva

                '*****************************************************'
                '*   AJOUT DES LIGNES SUPPLEMENTAIRES AU BESOIN POUR *'
                '*          LES GROUPES DE TVA  (N°2)                *'
                '*****************************************************'
                If (Facture.GroupesTva.Count > 1) Then
                    ' One row is added per VAT group beyond the first, so three groups add 2 rows
                    ' below row 2.
                    .TableauAjouterLignesDessous("Tableau_TVA", 2, ListeGroupeTriee.Count - 1)
                End If
                '******************************************************'
                '*   ECRITURE DES INFOS CONCERNANT LES GROUPES DE TVA *'
                '*         ET LES TOTAUX DU DOCUMENT (N°2)            *'
                '******************************************************'
                Dim Ligne2 As Integer = 0
                For Each GrTva As GroupeTva In ListeGroupeTriee
                    .TableauSetValeurCellule("Tableau_TVA", 2 + Ligne2, 1, GrTva.CodeTva)
                    .TableauSetValeurCellule("Tableau_TVA", 2 + Ligne2, 2, GrTva.TotalHT.ToCurrencyString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + Ligne2, 3, GrTva.TauxTva.ToPourcentString(2))
                    .TableauSetValeurCellule("Tableau_TVA", 2 + Ligne2, 4, GrTva.TotalTva.ToCurrencyString(2))
                    Ligne2 += 1
                Next

                '**********************************************'
                '*   AJOUT DES INFOS CONCERNANT LES RESULTATS  *'
                '*          HT, TVA et TTC (N°2)              *'
                '**********************************************'
                .TableauSetValeurCellule("Tableau_Total", 1, 2, Cotisation.TotalHT.ToCurrencyString(2))
                .TableauSetValeurCellule("Tableau_Total", 2, 2, Cotisation.TotalTva.ToCurrencyString(2))
                .TableauSetValeurCellule("Tableau_Total", 3, 2, Cotisation.TotalTtc.ToCurrencyString(2))

                '************************************************'
                '*   AJOUT DE LA NOTION DU FACULTATIF (N°2)       *'
                '************************************************'
                If Not AvecMinoration Then
                    .FormFieldSetValue("InfoFacultatif1", String.Empty)
                    .FormFieldSetValue("InfoFacultatif2", String.Empty)
                Else
                    .FormFieldSetValue("InfoFacultatif1", "Si vous ne souhaitez pas régler la cotisation syndicale, le montant de cotisation à régler est de ")
                    .FormFieldSetValue("InfoFacultatif2", Cotisation.TotalTtcSansFacultatif.ToCurrencyString(2) & ".")
                End If

                '************************************************'
                '*   AJOUT DES INFORMATION SUR LE GDS            *'
                '*          PAGE 3 DU DOCUMENT                  *'
                '************************************************'
                ' Variables dédiées
                Dim InfoGDS1 As String = String.Empty
                Dim InfoGDS2 As String = String.Empty
                ' Traitement spécifique pour les ovins et caprins
                If (Cotisation.CodeEspece = "OC") Then
                    InfoGDS1 &= "Le G.D.S représente les intérêts collectifs des éleveurs auprès de l’Administration vétérinaire. " _
                        & "La cotisation permet de vous tenir informé des règles sanitaires et vous assure la gratuité des analyses de dépistage des maladies réglementées. "
                    InfoGDS2 &= "Par mon adhésion, j’accepte que les laboratoires vétérinaires transmettent mes résultats d’analyses au G.D.S. " _
                        & "Le G.D.S s’engage à respecter la confidentialité des résultats. "
                End If
                ' Traitement spécifique pour les bovins
                If (Cotisation.CodeEspece = "BO") Then
                    InfoGDS1 &= "Par mon adhésion, j’accepte que le laboratoire L2A ainsi que les laboratoires laitiers me transmettent mes résultats par mail et transmettent mes résultats d’analyses au G.D.S. " _
                        & "Le G.D.S s’engage à respecter la confidentialité des résultats. "
                End If
                ' Ecriture des données dans le document
                .FormFieldSetValue("InfoGDS1", InfoGDS1)
                .FormFieldSetValue("InfoGDS2", InfoGDS2)

            End With

            ' Reached only after every field and table is written; the early returns above skip
            ' it.
            e.Handled = True
        End Sub

        ''' <summary>
        ''' The reset path only reshapes the tables; form fields keep whatever values were written.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            NettoyageTableaux(e.Document)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Rows are deleted from the last one down to row 3, so each deletion does not shift the
        ''' indices still to visit; a 6-row table loses rows 6, 5, 4 and 3. Row 2 is kept as the
        ''' data row and only emptied, and row 1 is left alone. The totals table keeps its rows and
        ''' only loses column 2. A table of two rows skips the loop.
        ''' </summary>
        Private Shared Sub NettoyageTableaux(doc As GallaTor.Office.Interop.WordDocument)
            With doc
                For i As Integer = .TableauNombreLignes("Tableau_Articles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Articles", i)
                Next
                .TableauEffaceContenuLigne("Tableau_Articles", 2)

                For i As Integer = .TableauNombreLignes("Tableau_TVA") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_TVA", i)
                Next
                .TableauEffaceContenuLigne("Tableau_TVA", 2)

                .TableauEffaceContenuColonne("Tableau_Total", 2)
            End With
        End Sub

#End Region

    End Class

End Namespace
