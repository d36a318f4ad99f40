' Fills a Word reminder letter for a bovine contribution invoice for the years 2009 to 2013. The
' constructor fixes the year and the model number. OnLoadingDocuments picks the template file from
' these, and in 2009 the model number also matters. OnDocumentBeginWriteData cancels replays at
' the recorded date and time, then hands each record to one of three year writers. Each writer
' fills form fields from the invoice, the mailing address and the edition history, sharing the
' same rank and date rule: a reprint reuses the stored history entry, and any other edition uses
' the last follow-up rank plus one and the current time.
Imports System.Text

Imports Lordaren.Core.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports GallaTor.Objets.Editions
Imports GallaTor.Extensions
Imports GallaTor.Domain.Entities

Namespace Editions.Documents.Quarelia
	Friend NotInheritable Class Doc_Lettre_Cotis_Bovine_Quarelia_Rappel
		Inherits LordarenWordDocument(Of Objets.Cotisation)

#Region "Private fields"

		''' <summary>
		''' Compared against plain integers to choose the description, the template and the writer,
		''' so only 2009 to 2013 produce a filled document.
		''' </summary>
		Private ReadOnly _Annee As Annee
		''' <summary>
		''' Only read for 2009, where it picks between the 67 and 68 templates and filters records
		''' by department in Write2009.
		''' </summary>
		Private ReadOnly _NumModele As NumeroModeleDocument

#End Region

#Region "Constructor"

		''' <summary>
		''' Only annee is checked for null; numModele is stored as given and other values simply
		''' match no 2009 branch.
		''' </summary>
		Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee, numModele As NumeroModeleDocument)
			MyBase.New(services, nombreExemplaires)
			ArgumentNullException.ThrowIfNull(annee)
			_Annee = annee
			_NumModele = numModele
		End Sub

#End Region

#Region "Overriden properties"

		Public Overrides ReadOnly Property Description As String
			Get
				' A 2009 model other than Document1 or Document2, or any year outside 2009 to
				' 2013, yields the "!! ERROR !!" text instead of throwing.
				If _Annee = 2009 Then
					If _NumModele = NumeroModeleDocument.Document1 Then
						Return "67 - Lettre - Rappel Cotisation Bovine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
					ElseIf _NumModele = NumeroModeleDocument.Document2 Then
						Return "68 - Lettre - Rappel Cotisation Bovine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
					Else
						Return "!! ERROR !!"
					End If
				ElseIf _Annee >= 2010 And _Annee <= 2013 Then
					Return "Lettre - Rappel Cotisation Bovine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
				Else
					Return "!! ERROR !!"
				End If
			End Get
		End Property

#End Region

		Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			' Templates sit under a "Cotisation" folder of ModeleDirectory, then a folder named
			' after the year.
			Dim strCotisationModeleDirName As String = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation")
			' For a 2009 model that is not Document1 or Document2, or a year outside 2009 to 2013,
			' ModeleFileName is left as the event arguments already hold it.
			If _Annee = 2009 Then
				If _NumModele = NumeroModeleDocument.Document1 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2009", "COTIS_DALROLOR_67_Courrier 2009 RAPPEL.doc")
				ElseIf _NumModele = NumeroModeleDocument.Document2 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2009", "COTIS_DALROLOR_68_Courrier 2009 RAPPEL.doc")
				End If
			Else
				If _Annee = 2010 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2010", "COTIS_DALROLOR_Courrier 2010 RAPPEL.doc")
				ElseIf _Annee = 2011 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2011", "COTIS_DALROLOR_Courrier 2011 RAPPEL.doc")
				ElseIf _Annee = 2012 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2012", "COTIS_DALROLOR_Courrier 2012 RAPPEL.doc")
				ElseIf _Annee = 2013 Then
					e.ModeleFileName = IO.Path.Combine(strCotisationModeleDirName, "2013", "COTIS_DALROLOR_Courrier 2013 RAPPEL.doc")
				End If
			End If
		End Sub

#Region "OnDocumentBeginWriteData"

		Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Objets.Cotisation, WordDocument))
			MyBase.OnDocumentBeginWriteData(e)
			ArgumentNullException.ThrowIfNull(e)

			' A replay at the recorded date and time is cancelled and marked handled before any
			' year branch, so it prints nothing here.
			If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
				' Document statistique
				'  - l'impression est inhibee
				'  - ce document ne peut �tre edite que via l'option du menu contextuel "Re-imprimer"
				e.Cancel = True
				e.Handled = True
				Return
			End If

			' For years outside 2009 to 2013 nothing is written and Handled stays unset.
			If _Annee = 2009 Then
				Write2009(e)
				' Write2009 may have set Cancel for a department and model mismatch; Handled is
				' set either way.
				e.Handled = True
			ElseIf _Annee = 2010 Then
				Write2010(e)
				e.Handled = True
			ElseIf _Annee >= 2011 And _Annee <= 2013 Then
				Write2011_2013(e)
				e.Handled = True
			End If

		End Sub

		''' <summary>
		''' This is an instance method, unlike the other two writers, because it reads _NumModele
		''' for the department filter.
		''' </summary>
		Private Sub Write2009(e As DocumentWriteDataEventArgs(Of Objets.Cotisation, WordDocument))
			Dim cot As Objets.Cotisation = e.DataEntity
			Dim fact As Objets.Facture = cot.Facture
			Dim adrCourrier As IAdresse = cot.Tiers.AdresseCourrier
			Dim numeroTiersFormatted As String = fact.Tiers.FormattedNumeroTiers

			' Every writer needs the invoice's edition history, both for the next rank and for the
			' list of earlier mailings, so a missing history throws rather than printing a partial
			' letter.
			If fact.EditionAppelCotisation Is Nothing Then
				Throw New InvalidOperationException("Aucun historique d'�dition n'a �t� trouv� pour la facture ID={0}.".ToFormatInvariant(fact.IdFacture))
			End If

			' Bas_Rhin holders are printed only with Document1, all others only with Document2.
			' For example, a Bas_Rhin record with Document2 is cancelled here and gets no letter
			' from this model.
			If Not If(cot.NumeroTiers.ToDepartement() = Departement.Bas_Rhin, _NumModele = NumeroModeleDocument.Document1, _NumModele = NumeroModeleDocument.Document2) Then
				e.Cancel = True
				Exit Sub
			End If

			' The rank is a Byte, so CByte throws OverflowException if the last follow-up rank is
			' already 255.
			Dim rang As Byte
			Dim dtEdition As Date
			' A reprint takes both date and rank from the stored history entry, so the reprinted
			' letter repeats the original dates and deadline.
			If e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
				dtEdition = e.EditHistoView.DateHeureEdition
				rang = e.EditHistoView.Rang
			Else
				dtEdition = Date.Now
				' Example: a last follow-up of rank 1 gives rank 2, printed as "2" with the "ème"
				' suffix.
				rang = CByte(fact.EditionAppelCotisation.DernierSuivi.Rang + 1)
			End If


			' Ecrire les donn�es dans des champs texte
			With e.Document
				.FormFieldSetValue("Annee", fact.Annee.Notation4Chiffres)
				.FormFieldSetValue("Rang", "{0}".ToFormatInvariant(rang))
				' Only rank 1 gets "er"; every other rank, including 0, gets "ème".
				If rang = 1 Then
					.FormFieldSetValue("Indice", "er")
				Else
					.FormFieldSetValue("Indice", "�me")
				End If
				.FormFieldSetValue("Cheptel", numeroTiersFormatted)
				.FormFieldSetValue("NomEleveur", adrCourrier.Destinataire1)

				.FormFieldSetValue("Adresse", adrCourrier.AdresseSeuleFormatted.ToPrintString)
				.FormFieldSetValue("CPVille", adrCourrier.CodePostalCommune)
				.FormFieldSetValue("DtEdition", dtEdition.ToShortDateString)
				.FormFieldSetValue("Annee1", fact.Annee.Notation4Chiffres)

				Dim suivis As EditHistoSuiviFactCollection = fact.EditionAppelCotisation.Suivis
				' The entries are ordered by Rang, not by their date, despite the variable name.
				Dim suivisTriesParDateCroissante As EditHistoSuiviFactCollection = EditHistoSuiviFactCollection.NewInstance((From suiv In suivis Order By suiv.Rang))
				Dim sbEnvois As New StringBuilder
				' Rank 0 is the first mailing, rank 1 adds " suivi d'un rappel le ", and later
				' ranks add " et le ". Example: with entries of ranks 0, 1 and 2 and rang 2, the
				' text is date0 followed by " suivi d'un rappel le " date1, and the loop stops at
				' rank 1.
				For Each suivi As IEditHistoSuivi In suivisTriesParDateCroissante
					If suivi.Rang = 0 Then
						sbEnvois.Append(suivi.DateHeureEdition.ToShortDateString)
					ElseIf suivi.Rang = 1 Then
						sbEnvois.Append(" suivi d'un rappel le " & suivi.DateHeureEdition.ToShortDateString)
					Else
						sbEnvois.Append(" et le " & suivi.DateHeureEdition.ToShortDateString)
					End If
					' rang - 1 is computed as Integer, so rang 0 gives -1, and no entry stops the
					' loop early; every entry is appended.
					If suivi.Rang = rang - 1 Then Exit For
				Next
				.FormFieldSetValue("ListeEnvois", sbEnvois.ToString)
				' The 2009 letter uses a fixed 30-day deadline from the edition date, written to
				' both deadline fields.
				.FormFieldSetValue("DtLimite1", dtEdition.AddDays(30).ToShortDateString)
				' The amount shown is the invoice's remaining balance with two decimals, not the
				' original amount.
				.FormFieldSetValue("SommeAPayer", fact.RestePayer.ToCurrencyString(2))
				.FormFieldSetValue("DtLimite2", dtEdition.AddDays(30).ToShortDateString)
			End With
		End Sub

		''' <summary>
		''' Works the same as Write2009 but applies no department or model filter, and its deadline
		''' comes from DonneDelaiPaiementRappel for the rank instead of a fixed 30 days.
		''' </summary>
		Private Shared Sub Write2010(e As DocumentWriteDataEventArgs(Of Objets.Cotisation, WordDocument))
			Dim cot As Objets.Cotisation = e.DataEntity
			Dim fact As Objets.Facture = cot.Facture
			Dim adrCourrier As IAdresse = cot.Tiers.adressecourrier
			Dim cheptel As String = fact.tiers.FormattedNumeroTiers

			If fact.EditionAppelCotisation Is Nothing Then
				Throw New InvalidOperationException("Aucun historique d'�dition n'a �t� trouv� pour la facture ID={0}.".ToFormatInvariant(fact.IdFacture))
			End If

			Dim rang As Byte
			Dim dtEdition As Date
			If e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
				dtEdition = e.EditHistoView.DateHeureEdition
				rang = e.EditHistoView.Rang
			Else
				dtEdition = Date.Now
				rang = CByte(fact.EditionAppelCotisation.DernierSuivi.Rang + 1)
			End If


			' Ecrire les donn�es dans des champs texte
			With e.Document
				.FormFieldSetValue("Annee", fact.Annee.Notation4Chiffres)
				.FormFieldSetValue("Rang", "{0}".ToFormatInvariant(rang))
				If rang = 1 Then
					.FormFieldSetValue("Indice", "er")
				Else
					.FormFieldSetValue("Indice", "�me")
				End If
				.FormFieldSetValue("Cheptel", cheptel)
				.FormFieldSetValue("NomEleveur", adrCourrier.Destinataire1)

				.FormFieldSetValue("Adresse", adrCourrier.AdresseSeuleFormatted.ToPrintString)
				.FormFieldSetValue("CPVille", adrCourrier.CodePostalCommune)
				.FormFieldSetValue("DtEdition", dtEdition.ToShortDateString)
				.FormFieldSetValue("Annee1", fact.Annee.Notation4Chiffres)

				Dim suivis As EditHistoSuiviFactCollection = fact.EditionAppelCotisation.Suivis
				Dim suivisTriesParDateCroissante As EditHistoSuiviFactCollection = EditHistoSuiviFactCollection.NewInstance((From suiv In suivis Order By suiv.Rang))
				Dim sbEnvois As New StringBuilder
				For Each suivi As IEditHistoSuivi In suivisTriesParDateCroissante
					If suivi.Rang = 0 Then
						sbEnvois.Append(suivi.DateHeureEdition.ToShortDateString)
					ElseIf suivi.Rang = 1 Then
						sbEnvois.Append(" suivi d'un rappel le " & suivi.DateHeureEdition.ToShortDateString)
					Else
						sbEnvois.Append(" et le " & suivi.DateHeureEdition.ToShortDateString)
					End If
					If suivi.Rang = rang - 1 Then Exit For
				Next
				.FormFieldSetValue("ListeEnvois", sbEnvois.ToString)
				' The delay depends on the rank, so a reprint recomputes the same deadline from
				' the stored rank and date; both deadline fields get the same value.
				.FormFieldSetValue("DtLimite1", dtEdition.AddDays(Objets.Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString)
				.FormFieldSetValue("SommeAPayer", fact.RestePayer.ToCurrencyString(2))
				.FormFieldSetValue("DtLimite2", dtEdition.AddDays(Objets.Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString)
			End With
		End Sub

		''' <summary>
		''' Shares the 2010 logic line for line; the three years differ only by the template chosen
		''' in OnLoadingDocuments.
		''' </summary>
		Private Shared Sub Write2011_2013(e As DocumentWriteDataEventArgs(Of Objets.Cotisation, WordDocument))
			Dim cot As Objets.Cotisation = e.DataEntity
			Dim fact As Objets.Facture = cot.Facture
			Dim adrCourrier As IAdresse = cot.Tiers.AdresseCourrier
			Dim cheptel As String = fact.Tiers.FormattedNumeroTiers

			If fact.EditionAppelCotisation Is Nothing Then
				Throw New InvalidOperationException("Aucun historique d'�dition n'a �t� trouv� pour la facture ID={0}.".ToFormatInvariant(fact.IdFacture))
			End If

			Dim rang As Byte
			Dim dtEdition As Date
			If e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
				dtEdition = e.EditHistoView.DateHeureEdition
				rang = e.EditHistoView.Rang
			Else
				dtEdition = Date.Now
				rang = CByte(fact.EditionAppelCotisation.DernierSuivi.Rang + 1)
			End If


			' Ecrire les donn�es dans des champs texte
			With e.Document
				.FormFieldSetValue("Annee", fact.Annee.Notation4Chiffres)
				.FormFieldSetValue("Rang", "{0}".ToFormatInvariant(rang))
				If rang = 1 Then
					.FormFieldSetValue("Indice", "er")
				Else
					.FormFieldSetValue("Indice", "�me")
				End If
				.FormFieldSetValue("Cheptel", cheptel)
				.FormFieldSetValue("NomEleveur", adrCourrier.Destinataire1)

				.FormFieldSetValue("Adresse", adrCourrier.AdresseSeuleFormatted.ToPrintString)
				.FormFieldSetValue("CPVille", adrCourrier.CodePostalCommune)
				.FormFieldSetValue("DtEdition", dtEdition.ToShortDateString)
				.FormFieldSetValue("Annee1", fact.Annee.Notation4Chiffres)

				Dim suivis As EditHistoSuiviFactCollection = fact.EditionAppelCotisation.Suivis
				Dim suivisTriesParDateCroissante As EditHistoSuiviFactCollection = EditHistoSuiviFactCollection.NewInstance((From suiv In suivis Order By suiv.Rang))
				Dim sbEnvois As New StringBuilder
				For Each suivi As IEditHistoSuivi In suivisTriesParDateCroissante
					If suivi.Rang = 0 Then
						sbEnvois.Append(suivi.DateHeureEdition.ToShortDateString)
					ElseIf suivi.Rang = 1 Then
						sbEnvois.Append(" suivi d'un rappel le " & suivi.DateHeureEdition.ToShortDateString)
					Else
						sbEnvois.Append(" et le " & suivi.DateHeureEdition.ToShortDateString)
					End If
					If suivi.Rang = rang - 1 Then Exit For
				Next
				.FormFieldSetValue("ListeEnvois", sbEnvois.ToString)
				.FormFieldSetValue("DtLimite1", dtEdition.AddDays(Objets.Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString)
				.FormFieldSetValue("SommeAPayer", fact.RestePayer.ToCurrencyString(2))
				.FormFieldSetValue("DtLimite2", dtEdition.AddDays(Objets.Cotisation.DonneDelaiPaiementRappel(rang)).ToShortDateString)
			End With
		End Sub

		''' <summary>
		''' Marks the reset as handled after the base call, without clearing any field the writers
		''' filled.
		''' </summary>
		Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Objets.Cotisation, WordDocument))
			MyBase.OnDocumentResetWrittenData(e)

			e.Handled = True
		End Sub

#End Region

	End Class


End Namespace
