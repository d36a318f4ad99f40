' Fills an order form for pig identification supplies (tags, pliers, tattoo hammer, ink) for one
' herd and one year. Only years 2009 to 2013 have a template and a writer. For any other year,
' OnLoadingDocuments sets no template and OnDocumentBeginWriteData does not mark the data as
' handled. Write2009 fills the edition date, herd identity and marking prefix, then the quantity
' of each recognised supply reference.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports System.IO

Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_BonCommandePorcsChevillot
        Inherits Core.Editions.LordarenWordDocument(Of Commande)

#Region " Constructeurs "

        Public Sub New(
            services As IServiceProvider,
            nombreExemplaires As Integer,
            annee As Annee
            )
            MyBase.New(
                services,
                nombreExemplaires
                )
            ' The year drives the description, the template choice and the writer, so it is
            ' required.
            ArgumentNullException.ThrowIfNull(annee)
            _Annee = annee
        End Sub

#End Region

#Region " Propri�t�s "

        Public Overrides ReadOnly Property Description As String
            Get
                ' The description shows the year in four-digit notation.
                Return "Bon de commande CHEVILLOT - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
            End Get
        End Property

        Private ReadOnly _Annee As Annee

#End Region

#Region " OnLoadingDocuments "

        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e)
            ' Every year from 2009 to 2013 shares one template file. Other years leave
            ' ModeleFileName as the base call set it.
            Select Case _Annee
                Case 2009, 2010, 2011, 2012, 2013
                    e.ModeleFileName = Path.Combine(Me.ModeleDirectory.FullName,
                                                    "Porcins",
                                                    "DALROLOR - Bon de commande Chevillot 2009.doc")
            End Select
        End Sub

#End Region

#Region " OnDocumentBeginWriteData "

        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Commande, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            Select Case _Annee
                Case 2009, 2010, 2011, 2012, 2013
                    Write2009(e)
                    e.Handled = True
            End Select
        End Sub

        ''' <summary>
        ''' Needs a Tiers that is a Cheptel with at least one active pig site ("P"). It throws
        ''' InvalidOperationException otherwise, before writing anything except the date.
        ''' </summary>
        Private Shared Sub Write2009(e As DocumentWriteDataEventArgs(Of Commande, WordDocument))
            Dim Commande = e.DataEntity
            With e.Document
                ' -----
                If e.ModeEdition = ModeEditionDocument.Reedition Then
                    .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString)
                Else
                    .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If
                '-----------------------------------------------------------------------------------------------------------------'
                'R�cup�ration du site porcin actif
                Dim cheptel = TryCast(Commande.Tiers, Cheptel)
                If cheptel Is Nothing Then
                    Throw New InvalidOperationException("Aucun cheptel n'a �t� trouv� pour la commande {0}.".ToFormatInvariant(Commande.LibelleNumeroCommande))
                End If
                If cheptel.GetEntitesActives("P").Count = 0 Then
                    Throw New InvalidOperationException("Aucun site porcin actif n'a �t� trouv� pour le cheptel {0}.".ToFormatInvariant(cheptel.FormattedNumeroTiers))
                End If
                ' The first active pig site is used when several exist.
                Dim siteCheptel = cheptel.GetEntitesActives("P").Item(0)
                If siteCheptel Is Nothing Then
                    Throw New InvalidOperationException("Aucun site porcin actif n'a �t� trouv� pour le cheptel {0}.".ToFormatInvariant(cheptel.FormattedNumeroTiers))
                End If
                ' The marking prefix is the site's country followed by a space and the site
                ' number. The same value goes into all four marking fields.
                Dim IndicatifMarquage As String = siteCheptel.PaysEntite & " " & siteCheptel.NumEntite
                '-----------------------------------------------------------------------------------------------------------------'
                ' Num commande, identit� cheptel
                .FormFieldSetValue("NumCommande", Commande.LibelleNumeroCommandeComplet)
                .FormFieldSetValue("Cheptel", cheptel.FormattedNumeroTiers)
                ' The address always comes from the herd's mailing address, not from the order.
                Dim adresse = cheptel.AdresseCourrier
                .FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                .FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                '-----------------------------------------------------------------------------------------------------------------'
                ' Indicatif du marquage
                .FormFieldSetValue("IndMarquage", IndicatifMarquage)
                .FormFieldSetValue("IndMarquage2", IndicatifMarquage)
                .FormFieldSetValue("IndMarquage3", IndicatifMarquage)
                .FormFieldSetValue("IndMarquage4", IndicatifMarquage)
                '-----------------------------------------------------------------------------------------------------------------'
                ' R�f�rences et quantit�s articles
                .FormFieldSetValue("BOUCLE_100", "")
                .FormFieldSetValue("BOUCLC_100", "")
                .FormFieldSetValue("PINCE_TAGG", "")
                .FormFieldSetValue("MART_TATOU", "")
                .FormFieldSetValue("BOITE_ENCR", "")
                .FormFieldSetValue("ENCRE_50CL", "")
                .FormFieldSetValue("ENCRE_1L", "")
                ' Only articles whose reference code matches one of the seven fields are written.
                ' The code itself is used as the field name, and the quantity uses N0 with the
                ' invariant culture. For example, 1500 tags print as "1,500". Other articles are
                ' ignored.
                For Each article In Commande.Articles
                    Dim tarifArticle = article.TarifArticle
                    If tarifArticle.CodeReference = "BOUCLE_100" _
                        Or tarifArticle.CodeReference = "BOUCLC_100" _
                        Or tarifArticle.CodeReference = "PINCE_TAGG" _
                        Or tarifArticle.CodeReference = "MART_TATOU" _
                        Or tarifArticle.CodeReference = "BOITE_ENCR" _
                        Or tarifArticle.CodeReference = "ENCRE_50CL" _
                        Or tarifArticle.CodeReference = "ENCRE_1L" Then
                        e.Document.FormFieldSetValue(tarifArticle.CodeReference, "{0:N0}".ToFormatInvariant(article.NombreElement))
                    End If
                    tarifArticle = Nothing
                Next
                '-----------------------------------------------------------------------------------------------------------------'

            End With
        End Sub

        ''' <summary>
        ''' Reset clears nothing beyond the base call; it only marks the data as handled.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Commande, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ArgumentNullException.ThrowIfNull(e)
            e.Handled = True
        End Sub

#End Region

    End Class

End Namespace
