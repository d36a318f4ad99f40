' Fills the header of a sheep and goat order form for a contribution, using one of two 2010
' templates chosen by the year and model given at construction. These two values stay fixed for
' the instance and drive the description, the template path and the write step. Only 2010 with
' Document1 or Document2 is handled; other values give the error description and set no template.
' Writing is skipped in replay mode at the recorded date. Write2010 cancels the model that does
' not fit the herd's counts of breeding goats and sheep.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia
 Friend NotInheritable Class Doc_Cotis_BonCommandeOC_Quarelia
  Inherits LordarenWordDocument(Of Cotisation)

  Private ReadOnly _Annee As Annee
  Private ReadOnly _NumModele As NumeroModeleDocument

  Public Sub New(services As IServiceProvider, nombreExemplaires As Integer,
          annee As Annee, numModele As NumeroModeleDocument)
   MyBase.New(services, nombreExemplaires)
   ArgumentNullException.ThrowIfNull(annee, NameOf(annee))
   _Annee = annee
   _NumModele = numModele
  End Sub

  Public Overrides ReadOnly Property Description As String
   Get
    ' Only the year 2010 with one of the two known models gets a description; any other
    ' combination returns the error marker text.
    If _Annee = 2010 Then
     If _NumModele = NumeroModeleDocument.Document1 Then
      Return "Bon de commande Ovins/Caprins - Ann�e {0} (Standard)".ToFormatInvariant(_Annee.Notation4Chiffres)
     ElseIf _NumModele = NumeroModeleDocument.Document2 Then
      Return "Bon de commande Ovins/Caprins - Ann�e {0} (Sp�cial Ch�vres)".ToFormatInvariant(_Annee.Notation4Chiffres)
     Else
      Return "!! ERROR !!"
     End If
    Else
     Return "!! ERROR !!"
    End If
   End Get
  End Property

  Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
   MyBase.OnLoadingDocuments(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' For another year or model no template name is set here.
   If _Annee = 2010 Then
    If (_NumModele = NumeroModeleDocument.Document1) Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2010",
      "COTIS_DALROLOR_OC_Bon commande 2010 (Standard).doc")
    ElseIf (_NumModele = NumeroModeleDocument.Document2) Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2010",
      "COTIS_DALROLOR_OC_Bon commande 2010 (Sp�cial ch�vres).doc")
    End If
   End If
  End Sub

  Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentBeginWriteData(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' In a replay at the recorded date and time the form is cancelled and nothing is written.
   If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
    e.Cancel = True
    e.Handled = True
   Else
    ' For years other than 2010, this method sets neither Handled nor Cancel.
    If _Annee = 2010 Then
     Write2010(e)
     e.Handled = True
    End If
   End If
  End Sub

  Private Sub Write2010(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   Dim Cotiz = e.DataEntity
   ' CType requires the third party to be a Cheptel and throws InvalidCastException otherwise.
   Dim Cheptel = CType(Cotiz.Tiers, Cheptel)
   Dim AdresseEleveur = Cotiz.Tiers.AdresseCourrier

   ' Document1 prints unless the herd has at least 20 breeding goats and no breeding sheep, while
   ' Document2 prints from 20 breeding goats. With 25 goats and 0 sheep only Document2 prints,
   ' with 25 goats and 10 sheep both print, and with 5 goats and 30 sheep only Document1 prints.
   If (_NumModele = NumeroModeleDocument.Document1 AndAlso Not (Cotiz.TotalCaprinsReproducteurs >= 20 And Cotiz.TotalOvinsReproducteurs = 0)) OrElse
    (_NumModele = NumeroModeleDocument.Document2 AndAlso Cotiz.TotalCaprinsReproducteurs >= 20) Then

    With e.Document
     .FormFieldSetValue("Cheptel", Cheptel.FormattedNumeroTiers)
     ' The active sheep and goat indicative number is printed with an FR prefix.
     .FormFieldSetValue("Indicatif", "FR " & Cheptel.IndicatifOvinCaprinActif.NumIndicatif)
     .FormFieldSetValue("NomEleveur", AdresseEleveur.Destinataire1)
     .FormFieldSetValue("Adresse", AdresseEleveur.AdresseSeuleFormatted.ToPrintString)
     .FormFieldSetValue("CPVille", AdresseEleveur.CodePostalCommune)
     .FormFieldSetValue("Telephone", Cheptel.Telephone1Formatted)
     .FormFieldSetValue("Telephone2", Cheptel.Telephone2Formatted)
     .FormFieldSetValue("Fax", Cheptel.FaxFormatted)
     .FormFieldSetValue("Mail", Cheptel.Mail)
    End With

   Else
    ' The model that does not fit the herd is cancelled without writing any field.
    e.Cancel = True
   End If
  End Sub

  ''' <summary>
  ''' Reset only marks the event handled and leaves the document as it is.
  ''' </summary>
  Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentResetWrittenData(e)
   e.Handled = True
  End Sub
 End Class
End Namespace
