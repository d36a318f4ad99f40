' Produces the detailed list of re-invoiced electronic bovine tags for a Cotisation, on top of the
' shared BaseDetailBoucleElecBovin logic. The constructor takes the Annee shown in the
' description. OnDocumentBeginWriteData cancels cotisations that have neither tag re-invoicing
' flag set. Otherwise it hands the invoice, the herd identifier, the calendar year before the
' campaign and both tag counts to the base WriteDocument.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Domain.Entities
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports Lordaren.Elevage.Editions.Documents
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>Liste d�taill�e des boucles refactur�es</summary>
    Friend NotInheritable Class Doc_DetailRefacturationBoucleElecBovin
        Inherits BaseDetailBoucleElecBovin(Of Cotisation)

        ''' <summary>
        ''' Used only to build Description; the data period comes from each cotisation's campaign,
        ''' not from this value.
        ''' </summary>
        Private ReadOnly _Annee As GallaTor.Objets.References.Annee

        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, nombreExemplaires)

            ArgumentNullException.ThrowIfNull(annee)

            _Annee = annee
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return StringExtensions.ToFormatInvariant("Liste d�taill�e boucle �lec. bovines refactur�es - Cotisation bovine {0}", _Annee.Notation4Chiffres)
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Cotisation", "Divers", "DALROLOR - Liste boucles �lectronique refactur�es.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            ArgumentNullException.ThrowIfNull(e)

            MyBase.OnDocumentBeginWriteData(e)

            ' *** Initialisation des variables pour acc�s plus rapide
            ' Cotisation
            Dim facture As Facture = e.DataEntity.Facture
            Dim cotisation As Cotisation = e.DataEntity
            ' The period covers the year before the campaign, so a campaign of 2011 gives the
            ' whole of 2010, from its first to its last day.
            Dim anneeCotisation As Annee = cotisation.Campagne - 1

            ' Eleveur
            Dim numeroTiersFormatted As String

            numeroTiersFormatted = facture.Tiers.FormattedNumeroTiers

            ' Cotisation sans refacturation bovin
            If (Not cotisation.AvecFactBouclesN10) And (Not cotisation.AvecFactBouclesR2Elec) Then
                e.Cancel = True
                e.Handled = True
                Return
            End If

            Dim periodeAnnee As New Periode(anneeCotisation.PremierJour, anneeCotisation.DernierJour)
            Dim identifiantCheptel As New IdentifiantCheptel(cotisation.NumeroTiers)

            If Not WriteDocument(e, facture, identifiantCheptel, periodeAnnee, cotisation.NombreBouclesN10, cotisation.NombreBouclesR2Elec) Then
                ' When WriteDocument reports failure, Handled is left as it stands rather than
                ' being set here.
                Return
            End If

            e.Handled = True
        End Sub

    End Class

End Namespace
