' Declares an archived herd mail-merge model for pig marking-code assignment letters. Each
' override returns a fixed value: model code, title, document type, offered years and organisation
' code. LoadEntity rebuilds the herd from the edition history by casting the entry and returning
' its linked Cheptel. Nothing is computed beyond that cast, so the model's behaviour comes from
' the shared base class working with these values.
Option Explicit On
Option Strict On
Option Infer Off


Imports Lordaren.Facturation
Imports Lordaren.Elevage.Editions
Imports Lordaren.Elevage.Objets.Belterex
Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    ''' <summary>
    ''' Publipostage concernant l'édition type "Publipostage le cheptel attribution d'un indicatif de Marquage".
    ''' </summary>
    Public NotInheritable Class PorcinAttributionMarquageQuarelia : Inherits ElevageBaseArchivePublipostage(Of Cheptel)

#Region " Constructeur "

        ''' <summary>
        ''' Constructeur : ajout d'une lettre ou fiche type modèle du "Publipostage le cheptel attribution d'un indicatif de Marquage" à une nouvelle édition.
        ''' </summary>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Public Sub New()
            ' Delegates with year 1950, which is outside the 2009 range that Annees offers.
            Me.New(New Annee(1950))
        End Sub

        Public Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

#End Region


#Region " Overrides "

        Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Cheptel
            ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
            ' Any history entry that is not an EditHistoElevage makes DirectCast throw
            ' InvalidCastException. A null entry is rejected by the check above before the cast.
            Return DirectCast(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 22901
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Porcs - Attribution Indicatif Marquage Porcin"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                ' The document type value returned here has its own name, which differs from the
                ' class name.
                Return TypeDocEdit.PorcinAttributionMarquageAL
            End Get
        End Property

        Public Overrides ReadOnly Property Annees As AnneeCollection
            Get
                ' The lower and upper bounds are both 2009.
                Return Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

#End Region

    End Class

End Namespace
