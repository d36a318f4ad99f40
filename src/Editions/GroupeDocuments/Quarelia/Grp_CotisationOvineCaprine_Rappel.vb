' Builds the reminder version of the Quarelia sheep/goat contribution call. The constructor adds
' the reminder letter before the call for each year it handles, passing explicit models only in
' 2009. The properties hand constant metadata to GrpBaseCotisation.
Imports System.Runtime.Versioning
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    <UnsupportedOSPlatform("windows")> <SupportedOSPlatform("windows6.1.7600")> Friend NotInheritable Class Grp_CotisationOvineCaprine_Rappel
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' Produces three documents in 2009 and two per year from 2010 to 2012.
        ''' </summary>
        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' For 2009 the reminder letter is added in both models, followed by the call in
            ' Document1. Years outside 2009–2012 get no documents.
            If annee = 2009 Then
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia_Rappel(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia_Rappel(services , 1 , annee , NumeroModeleDocument.Document2)
                    Me.AddDocument(c)
                End Using
                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
            ElseIf annee = 2010 Or annee = 2011 Or annee = 2012 Then
                ' 2010, 2011 and 2012 share one list: the reminder letter, then the call, neither
                ' with a model argument. Or here evaluates all three comparisons.
                Using c As New Doc_Lettre_Cotis_OvineCaprine_Quarelia_Rappel(services , 1 , annee)
                    Me.AddDocument(c)
                End Using

                Using c As New Doc_AppelCotisationQuarelia(services , 1 , annee)
                    Me.AddDocument(c)
                End Using
            End If
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Shared with Grp_CotisationOvineCaprine; of the fixed properties, only Titre
                ' tells the two groups apart.
                Return 21103
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ovins/Caprins - Appel Cotisation Annuelle - Rappel"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Still typed as a contribution call, the same TypeDocEdit as the non-reminder
                ' group.
                Return Editions.TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' Covers exactly the years that have a branch in the constructor.
                Return Annee.GetAnnees(2009 , 2012)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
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
                ' Same owning body as the annual call group.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
