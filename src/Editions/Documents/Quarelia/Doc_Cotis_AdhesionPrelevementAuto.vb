' Fills an automatic-debit enrolment form for the invoice of a cotisation. The form goes only to
' breeders who may need it. Write checks the tiers type, invoice type, species thresholds and
' existing agreements. If any check rules the form out, it cancels the document. If all checks
' pass, it writes the herd number and the invoice address, then leaves through Exit Sub.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Facturation.Objets
Imports System.IO

Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_Cotis_AdhesionPrelevementAuto
        Inherits Core.Editions.LordarenWordDocument(Of Cotisation)

#Region " Constructeur "

        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

#End Region

#Region " Proprietes "

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Formulaire d'adh�sion au pr�l�vement automatique (CRA Elevage)"
            End Get
        End Property

#End Region

#Region " OnLoadingDocuments "

        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e)
            e.ModeleFileName = Path.Combine(Me.ModeleDirectory.FullName,
                                            "Facturation",
                                            "DALROLOR - Adh�sion pr�l�vement automatique.doc")
        End Sub

#End Region

#Region " OnDocumentBeginWriteData / OnDocumentResetWrittenData "

        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            Write(e)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Conditions, checked in order: the tiers is a breeder, and the invoice type is not "P".
        ''' For species "BO", the tax-included total must be at least 100. For species "OC", there
        ''' must be more than 100 breeding animals. Finally, no active agreement may share the
        ''' invoice's CodeOrganisme. For example, a "BO" invoice of 99.50 is cancelled, while one of
        ''' 100 goes on to the agreement check.
        ''' </summary>
        Private Shared Sub Write(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            Dim cotisation = e.DataEntity
            Dim facture = cotisation.Facture
            Dim tiers = facture.Tiers
            ' Name and address come from the invoice through IAdresse, not from the tiers.
            Dim adresse = CType(facture, GallaTor.Domain.Entities.IAdresse)
            Dim ident = tiers.FormattedNumeroTiers
            If tiers.NumeroTiers.TypeTiers = Core.Entities.TypeTiersEnum.Eleveur Then
                If facture.TypeFacture <> "P" Then
                    If cotisation.TypeCotisation.CodeEspece <> "BO" OrElse facture.Net.Ttc >= 100 Then
                        If cotisation.TypeCotisation.CodeEspece <> "OC" OrElse cotisation.TotalReproducteurs > 100 Then
                            ' A null or empty agreement collection counts as no agreement, so the
                            ' form is printed.
                            Dim adhesions = AdhesionPrelAutoCollection.Load(tiers)
                            If adhesions IsNot Nothing AndAlso adhesions.Count > 0 Then
                                For Each adhesion In adhesions
                                    ' Si l'adh�sion est en cours et concerne le m�me compte que la facture : on arr�te l�
                                    ' Sinon, on va imprimer un bon de pr�l�vement
                                    If adhesion.EstActif And adhesion.CodeOrganisme = facture.CodeOrganisme Then
                                        ' One active agreement for the same organisation is enough
                                        ' to skip the form.
                                        GoTo SortieDuDoc
                                    End If
                                Next
                            End If
                            With e.Document
                                .FormFieldSetValue("Cheptel", ident)
                                .FormFieldSetValue("NomEleveur", adresse.Destinataire1)
                                .FormFieldSetValue("Adresse", adresse.AdresseSeuleFormatted.ToPrintString)
                                .FormFieldSetValue("CPVille", adresse.CodePostalCommune)
                                ' The herd number is written twice, once in each of the form's two
                                ' places.
                                .FormFieldSetValue("Cheptel2", ident)
                            End With
                            ' Leaving here keeps the filled form; only the paths that fail a check
                            ' reach the cancellation label.
                            Exit Sub
                        End If
                    End If
                End If
            End If
' This label is reached both by the GoTo and by falling through any failed condition above.
SortieDuDoc:
            e.Cancel = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ' Reset clears nothing; it only marks the data as handled.
            e.Handled = True
        End Sub

#End Region

    End Class

End Namespace
