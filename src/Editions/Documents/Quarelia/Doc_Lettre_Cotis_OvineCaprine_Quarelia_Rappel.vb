' Builds the sheep/goat contribution reminder letter for 2009 to 2012 by filling Word form fields
' from a Cotisation and its invoice. The year and model number fixed at construction drive every
' stage: the description label, the template path chosen in OnLoadingDocuments, and the writer
' OnDocumentBeginWriteData calls. For 2009 there are two templates, and Write2009 cancels any
' record whose department does not match the chosen model, so each model's run prints only its own
' share of recipients. The reminder rank and date come from the saved edit history on a reprint,
' or from the invoice's last follow-up for a new reminder.
Imports System.IO
Imports GallaTor.Extensions
Imports GallaTor.Objets.References
Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.Domain.Entities
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia
Friend NotInheritable Class Doc_Lettre_Cotis_OvineCaprine_Quarelia_Rappel
	Inherits LordarenWordDocument(Of Cotisation)

	''' <summary>
	''' Contribution year, compared against 2009 and the 2010–2012 range in every stage.
	''' </summary>
	Private ReadOnly _Annee As Annee
	''' <summary>
	''' Only used for 2009, where Document1 and Document2 select different letters.
	''' </summary>
	Private ReadOnly _NumModele As NumeroModeleDocument


	Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee)
		' Defaults the model to Aucun, which fits 2010–2012; for 2009 it selects no template and
		' the description gives the error label.
		Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)
	End Sub

	Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee, numModele As NumeroModeleDocument)
		MyBase.New(services, nombreExemplaires)

		ArgumentNullException.ThrowIfNull(annee, NameOf(annee))

		_Annee = annee
		_NumModele = numModele
	End Sub


	Public Overrides ReadOnly Property Description As String
		Get
			' Each 2009 label carries its model's prefix number, and 2010–2012 share one label;
			' any other year, or a 2009 model other than Document1 or Document2, returns the error
			' text.
			Return If(_Annee = 2009,
				(If(_NumModele = NumeroModeleDocument.Document1,
					"67 - Lettre - Rappel Cotisation Ovine/Caprine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres),
					If(_NumModele = NumeroModeleDocument.Document2,
						"68 - Lettre - Rappel Cotisation Ovine/Caprine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres),
						"!! ERROR !!"
					)
				)),
				If(((_Annee >= 2010) And (_Annee <= 2012)),
					"Lettre - Rappel Cotisation Ovine/Caprine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres),
					"!! ERROR !!"
				)
			)
		End Get
	End Property


	Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
		MyBase.OnLoadingDocuments(e)
		ArgumentNullException.ThrowIfNull(e, NameOf(e))

		Dim basePath As String = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Cotisation")
		' Templates are stored per year under Cotisation; a year outside 2009–2012, or 2009 with
		' another model, leaves ModeleFileName untouched.
		If _Annee = 2009 Then
			If _NumModele = NumeroModeleDocument.Document1 Then
				e.ModeleFileName = System.IO.Path.Combine(basePath, "2009", "COTIS_DALROLOR_67_Courrier Ovins Caprins 2009 RAPPEL.doc")
			ElseIf _NumModele = NumeroModeleDocument.Document2 Then
				e.ModeleFileName = System.IO.Path.Combine(basePath, "2009", "COTIS_DALROLOR_68_Courrier Ovins Caprins 2009 RAPPEL.doc")
			End If
		ElseIf _Annee = 2010 Then
			e.ModeleFileName = System.IO.Path.Combine(basePath, "2010", "COTIS_DALROLOR_Courrier Ovins Caprins 2010 RAPPEL.doc")
		ElseIf _Annee = 2011 Then
			e.ModeleFileName = System.IO.Path.Combine(basePath, "2011", "COTIS_DALROLOR_Courrier 2011 Ovins Caprins RAPPEL.doc")
		ElseIf _Annee = 2012 Then
			e.ModeleFileName = System.IO.Path.Combine(basePath, "2012", "COTIS_DALROLOR_Courrier 2012 Ovins Caprins RAPPEL.doc")
		End If
	End Sub

	Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
		MyBase.OnDocumentBeginWriteData(e)
		ArgumentNullException.ThrowIfNull(e, NameOf(e))

		' Both flags are set so that no field is written for this record in that mode.
		If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
			' Pas de tableau dans ce mod�le.
			e.Cancel = True
			e.Handled = True
			Return
		End If

		' Only years 2009 to 2012 mark the event handled; any other year returns without writing.
		If _Annee = 2009 Then
			Me.Write2009(e)
			e.Handled = True
			Return
		ElseIf ((_Annee >= 2010) And (_Annee <= 2012)) Then
			Write2010_2012(e)
			e.Handled = True
			Return
		End If

	End Sub

	Private Sub Write2009(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

		Dim cotis As Cotisation = e.DataEntity
		Dim f As Facture = cotis.Facture
		Dim numAdherent As String = f.Tiers.FormattedNumeroTiers
		Dim rang As Byte
		Dim dtEdition As Date
		Dim destinataire As IAdresse = cotis.Tiers.AdresseCourrier


		' The follow-up history supplies the rank and the list of send dates below, so a missing
		' history is an error rather than a skip.
		If f.EditionAppelCotisation Is Nothing Then
			Throw New InvalidOperationException("Aucun historique d'�dition n'a �t� trouv� pour la facture ID={0}.".ToFormatInvariant(f.IdFacture))
		ElseIf cotis.NumeroTiers.ToDepartement() = Departement.Bas_Rhin Then
			If _NumModele <> NumeroModeleDocument.Document1 Then
				e.Cancel = True
				Return
			End If
		ElseIf _NumModele <> NumeroModeleDocument.Document2 Then
			e.Cancel = True
			Return
		End If

		' A reprint reuses the stored date and rank so the copy matches the letter first sent;
		' otherwise the rank is one past the last follow-up, so a last rank of 1 gives rank 2
		' dated today.
		If e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
			dtEdition = e.EditHistoView.DateHeureEdition
			rang = e.EditHistoView.Rang
		Else
			dtEdition = Date.Now
			rang = CByte(f.EditionAppelCotisation.DernierSuivi.Rang + 1)
		End If


		With e.Document
			.FormFieldSetValue("Annee", f.Annee.Notation4Chiffres)
			.FormFieldSetValue("Rang", "{0}".ToFormatInvariant(rang))
			' Rank 1 takes the "er" ordinal suffix and every other rank takes "ème".
			If rang = 1 Then
				.FormFieldSetValue("Indice", "er")
			Else
				.FormFieldSetValue("Indice", "�me")
			End If
			.FormFieldSetValue("Cheptel", numAdherent)
			.FormFieldSetValue("NomEleveur", destinataire.Destinataire1)
			.FormFieldSetValue("Adresse", destinataire.AdresseSeuleFormatted.ToPrintString())
			.FormFieldSetValue("CPVille", destinataire.CodePostalCommune)
			.FormFieldSetValue("DtEdition", dtEdition.ToShortDateString())
			.FormFieldSetValue("Annee1", f.Annee.Notation4Chiffres)
			Dim histo As EditHistoSuiviFactCollection = f.EditionAppelCotisation.Suivis
			' Sorted by rank so the dates read in sending order: rank 0 is the first call, rank 1
			' adds "suivi d'un rappel le", and later ranks add "et le".
			Dim liste As EditHistoSuiviFactCollection = EditHistoSuiviFactCollection.NewInstance(histo.OrderBy(Function(suiv) suiv.Rang))
			Dim sbDtsEnvoi As New System.Text.StringBuilder
			For Each suiv In liste
				If suiv.Rang = 0 Then
					sbDtsEnvoi.Append(suiv.DateHeureEdition.ToShortDateString())
				ElseIf suiv.Rang = 1 Then
					sbDtsEnvoi.Append(" suivi d'un rappel le " & suiv.DateHeureEdition.ToShortDateString())
				Else
					sbDtsEnvoi.Append(" et le " & suiv.DateHeureEdition.ToShortDateString())
				End If
				' The loop stops at the entry just before the current rank, so rank 2 lists ranks
				' 0 and 1 only and a reprint leaves out later reminders.
				If suiv.Rang = (rang - 1) Then
					Exit For
				End If
			Next
			.FormFieldSetValue("ListeEnvois", sbDtsEnvoi.ToString())
			' The deadline is the edition date plus the delay for this rank, so a reprint keeps
			' its original deadline.
			.FormFieldSetValue("DtLimite1", dtEdition.AddDays(Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString())
			.FormFieldSetValue("SommeAPayer", f.RestePayer.ToCurrencyString(2))
		End With

	End Sub

	''' <summary>
	''' Writes the same fields with the same rank logic as Write2009 but has no department check,
	''' because 2010–2012 use one template.
	''' </summary>
	Private Shared Sub Write2010_2012(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
		Dim c As Cotisation = e.DataEntity
		Dim f As Facture = c.Facture
		Dim numAdherent As String = f.Tiers.FormattedNumeroTiers
		Dim rang As Byte
		Dim dtEdition As Date
		Dim destinataire As IAdresse = c.Tiers.AdresseCourrier


		If f.EditionAppelCotisation Is Nothing Then
			Throw New InvalidOperationException("Aucun historique d'�dition n'a �t� trouv� pour la facture ID={0}.".ToFormatInvariant(f.IdFacture))
		End If

		If e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
			dtEdition = e.EditHistoView.DateHeureEdition
			rang = e.EditHistoView.Rang
		Else
			dtEdition = Date.Now
			rang = CByte(f.EditionAppelCotisation.DernierSuivi.Rang + 1)
		End If

		With e.Document
			.FormFieldSetValue("Annee", f.Annee.Notation4Chiffres)
			.FormFieldSetValue("Rang", "{0}".ToFormatInvariant(rang))
			If rang = 1 Then
				.FormFieldSetValue("Indice", "er")
			Else
				.FormFieldSetValue("Indice", "�me")
			End If
			.FormFieldSetValue("Cheptel", numAdherent)
			.FormFieldSetValue("NomEleveur", destinataire.Destinataire1)
			.FormFieldSetValue("Adresse", destinataire.AdresseSeuleFormatted.ToPrintString())
			.FormFieldSetValue("CPVille", destinataire.CodePostalCommune)
			.FormFieldSetValue("DtEdition", dtEdition.ToShortDateString())
			.FormFieldSetValue("Annee1", f.Annee.Notation4Chiffres)
			Dim histo As EditHistoSuiviFactCollection = f.EditionAppelCotisation.Suivis
			Dim liste As EditHistoSuiviFactCollection = EditHistoSuiviFactCollection.NewInstance(histo.OrderBy(Function(suiv) suiv.Rang))
			Dim sbDtsEnvoi As New System.Text.StringBuilder
			For Each suiv In liste
				If suiv.Rang = 0 Then
					sbDtsEnvoi.Append(suiv.DateHeureEdition.ToShortDateString())
				ElseIf suiv.Rang = 1 Then
					sbDtsEnvoi.Append(" suivi d'un rappel le " & suiv.DateHeureEdition.ToShortDateString())
				Else
					sbDtsEnvoi.Append(" et le " & suiv.DateHeureEdition.ToShortDateString())
				End If
				If suiv.Rang = (rang - 1) Then
					Exit For
				End If
			Next
			.FormFieldSetValue("ListeEnvois", sbDtsEnvoi.ToString())
			.FormFieldSetValue("DtLimite1", dtEdition.AddDays(Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString())
			.FormFieldSetValue("SommeAPayer", f.RestePayer.ToCurrencyString(2))
		End With
	End Sub

	Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
		MyBase.OnDocumentResetWrittenData(e)
		e.Handled = True
	End Sub

End Class
End Namespace
