' Fills the form fields of the cheque return letter from an invoice, using the member's mail
' address or, when that is missing, the member record itself. The letter date comes from the
' invoice's anomaly letter history when there is one, so a reprint keeps the first date; otherwise
' it is today. Totals are recalculated before the amount is written.
Imports System.IO
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.Domain.Entities
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia
Friend NotInheritable Class Doc_Lettre_Renvoi_Cheque
	Inherits LordarenWordDocument(Of Facture)

	Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
		MyBase.New(services, nombreExemplaires)
	End Sub


	Public Overrides ReadOnly Property Description As String
		Get
			Return "Renvoi ch�que - Chambre R�gionale"
		End Get
	End Property


	Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
		MyBase.OnLoadingDocuments(e)
		ArgumentNullException.ThrowIfNull(e, NameOf(e))

		' The template sits under Facturation with no year folder, so the same letter serves every
		' invoice.
		e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR_Lettre renvoi cheque.doc")

	End Sub

	Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
		MyBase.OnDocumentBeginWriteData(e)
		ArgumentNullException.ThrowIfNull(e, NameOf(e))

		Dim laFacture As Facture = e.DataEntity
		Dim numAdherent As String = laFacture.Tiers.FormattedNumeroTiers
		' Adresse du tiers.
		Dim dest As IAdresse = laFacture.Tiers.AdresseCourrier
		' Falls back to Tiers as the address source when no mail address is set, so the address
		' block can still be filled.
		If dest Is Nothing Then
			dest = laFacture.Tiers
		End If
		' Totals are recomputed before Net.Ttc is read for the Montant field.
		laFacture.RecalculTotaux()
		' Uses the initial anomaly letter's edition date when that history exists, otherwise the
		' current date and time.
		Dim dtEditionCourrier As Date = If(laFacture.EditionLettreAnomalie Is Nothing, Date.Now, laFacture.EditionLettreAnomalie.SuiviInitial.DateHeureEdition)

		With e.Document

			' Num. R�cpisse.
			.FormFieldSetValue("NumRecu", laFacture.LibelleNumeroOrdreComplet)

			' Num. Adh�rent.
			.FormFieldSetValue("NumTiers", numAdherent)

			' Num. Commande.
			Dim commande As Commande = laFacture.Commande
			' An invoice with no order prints " - " in the order number field.
			If commande Is Nothing Then
				.FormFieldSetValue("NumCommande", " - ")
			Else
				.FormFieldSetValue("NumCommande", commande.LibelleNumeroCommandeComplet)
			End If

			' Date Saisie.
			.FormFieldSetValue("DtSaisie", laFacture.DateCreation.ToShortDateString())

			' Date Edition.
			.FormFieldSetValue("DtEdition", dtEditionCourrier.ToShortDateString())

			' Bloc adresse.
			.FormFieldSetValue("NomEleveur", dest.Destinataire1)
			.FormFieldSetValue("Adresse", dest.AdresseSeuleFormatted.ToPrintString())
			.FormFieldSetValue("CPVille", dest.CodePostalCommune)

			' Montant.
			.FormFieldSetValue("Montant", laFacture.Net.Ttc.ToCurrencyString(2))

		End With

		e.Handled = True
	End Sub

	Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Facture, WordDocument))
		MyBase.OnDocumentResetWrittenData(e)
		e.Handled = True
	End Sub

End Class
End Namespace
