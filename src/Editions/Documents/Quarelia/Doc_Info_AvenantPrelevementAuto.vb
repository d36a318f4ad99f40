' Emits the information notice for an amendment to an automatic-debit adhesion; it is keyed on an
' AdhesionPrelAuto but writes none of its data. OnLoadingDocuments names a fixed Facturation
' template. The begin handler checks e and marks it handled, and the reset handler only marks it
' handled, so every adhesion gets the template unchanged.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Domain.Entities
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Facturation.Objets
Imports Lordaren.Core.Editions

Namespace Editions.Documents.Quarelia

    ''' <summary>Notice d'information - Avenant � l'adh�sion au pr�l�vement automatique (CRA Elevage)</summary>
    Friend NotInheritable Class Doc_Info_AvenantPrelevementAuto
        Inherits LordarenWordDocument(Of AdhesionPrelAuto)

        ''' <summary>
        ''' Forwards the services and copy count to the base document; the class holds no state.
        ''' </summary>
        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return "Notice d'information - Avenant � l'adh�sion au pr�l�vement automatique (CRA Elevage)"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR - Avenant Adh�sion Pr�l�vement Automatique - Explications.doc")
        End Sub

        ''' <summary>
        ''' The AdhesionPrelAuto in e.DataEntity is not read here; only the null check and Handled
        ''' apply.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            ' *** Nothing really specific - no datas for this document right now.

            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of AdhesionPrelAuto, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub
    End Class

End Namespace
