' Defines two sealed herd letter models, one returning registration and one returning modification
' of a herd, both typed TypeDocEdit.Secretariat. Each passes the Annee it receives to the base,
' resolves the Cheptel from an EditHistoElevage history entry in LoadEntity, and reports its own
' model code and title. Their codes, 29001 and 29002, are consecutive and differ from the 20xxx
' and 21xxx values used in the other files.
Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    Public NotInheritable Class CourrierRetourEnregistrementCheptelQuarelia
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierRetourEnregistrementCheptelQuarelia"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Does nothing but chain to the Annee constructor with a fixed Annee of 1950; the
            ' Obsolete attribute flags direct callers with a warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Nothing is stopped by the check above with ArgumentNullException; an entry that is
            ' not an EditHistoElevage throws InvalidCastException from this cast.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Paired with 29002 on the modification letter; since both return Secretariat, the
                ' code is what separates them by number.
                Return 29001
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Cheptel - Courrier retour d'enregistrement"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Changing this type moves the letter out of the secretariat group shared with
                ' CourrierRetourModificationCheptelQuarelia.
                Return TypeDocEdit.Secretariat
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' 2009 is given as both arguments, exactly as in its sibling class.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class CourrierRetourModificationCheptelQuarelia
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierRetourModificationCheptelQuarelia"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            ' The year is forwarded unchanged; this class holds no fields of its own.
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Same cast and null guard as the registration letter, with the same two exceptions on
            ' bad input.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' One above the registration letter's 29001; apart from Titre, this is the only
                ' member that differs from CourrierRetourEnregistrementCheptelQuarelia.
                Return 29002
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Cheptel - Courrier retour modification cheptel"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Shared with the registration letter, so both letters land under the Secretariat
                ' type.
                Return TypeDocEdit.Secretariat
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                ' Same shared Quarelia service constant that every model in these files returns.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
