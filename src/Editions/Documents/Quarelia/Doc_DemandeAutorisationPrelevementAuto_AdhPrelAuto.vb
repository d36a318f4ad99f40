' Fills the bank request-and-authorisation form for automatic debit from an AdhesionPrelAuto. The
' constructor fixes whether the form is written for the adhesion's own tiers or for that tiers'
' TiersActuel. Write picks the tiers accordingly, cancels for any non-breeder, and otherwise sets
' two form fields. OnDocumentBeginWriteData marks the event handled after Write, even when Write
' cancelled.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Entities
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>Demande et autorisation de pr�l�vement automatique (CRA Elevage) pour la banque</summary>
    ''' <remarks>Bascule sur le tiers actuel si "BasculerTiersActuel" est � Vrai</remarks>
    Friend NotInheritable Class Doc_DemandeAutorisationPrelevementAuto_AdhPrelAuto
        Inherits LordarenWordDocument(Of AdhesionPrelAuto)
        ''' <summary>
        ''' Set once in the constructor and read on every Write call, so one instance always writes
        ''' for the same side of the switch.
        ''' </summary>
        Private ReadOnly _BasculerTiersActuel As Boolean

        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal basculerTiersActuel As Boolean)
            MyBase.New(services, nombreExemplaires)
            _BasculerTiersActuel = basculerTiersActuel
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return "Demande et autorisation de pr�l�vement automatique (CRA Elevage) pour la banque"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR - Demande et autorisation de pr�l�vement automatique.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            Write(e)

            e.Handled = True
        End Sub

        ''' <summary>
        ''' An instance method, unlike the Tiers-based variant, because it reads
        ''' _BasculerTiersActuel.
        ''' </summary>
        Private Sub Write(ByVal e As DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            Dim tiers As Tiers

            If _BasculerTiersActuel Then
                ' When switching, the type test below and both fields are taken from the current
                ' tiers, not from the tiers stored on the adhesion.
                tiers = e.DataEntity.Tiers.TiersActuel
            Else
                tiers = e.DataEntity.Tiers
            End If

            ' Read before the breeder test, so it is fetched even for a tiers that is then
            ' cancelled.
            Dim numeroTiersFormatted As String = tiers.FormattedNumeroTiers
            ' Only breeders get the bank form; any other tiers type cancels it.
            If tiers.NumeroTiers.TypeTiers <> TypeTiersEnum.Eleveur Then
                e.Cancel = True
                Return
            End If

            Dim doc As WordDocument = e.Document
            ' The holder number gets a fixed "FR " prefix, so a holder number 123 prints as "FR
            ' 123".
            doc.FormFieldSetValue("NumDetenteur", "FR " & tiers.NumeroTiers.NumeroDetenteur)
            doc.FormFieldSetValue("Cheptel3", numeroTiersFormatted)
        End Sub

        ''' <summary>
        ''' Nothing beyond the base handler is reset, since Write only sets form field values.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub

    End Class

End Namespace
