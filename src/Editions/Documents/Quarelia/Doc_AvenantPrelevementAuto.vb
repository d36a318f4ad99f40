' Fills a Word template for an amendment to a direct-debit agreement, using an AdhesionPrelAuto.
' OnLoadingDocuments picks the template from the Facturation subfolder, and
' OnDocumentBeginWriteData hands the work to Write. Write fills in the tiers's identity, billing
' address and bank details, or cancels the edition when the tiers is not a breeder. No tables are
' used, so resetting written data only calls the base class.
Imports System.ArgumentNullException
Imports System.Globalization.CultureInfo
Imports GallaTor.Extensions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Office.Interop
Namespace Editions.Documents.Quarelia
    Friend NotInheritable Class Doc_AvenantPrelevementAuto
        Inherits LordarenWordDocument(Of AdhesionPrelAuto)

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Avenant � l'adh�sion au pr�l�vement automatique (CRA Elevage)"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ThrowIfNull(e, NameOf(e))
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR - Avenant Adh�sion pr�l�vement automatique.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            Write(e)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' The tiers is read through TiersActuel, and its billing address is printed instead of any
        ''' other address of the agreement.
        ''' </summary>
        Private Shared Sub Write(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))

            Dim adhesion As AdhesionPrelAuto = e.DataEntity
            Dim tiers As InterServices.Objets.Tiers = adhesion.Tiers.TiersActuel
            Dim adresse As GallaTor.Domain.Entities.IAdresse = tiers.AdresseFacturation
            Dim numeroTiers As String = tiers.FormattedNumeroTiers

            ' Only breeder tiers get the amendment. For any other type, Cancel is set and no field
            ' is written, while the caller still marks the event as handled.
            If tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
                Dim doc As WordDocument = e.Document
                doc.FormFieldSetValue("Cheptel", numeroTiers)
                doc.FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                doc.FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                doc.FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                doc.FormFieldSetValue("Cheptel2", numeroTiers)
                doc.FormFieldSetValue("RIB", adhesion.RibComplet)
                doc.FormFieldSetValue("NomBanque", adhesion.NomBanque)
            Else
                'Annulation de l'�dition car le tiers n'est pas un tiers principal 
                e.Cancel = True
            End If

        End Sub


        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub

    End Class
End Namespace
