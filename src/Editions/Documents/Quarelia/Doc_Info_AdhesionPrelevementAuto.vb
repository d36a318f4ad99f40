' Emits the information notice on joining automatic debit for a Tiers, using a fixed Facturation
' template with no fields filled. OnLoadingDocuments names the template, and the begin and reset
' handlers only mark the event handled. As a result, every tiers gets the template content as it
' stands.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Editions
Imports Lordaren.InterServices.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>Notice d'information - Adh�sion au pr�l�vement automatique (CRA Elevage)</summary>
    Friend NotInheritable Class Doc_Info_AdhesionPrelevementAuto
        Inherits LordarenWordDocument(Of Tiers)
        Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub
        Public Overrides ReadOnly Property Description() As String
            Get
                Return "Notice d'information - Adh�sion au pr�l�vement automatique (CRA Elevage)"
            End Get
        End Property

        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            e.ModeleFileName = System.IO.Path.Combine(Me.ModeleDirectory.FullName, "Facturation", "DALROLOR - Adh�sion Pr�l�vement Automatique - Explications.doc")
        End Sub

        ''' <summary>
        ''' The null check comes after the base call, so the base handler is the first to receive e;
        ''' e.DataEntity is never read.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            ' *** Nothing really specific - no datas for this document right now.

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Nothing is written, so there is nothing to reset beyond the base handler.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Tiers, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub
    End Class

End Namespace
