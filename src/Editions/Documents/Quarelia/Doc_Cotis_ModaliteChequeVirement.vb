' Fills the cheque and transfer payment terms sheet for a contribution invoice with the amount
' including tax, the order number and a payment deadline printed twice. The deadline depends on a
' reminder rank that Write works out from the invoice's call edition history and the edition mode.
' Invoices of type P are cancelled. The template path is fixed to the 2010 folder.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia
 Friend NotInheritable Class Doc_Cotis_ModaliteChequeVirement
  Inherits LordarenWordDocument(Of Cotisation)

  Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
   MyBase.New(services, nombreExemplaires)
  End Sub

  Public Overrides ReadOnly Property Description As String
   Get
    Return "Modalit�s de paiement - Ch�ques et virements"
   End Get
  End Property

  Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
   MyBase.OnLoadingDocuments(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   e.ModeleFileName = IO.Path.Combine(
    ModeleDirectory.FullName, "Cotisation", "2010",
    "COTIS_DALROLOR_Modalit�s Ch�que Virement - Cotisation Bovine 2010.doc")
  End Sub

  Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentBeginWriteData(e)

   Write(e)
   e.Handled = True
  End Sub

  Private Shared Sub Write(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   Dim Fac = e.DataEntity.Facture
   Dim Rang As Byte
   Dim DateEdit As Date

   ' Invoices of type P get no sheet; the Else branch cancels them.
   If Fac.TypeFacture <> "P" Then
    ' Lecture du dernier niveau de rappel
    If Fac.EditionAppelCotisation Is Nothing Then
     ' With no call edition yet, the sheet goes with the invoice itself, so it gets rank 0 and the
     ' current date.
     DateEdit = Date.Now
     Rang = 0
    Else
     ' A reprint, plain or reminder, reuses the rank and date stored in the edition history being
     ' replayed, so its deadline matches the earlier print.
     If e.ModeEdition = ModeEditionDocument.Reedition Or e.ModeEdition = ModeEditionDocument.RéeditionRappel Then
      Rang = e.EditHistoView.Rang
      DateEdit = e.EditHistoView.DateHeureEdition
     Else
      DateEdit = Date.Now
      ' A new edition takes the next rank after the last follow-up; CByte throws OverflowException
      ' if that rank would exceed 255.
      Rang = CByte(Fac.EditionAppelCotisation.DernierSuivi.Rang + 1)
     End If
    End If

    ' Ecriture des donn�es
    With e.Document
     ' Rank 0 prints the invoice's own payment deadline. Higher ranks add
     ' DonneDelaiPaiementRappel(Rang) days to the edition date, so a 15-day delay on an edition
     ' dated the 1st gives the 16th.
     If Rang = 0 Then
      ' Pas d'�dition = Facturation : date limite de la Facture
      .FormFieldSetValue("DtLimite1", Fac.DateLimitePaiement.ToShortDateString)
      .FormFieldSetValue("DtLimite2", Fac.DateLimitePaiement.ToShortDateString)
     Else
      ' Date limite du rappel donn�
      .FormFieldSetValue("DtLimite1", DateEdit.AddDays(Cotisation.DonneDelaiPaiementRappel(Rang)).ToShortDateString)
      .FormFieldSetValue("DtLimite2", DateEdit.AddDays(Cotisation.DonneDelaiPaiementRappel(Rang)).ToShortDateString)
     End If

     ' The transfer amount is the invoice net including tax, shown with two decimals.
     .FormFieldSetValue("MontantVir", Fac.Net.Ttc.ToCurrencyString(2))
     .FormFieldSetValue("NumCotis", Fac.LibelleNumeroOrdre)
    End With
   Else
    e.Cancel = True
   End If
  End Sub

  Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentResetWrittenData(e)
   e.Handled = True
  End Sub
 End Class
End Namespace
