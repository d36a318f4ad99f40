' Fills a membership certificate for a cotisation. When documents load, the template file is
' chosen. The begin-write handler then copies the client number, mailing address, edition date and
' campaign year from the cotisation and its invoice into named form fields, and marks the event
' handled. The reset handler writes nothing and only marks its event handled.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.EvteLor

    Friend NotInheritable Class Doc_Attestation_AtmVolaille
        Inherits LordarenWordDocument(Of Cotisation)

        Private ReadOnly _Annee As Annee

        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As Annee)
            MyBase.New(services, nombreExemplaires)

            ArgumentNullException.ThrowIfNull(annee)

            _Annee = annee
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                ' The title names the campaign after the stored year: a year N gives "Campagne
                ' N+1". Write applies the same +1 shift to its campaign fields.
                Return "Attestation d'adhésion ATM AVICOLE - Campagne {0}".ToFormatInvariant((_Annee + 1).Notation4Chiffres)
            End Get
        End Property

        ''' <inheritdoc/>
        Protected Overrides Sub OnLoadingDocuments(ByVal e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "VELVOTEC_Attestation ATM.doc")
        End Sub

        ''' <summary>
        '''   <inheritdoc />
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            Write(e)
            e.Handled = True

        End Sub

        Private Shared Sub Write(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))

            Dim facture As Facture = e.DataEntity.Facture
            Dim cotis As Cotisation = e.DataEntity
            Dim typeCotis As TypeCotisation = cotis.TypeCotisation

            ' Informations Client
            Dim numeroTiers As String = facture.Tiers.FormattedNumeroTiers

            ' Adresse de Facturation (ici, c'est l'adresse BELTEREX)
            Dim adrFact As GallaTor.Domain.Entities.IAdresse = cotis.Tiers.AdresseCourrier

            ' Gestion Date Edition
            Dim dateEdition As Date
            ' The cotisation type decides the edition date first. When UtiliserDateMiseFacturation
            ' is set, both a reprint and a first print use the invoice's billing date. Only
            ' without that flag does the mode matter: a reprint reuses the recorded edition date
            ' and time, and any other mode takes the current time. So a reprint without the flag
            ' shows the original print date rather than today.
            If e.ModeEdition = ModeEditionDocument.Reedition Then
                If typeCotis.UtiliserDateMiseFacturation Then
                    dateEdition = facture.DateMiseFacturation.ToDateTime
                Else
                    dateEdition = e.EditHistoView.DateHeureEdition
                End If
            Else
                If typeCotis.UtiliserDateMiseFacturation Then
                    dateEdition = facture.DateMiseFacturation.ToDateTime
                Else
                    dateEdition = Date.Now
                End If
            End If

            ' dates des campagnes
            Dim campagneEnCours As String = (typeCotis.Campagne + 1).Notation4Chiffres

            ' Remplissage des champs
            With e.Document
                ' Cheptel gets the formatted tiers number of the invoice's tiers. The name and
                ' address below come from the cotisation's own tiers mailing address.
                .FormFieldSetValue("Cheptel", numeroTiers)
                .FormFieldSetValue("NomEleveur", adrFact.Destinataire1)
                .FormFieldSetValue("Adresse", adrFact.AdresseSeuleFormatted.ToPrintString())
                .FormFieldSetValue("CPVille", adrFact.CodePostalCommune)
                ' The date is written as day, full month name and year in the current culture, so
                ' the month's language follows the machine's culture settings.
                .FormFieldSetValue("DtEdition", dateEdition.ToString("dd MMMM yyyy", System.Globalization.CultureInfo.CurrentCulture))
                ' The four year fields all show the campaign after the cotisation type's Campagne.
                ' This value comes from the type, not from the constructor year used in
                ' Description. The title and the body therefore agree only when the caller passes
                ' the type's campaign year.
                .FormFieldSetValue("Annee1", campagneEnCours)
                .FormFieldSetValue("Annee2", campagneEnCours)
                .FormFieldSetValue("Annee3", campagneEnCours)
                .FormFieldSetValue("Annee4", campagneEnCours)
            End With

        End Sub

        ''' <summary>
        ''' Reset only marks the event handled, because this document adds no table rows that would
        ''' need removing.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            ArgumentNullException.ThrowIfNull(e)

            e.Handled = True
        End Sub

    End Class
End Namespace
