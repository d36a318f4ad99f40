' Fills the same bank request-and-authorisation form as the adhesion variant, but directly from a
' Tiers, with no switch to a current tiers. OnLoadingDocuments picks the shared Facturation
' template. Write cancels for non-breeders and otherwise writes the holder number and the
' formatted tiers number. The begin and reset handlers both mark the event handled.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Entities
Imports Lordaren.Core.Editions
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>Demande et autorisation de pr�l�vement automatique (CRA Elevage) pour la banque</summary>
    Friend Class Doc_DemandeAutorisationPrelevementAuto_Tiers
        Inherits LordarenWordDocument(Of Tiers)

        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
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

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            Write(e)

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Shared because it uses only the event arguments. The formatted number is read before the
        ''' type test, so it is fetched even for a tiers that is then cancelled.
        ''' </summary>
        Private Shared Sub Write(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            Dim tiers As Tiers = e.DataEntity
            Dim numeroTiersFormatted As String = tiers.FormattedNumeroTiers

            ' Only breeders get the bank form; any other tiers type cancels it.
            If tiers.NumeroTiers.TypeTiers <> TypeTiersEnum.Eleveur Then
                e.Cancel = True
                Return
            End If

            Dim doc As WordDocument = e.Document
            ' Uses the same field names and "FR " prefix as the adhesion-based form, so both
            ' classes are tied to one template layout.
            doc.FormFieldSetValue("NumDetenteur", "FR " & tiers.NumeroTiers.NumeroDetenteur)
            doc.FormFieldSetValue("Cheptel3", numeroTiersFormatted)
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
    End Class

End Namespace
