' Builds the Quarelia breeding service's annual sheep/goat contribution-call group. The
' constructor holds one fixed document list for each year from 2009 to 2012 and adds those
' documents to the base group in that order; any other year leaves the group empty. Several
' documents are created twice, with Document1 then Document2, while others get no model argument
' at all. The properties return constants to GrpBaseCotisation, and Annees covers the same
' 2009–2012 span the constructor handles.
Imports System.Runtime.Versioning
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    <UnsupportedOSPlatform("windows")> <SupportedOSPlatform("windows6.1.7600")> Friend NotInheritable Class Grp_CotisationOvineCaprine
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' Tests the year by exact equality, so at most one branch runs; the base constructor
        ''' receives the year before any document is added.
        ''' </summary>
        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' For 2009 the letter and the recap are each added twice, once per model. The call
            ' follows in Document1.
            If annee = 2009 Then
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Recap_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Recap_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
            ElseIf annee = 2010 Then
                ' 2010 has ten documents. The letter, the electronic-identification notice and the
                ' order form each come in Document1 then Document2, followed by the call and three
                ' direct-debit documents.
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_InfoIdentElectronique_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_InfoIdentElectronique_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_BonCommandeOC_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_BonCommandeOC_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                ' Unlike 2009, the call gets no model argument from 2010 on.
                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using
                ' These three direct-debit documents take no year; only services and 1 are passed.
                Using c As New Doc_Cotis_ModalitePrelevementAuto(services , 1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_AdhesionPrelevementAuto(services , 1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_DemandeAutorisationPrelevementAuto(services , 1)
                    Me.AddDocument(c)
                End Using
            ElseIf annee = 2011 Then
                ' 2011 has four documents: the letter, now with no model argument, the
                ' identification notice in both models, and the call.
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using
                ' The identification notice keeps both models in 2011 even though the letter drops
                ' to one.
                Using c As New Doc_Cotis_InfoIdentElectronique_Quarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Cotis_InfoIdentElectronique_Quarelia(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using

                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using
            ElseIf annee = 2012 Then
                ' 2012 keeps only the letter and the call, both without a model argument.
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using

                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using
            End If
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Same value as Grp_CotisationOvineCaprine_Rappel; among the fixed properties,
                ' only Titre differs between the two.
                Return 21103
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ovins/Caprins - Appel Cotisation Annuelle"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' Same span as the years that have a branch in the constructor.
                Return Annee.GetAnnees(2009 , 2012)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                ' Re-edition is allowed and the group is listed, as for the other
                ' contribution-call groups here.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                ' Breeding-service owner, not EvteLor as in the poultry groups.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
