Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    ''' <summary>
    ''' This class is titled and numbered as a C.P.B letter. Its code, 20202, fills the gap in the
    ''' 20201 to 20208 run used in CourriersCpb.vb.
    ''' </summary>
    Public NotInheritable Class ListeTaureauxAdn
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="ListeTaureauxAdn"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            ' Same precondition as every template here: Nothing throws before the cast to
            ' EditHistoElevage.
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20202
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Liste des taureaux à analyser en ADN"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' The bounds run from 2009 to 2013, the only template here spanning two different
                ' years. The related CourrierListeTaureauxAdn passes 2009 alone.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
