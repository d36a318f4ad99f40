' Builds a Word letter for one invoice (Facture) by filling the named form fields of a template,
' for contribution years 2009 to 2012 only. The year given to the constructor selects both the
' description and the template file. Outside that range the description is an error marker and no
' template name is set here. OnDocumentBeginWriteData gathers data from the invoice, from its
' complementary contribution and that contribution's linked transfer contribution, and from the
' edition history of the contribution call. It then writes all fields in one pass.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Editions

Namespace Editions.Documents.Quarelia
    Friend NotInheritable Class Doc_LettreAbandonCvo : Inherits BaseMultiDepartementWordDocument(Of Objets.Facture)

        ''' <summary>
        ''' Held as the requested year and compared as a number against 2009–2012 in both
        ''' Description and OnLoadingDocuments, so those two ranges must be changed together.
        ''' </summary>
        Private ReadOnly _Annee As Annee

        Public Sub New(services As IServiceProvider, nombreExemplaires As Int32, annee As Annee)
            MyBase.New(services, nombreExemplaires)
            ' The base constructor has already run before this check, because VB requires
            ' MyBase.New to be the first statement.
            ArgumentNullException.ThrowIfNull(annee)
            _Annee = annee
        End Sub

#Region " Overrides "

        Public Overrides ReadOnly Property Description As String
            Get
                Dim _retour As String
                ' The cases are numeric, so this relies on Annee comparing to integers, as does
                ' the range test in OnLoadingDocuments.
                Select Case _Annee
                    Case 2009, 2010, 2011, 2012
                        _retour = "Lettre d'information - Transfert de la C.V.O à l'A.T.M - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    Case Else
                        _retour = "!! ERROR !!"
                End Select
                Return _retour
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e)
            ' Outside 2009–2012 ModeleFileName keeps whatever the base call left in it.
            If (_Annee >= 2009) And (_Annee <= 2012) Then
                e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Facturation", "DALROLOR - Lettre information - Transfert CVO à ATM.doc")
            End If
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Objets.Facture, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e)
            Dim _facture As Objets.Facture = e.DataEntity
            Dim _cotisation As Objets.Cotisation = e.DataEntity.ComplementCotisation
            Dim _typeCotisation As Objets.TypeCotisation = _cotisation.TypeCotisation
            Dim _cotisationAtm As Objets.Cotisation = _cotisation.CotisationTransfertAtm
            Dim _numeroTiers As String
            _numeroTiers = _facture.Tiers.FormattedNumeroTiers
            Dim _montantFacture As Decimal
            ' The printed invoice amount leaves out the CVO part. For example, Net TTC 120 with
            ' CvoTotal TTC 20 gives 100. It is read before RecalculTotaux runs below, so it uses
            ' the totals as they stood on entry.
            If _facture.HasCvo Then
                _montantFacture = _facture.Net.Ttc - _facture.CvoTotal.Ttc
            Else
                _montantFacture = _facture.Net.Ttc
            End If
            _facture.RecalculTotaux()
            ' When this letter has already been edited, the initial edition timestamp is reused,
            ' so a reprint shows the first date rather than today.
            Dim _dateEdition As Date = If(_facture.EditionLettreAbandonCvo Is Nothing, Date.Now, _facture.EditionLettreAbandonCvo.SuiviInitial.DateHeureEdition)
            Dim _especesText As String
            ' Species codes map to the wording used in the letter. Any other code prints an error
            ' marker instead of failing.
            Select Case _typeCotisation.Espece.ValRef
                Case "BO"
                    _especesText = "bovine"
                Case "OC"
                    _especesText = "ovine / caprine"
                Case Else
                    _especesText = "#ERROR#"
            End Select

            ' Calcul de la date du rappel
            Dim _dateEnvoiInitial As String = String.Empty
            Dim _nb_de_rappel As String = String.Empty
            Dim _datesRappel As New Text.StringBuilder
            ' Rank 0 is the initial send and later ranks are reminders. Ranks 0, 1, 2 dated d0,
            ' d1, d2 give an initial date of d0 and a reminder list of "d1, d2". Ordering by Rang
            ' keeps the list in sequence.
            For Each _histo In _facture.EditionAppelCotisation.EditHistoViewCollection.OrderBy(Function(ed) ed.Rang)
                If (_histo.Rang = 0) Then
                    _dateEnvoiInitial = _histo.DateHeureEdition.ToShortDateString
                ElseIf (_histo.Rang = 1) Then
                    _datesRappel.Append(_histo.DateHeureEdition.ToShortDateString)
                Else
                    _datesRappel.Append(", " & _histo.DateHeureEdition.ToShortDateString)
                End If
            Next
            ' The reminder count excludes the initial send, so 3 tracked sends give 2.
            _nb_de_rappel = (_facture.EditionAppelCotisation.Suivis.Count - 1).ToNumberString
            With e.Document
                .FormFieldSetValue("Cheptel", _numeroTiers)
                .FormFieldSetValue("Espece1", _especesText)
                .FormFieldSetValue("Annee1", _facture.Annee.Notation4Chiffres)
                .FormFieldSetValue("NomEleveur", _facture.Destinataire1)
                .FormFieldSetValue("Adresse", _facture.AdresseSeuleFormatted.ToPrintString)
                .FormFieldSetValue("CPVille", _facture.CodePostalCommune)
                .FormFieldSetValue("DtEdition", _dateEdition.ToShortDateString)
                .FormFieldSetValue("DtEnvoiInit", _dateEnvoiInitial)
                .FormFieldSetValue("Espece2", _especesText)
                .FormFieldSetValue("Annee2", _facture.Annee.Notation4Chiffres)
                ' The contribution total adds the TTC of the complementary contribution and of its
                ' transfer contribution.
                .FormFieldSetValue("MontantCot", (_cotisation.TotalTtc + _cotisationAtm.TotalTtc).ToCurrencyString(2))
                .FormFieldSetValue("MontantCvo", _cotisationAtm.TotalHT.ToCurrencyString(2))
                .FormFieldSetValue("MontantCvoTTC", _cotisationAtm.TotalTtc.ToCurrencyString(2))
                .FormFieldSetValue("NbRappel", _nb_de_rappel)
                .FormFieldSetValue("DatesRappel", _datesRappel.ToString)
                .FormFieldSetValue("Espece3", _especesText)
                .FormFieldSetValue("Annee3", _facture.Annee.Notation4Chiffres)
                .FormFieldSetValue("Montant", _montantFacture.ToCurrencyString(2))
                .FormFieldSetValue("Montant2", _montantFacture.ToCurrencyString(2))
                .FormFieldSetValue("MontantCvo2", _cotisationAtm.TotalTtc.ToCurrencyString(2))
            End With
            ' Set only after every field is written, so the event reports that this override
            ' produced the data.
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Nothing is cleared here beyond the base behaviour. The event is only flagged as handled.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Objets.Facture, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub

#End Region 'Overrides

    End Class
End Namespace
