' Fills a Word letter returning a cheque, from an invoice. OnLoadingDocuments chooses the
' template. OnDocumentBeginWriteData recomputes the invoice totals, then writes the receipt
' number, third-party number, edition date, postal address and net amount including tax into form
' fields. The reset handler only marks the event handled, because this letter adds no table rows.
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Extensions

Namespace Editions.Documents.DorbeTec

    Friend NotInheritable Class Doc_LettreRenvoiCheque_DorbeTec
        Inherits LordarenWordDocument(Of Facture)

        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Renvoi chèque - DorbeTec"
            End Get
        End Property

        ''' <summary>
        ''' Permet d'indiquer le modèle à utiliser pour éditer le document.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The template is resolved in a Facturation subfolder of the base ModeleDirectory; the
            ' field names written below must exist in it.
            e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Facturation", "DorbeTec_Lettre renvoi cheque.doc")
        End Sub

        ''' <summary>
        ''' Ecriture des données dans le modèle.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim Facture As Facture = e.DataEntity
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers
            Dim Adresse As GallaTor.Domain.Entities.IAdresse = Facture.Tiers.AdresseCourrier
            ' The address falls back to the third party itself when no mailing address is set, so
            ' Tiers must supply the IAdresse members read below.
            If Adresse Is Nothing Then Adresse = Facture.Tiers

            Facture.RecalculTotaux()

            Dim DtEdition As Date
            ' When an anomaly-letter edition exists, its initial follow-up timestamp is reused so
            ' a reprint keeps the original date; otherwise the letter is dated now.
            If (Facture.EditionLettreAnomalie Is Nothing) Then
                DtEdition = Date.Now
            Else
                DtEdition = Facture.EditionLettreAnomalie.SuiviInitial.DateHeureEdition
            End If

            With e.Document
                .FormFieldSetValue("NumRecu", Facture.LibelleNumeroOrdreComplet)
                .FormFieldSetValue("NumTiers", NumTiers)
                .FormFieldSetValue("DtEdition", DtEdition.ToShortDateString)

                .FormFieldSetValue("NomEleveur", Adresse.Destinataire1)
                .FormFieldSetValue("Adresse", Adresse.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", Adresse.CodePostalCommune)

                ' The amount is read after RecalculTotaux, so it matches the invoice's current
                ' lines.
                .FormFieldSetValue("Montant", Facture.Net.Ttc.ToCurrencyString(2))
            End With

            e.Handled = True

        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of Facture, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub

    End Class

End Namespace
