' Defines two poultry ATM contribution-call print groups owned by EvteLor. Each constructor first
' hands the year to GrpBaseCotisation. It then creates document objects according to that year and
' adds them one by one through AddDocument, in a fixed order. The read-only overrides only return
' constants: model code, title, document type, offered years, re-edition and listing flags, and
' owning body. The two groups use the same call document class but pass it different model
' variants and fill different years.
Imports System.Runtime.Versioning
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.EvteLor
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.EvteLor

    <UnsupportedOSPlatform("windows")> <SupportedOSPlatform("windows6.1.7600")> Friend NotInheritable Class Grp_CotisationAtmVolaille
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' Year ranges decide the contents: nothing before 2010, the call alone from 2010 to 2014,
        ''' and four documents from 2015 on. The Annee value is compared directly with integers.
        ''' </summary>
        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            Select Case annee
                ' Empty case: a year such as 2009 adds no document.
                Case Is < 2010
                ' For 2010 to 2014 only the call is added, with model Aucun.
                Case 2010 , 2011 , 2012 , 2013 , 2014
                    ' The Using block disposes c right after AddDocument returns.
                    Using c As New Doc_AppelCotisationCotisationAtmVolaille(services , 1 , annee , NumeroModeleDocument.Aucun)
                        Me.AddDocument(c)
                    End Using
                ' Any year past 2014, e.g. 2015, gets the letter, the call, the attestation, then
                ' the call copy; both call documents use model Aucun.
                Case Else
                    Using c As New Doc_Lettre_AppelCotisationAtmVolaille(services , 1 , annee)
                        Me.AddDocument(c)
                    End Using
                    Using c As New Doc_AppelCotisationCotisationAtmVolaille(services , 1 , annee , NumeroModeleDocument.Aucun)
                        Me.AddDocument(c)
                    End Using
                    Using c As New Doc_Attestation_AtmVolaille(services , 1 , annee)
                        Me.AddDocument(c)
                    End Using
                    Using c As New Doc_AppelCotisationCotisationAtmVolailleCopie(services , 1 , annee , NumeroModeleDocument.Aucun)
                        Me.AddDocument(c)
                    End Using
            End Select
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 30103
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Volailles - Cotisation ATM"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' GetAnnees gets the single argument 2011, although the constructor also has
                ' branches for 2010 and earlier.
                Return Annee.GetAnnees(2011)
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
                Return Lordaren.Elevage.QuareliaGlobals.EvteLor
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Broiler ATM group for 2010 only. Its single document uses Document1, and any other
    ''' year leaves the group empty.
    ''' </summary>
    <UnsupportedOSPlatform("windows")> <SupportedOSPlatform("windows6.1.7600")> Friend NotInheritable Class Grp_CotisationAtmVolailleChair
        Inherits GrpBaseCotisation

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            If annee = 2010 Then
                ' Same call class as the main group, but with model Document1 instead of Aucun.
                Using c As New Doc_AppelCotisationCotisationAtmVolaille(services , 1 , annee , NumeroModeleDocument.Document1)
                    Me.AddDocument(c)
                End Using
            End If
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Differs from the main group's 30103; of the other properties, only Titre and
                ' Annees also differ.
                Return 30101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Volailles - Cotisation ATM Chair"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' Both bounds are 2010, the one year the constructor fills.
                Return Annee.GetAnnees(2010 , 2010)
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
                Return Lordaren.Elevage.QuareliaGlobals.EvteLor
            End Get
        End Property

    End Class
End Namespace
