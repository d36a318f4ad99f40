' Produces the bank's direct debit request and authorisation form for a contribution, filling only
' the holder number and the third party number into a fixed template. Write decides whether the
' form applies: the third party must be a breeder, the invoice type must not be P, and the species
' code sets a threshold. Every other case sets Cancel. OnDocumentBeginWriteData marks the event
' handled whether or not Write cancelled it.
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia
 Friend NotInheritable Class Doc_Cotis_DemandeAutorisationPrelevementAuto
  Inherits LordarenWordDocument(Of Cotisation)

  Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
   MyBase.New(services, nombreExemplaires)
  End Sub

  Public Overrides ReadOnly Property Description As String
   Get
    Return "Demande et autorisation de pr�l�vement automatique (CRA Elevage) pour la banque"
   End Get
  End Property

  Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
   MyBase.OnLoadingDocuments(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   e.ModeleFileName = IO.Path.Combine(
    ModeleDirectory.FullName,
    "Facturation",
    "DALROLOR - Demande et autorisation de pr�l�vement automatique.doc")
  End Sub

  Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentBeginWriteData(e)

   Write(e)
   e.Handled = True
  End Sub

  Private Shared Sub Write(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   Dim Cotiz = e.DataEntity
   Dim Fact = Cotiz.Facture
   Dim Tiers = Fact.Tiers
   Dim NumTiers = Tiers.FormattedNumeroTiers

   ' Only breeders whose contribution type is not P go on; anything else is cancelled.
   If (Tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur AndAlso Cotiz.TypeFacture <> "P") Then
    Select Case Cotiz.TypeCotisation.CodeEspece
     ' For code BO the invoice total including tax must reach 100: 99.99 is cancelled and 100 is
     ' written.
     Case "BO"
      If Fact.Net.Ttc < 100 Then
       e.Cancel = True
       Exit Sub
      End If
     ' For code OC the herd needs more than 100 breeding animals: exactly 100 is cancelled and 101
     ' is written.
     Case "OC"
      If Cotiz.TotalReproducteurs <= 100 Then
       e.Cancel = True
       Exit Sub
      End If
     ' Any other species code gets no form.
     Case Else
      e.Cancel = True
      Exit Sub
    End Select

    ' Remplissage du document
    With e.Document
     ' The holder number gets an FR prefix, and Cheptel3 takes the formatted third party number.
     .FormFieldSetValue("NumDetenteur", "FR " & Tiers.NumeroTiers.NumeroDetenteur)
     .FormFieldSetValue("Cheptel3", NumTiers)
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
