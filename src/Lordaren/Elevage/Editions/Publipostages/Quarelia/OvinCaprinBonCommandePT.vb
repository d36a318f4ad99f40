' Declares an archived herd mail-merge model for sheep and goats. The overrides supply only fixed
' identity data: model code, title, document type, the years offered and the organisation code.
' LoadEntity rebuilds the herd from an edition-history entry, so an archived edition can be
' reproduced from its stored link.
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


    Public NotInheritable Class OvinCaprinBonCommandePT : Inherits ElevageBaseArchivePublipostage(Of Cheptel)

#Region " Constructeurs "

        ''' <summary>
        ''' The parameterless form passes year 1950, which lies outside the 2009 bounds given by
        ''' Annees.
        ''' </summary>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Public Sub New()
            Me.New(New Annee(1950))
        End Sub

        Public Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

#End Region


#Region " Overrides "

        Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Cheptel
            ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
            ' DirectCast throws InvalidCastException if the history entry is not an
            ' EditHistoElevage, and the herd returned is the one linked to that entry.
            Return DirectCast(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 21002
            End Get
        End Property
        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Ovins/Caprins - Bon de commande (PT)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return TypeDocEdit.OvinCaprinBonCommandePT
            End Get
        End Property

        Public Overrides ReadOnly Property Annees As AnneeCollection
            Get
                ' Both bounds are 2009, so no other year is offered for this model.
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
