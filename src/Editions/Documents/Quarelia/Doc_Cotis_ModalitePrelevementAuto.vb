' Decides, for one Cotisation, whether the automatic direct-debit payment notice is produced, and
' if so fills in its payment deadline. OnLoadingDocuments points the loader at one fixed Word
' template under the Cotisation folder. OnDocumentBeginWriteData then calls Write, which runs its
' filters in a set order: tiers type and invoice type, then a species threshold, then existing
' active adhesions. Write sets e.Cancel at the first filter that rejects the record. Handled is
' set after Write returns, whether or not it cancelled, and the reset handler only marks itself
' handled.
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

    ''' <summary>Modalit�s de paiement - Pr�l�vement automatique</summary>
    Friend NotInheritable Class Doc_Cotis_ModalitePrelevementAuto
        Inherits LordarenWordDocument(Of Cotisation)
        ''' <summary>
        ''' Passes the service provider and copy count straight to the base document; this class
        ''' keeps no state of its own.
        ''' </summary>
        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return "Modalit�s de paiement - Pr�l�vement automatique"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            ' Le document mod�le � utiliser
            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Cotisation", "2010", "COTIS_DALROLOR_Modalit�s Pr�l�vement Auto - Cotisation 2010.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            Write(e)

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Shared because it needs only the event arguments. Every rejection sets e.Cancel and
        ''' returns before any form field is touched, so a cancelled notice has nothing written.
        ''' </summary>
        Private Shared Sub Write(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            Dim cotisation As Cotisation = e.DataEntity
            Dim facture As Facture = cotisation.Facture

            ' Only breeders get this notice, and invoices of type "P" are skipped whatever
            ' the species.
            If facture.Tiers.NumeroTiers.TypeTiers <> TypeTiersEnum.Eleveur OrElse cotisation.TypeFacture = "P" Then
                e.Cancel = True
                Return
            End If

            ' Species codes other than "BO" and "OC" fall to Case Else and are always cancelled,
            ' so a new species needs its own Case here.
            Select Case cotisation.TypeCotisation.CodeEspece
                Case "BO"
                    ' Pour les bovins, le document concerne seulement les �leveurs ayant 100�- de cotis. bovine TTC
                    If facture.Net.Ttc < 100 Then
                        e.Cancel = True
                        Return
                    End If
                Case "OC"
                    ' Pour les ovins-caprins, Le document concerne seulement les �leveurs ayant 100 mtc de cotis. ovine TTC
                    If cotisation.TotalReproducteurs <= 100 Then
                        e.Cancel = True
                        Return
                    End If
                Case Else
                    e.Cancel = True
                    Return
            End Select

            ' On ajoute le document, seulement si l'�leveur ne prend pas d�sormais le pr�l�vement auto
            Dim adhesions As AdhesionPrelAutoCollection = AdhesionPrelAutoCollection.Load(cotisation.Tiers)
            ' A Nothing or empty collection means there is no existing adhesion, so the notice
            ' goes ahead.
            If adhesions IsNot Nothing AndAlso adhesions.Count > 0 Then
                For Each adhesion As AdhesionPrelAuto In adhesions
                    ' Only an adhesion that is both active and for the same organisme as the
                    ' cotisation blocks the notice. An inactive adhesion, or one for another
                    ' organisme, is skipped and the loop goes on.
                    If adhesion.EstActif And adhesion.CodeOrganisme = cotisation.CodeOrganisme Then
                        e.Cancel = True
                        Return
                    End If
                Next
            End If

            Dim doc As WordDocument = e.Document
            ' The same deadline, in the current culture's short date format, goes into both the
            ' DtLimite1 and DtLimite2 fields of the template.
            doc.FormFieldSetValue("DtLimite1", facture.DateLimitePaiement.ToShortDateString)
            doc.FormFieldSetValue("DtLimite2", facture.DateLimitePaiement.ToShortDateString)
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub

    End Class

End Namespace
