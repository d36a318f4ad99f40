' Fills a Word direct-debit enrolment form for one third party (Tiers). When documents load, the
' template path is set to a fixed file in the model directory's "Facturation" folder. When writing
' begins, Write copies the formatted third-party number and billing address into named form
' fields, or cancels the document when the third party is not of type Eleveur. Resetting only
' marks the event handled and clears nothing.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Core.Entities
Imports Lordaren.Core.Editions
Imports GallaTor.Domain.Entities
Imports GallaTor.Office.Interop
Imports GallaTor.Extensions
Imports GallaTor.Objets
Imports GallaTor.UI.Core
Imports System.IO
Imports Lordaren.InterServices.Objets
Imports Lordaren.Facturation.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.Documents.Quarelia

    ''' <summary>
    ''' Formulaire d'adhésion au prélèvement automatique.
    ''' </summary>
    Friend NotInheritable Class Doc_AdhesionPrelevementAuto : Inherits LordarenWordDocument(Of Tiers)

#Region " Constructeurs "

        Public Sub New(services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

#End Region


#Region " Overrides "

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Formulaire d'adhésion au prélèvement automatique (Organisme Exemple)"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))
            ' The template file name is fixed and does not depend on the entity or the year.
            e.ModeleFileName = Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR - Adhésion prélèvement automatique.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ' Write either fills the form or sets Cancel, and Handled is set to True afterwards in
            ' both cases.
            Write(e)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Shared and stateless: everything it writes comes from e.DataEntity, and the only output
        ''' besides the form fields is e.Cancel.
        ''' </summary>
        Private Shared Sub Write(e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))

            With e.DataEntity
                Dim adresse As IAdresse = .AdresseFacturation
                Dim numeroEleveur As String = .FormattedNumeroTiers
                ' Only third parties of type Eleveur get a form; for any other type nothing is
                ' written and the document is cancelled.
                If .NumeroTiers.TypeTiers = TypeTiersEnum.Eleveur Then

                    With e.Document
                        ' The same formatted number fills both "Cheptel" and "Cheptel2", because
                        ' the template carries it in two places.
                        .FormFieldSetValue("Cheptel", numeroEleveur)
                        .FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                        .FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                        .FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                        .FormFieldSetValue("Cheptel2", numeroEleveur)
                    End With

                Else
                    e.Cancel = True
                End If
            End With

        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ' No field is cleared here, so values written for the previous entity stay in the form
            ' until Write overwrites them.
            e.Handled = True
        End Sub

#End Region

    End Class

End Namespace
