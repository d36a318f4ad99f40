' Defines seven sealed C.P.B letter models on ElevageBaseArchivePublipostage: membership letters
' and letters that accompany or replace the billing of DNA analyses. Each receives an Annee at
' construction and passes it to the base. LoadEntity turns an EditHistoElevage history entry into
' its linked Cheptel, and the remaining overrides return fixed values for model code, title,
' document type, years and organisme. All seven are typed CourrierInterne and use codes between
' 20201 and 20208, so CodeModele and Titre are what distinguish them. Six pass 2009 as both
' arguments of GetAnnees; CourrierListeTaureauxAdn alone calls the one-argument overload.
Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    Public NotInheritable Class CourrierNouvelleAdhesionCpb
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierNouvelleAdhesionCpb"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Delegates with a fixed Annee of 1950; direct calls get an Obsolete warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            ' The year is handed to the base as given; the class keeps no fields.
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            ' Guard first: without it a Nothing entry would pass the cast and fail later as a
            ' NullReferenceException on LinkedCheptel.
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Requires an EditHistoElevage; any other IEditHisto implementation throws
            ' InvalidCastException.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' First of the CPB membership letters; the resignature variants follow with 20203
                ' and 20204.
                Return 20201
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier pour nouvelle adhésion CPB"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' CourrierInterne, the type every class in this file returns.
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' 2009 as both arguments, like most models in this file.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Same shape as its siblings except for Annees, which is the only one here built from the
    ''' one-argument GetAnnees overload.
    ''' </summary>
    Public NotInheritable Class CourrierListeTaureauxAdn
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierListeTaureauxAdn"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same 1950 fallback and Obsolete warning as the other CPB letters.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Same mapping as the other CPB letters: null guard, cast to EditHistoElevage, then
            ' LinkedCheptel.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Highest code in this file's 20201 to 20208 range.
                Return 20208
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier Liste taureaux A.D.N à prélever"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' Single-argument overload, unlike the paired 2009, 2009 call in the other six
                ' classes here; what that overload returns for 2009 decides the collection this
                ' property yields.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class CourrierNonFactureAdnAvecReprelevementAnimaux
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierNonFactureAdnAvecReprelevementAnimaux"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Delegates with the fixed 1950 Annee; the attribute warns direct callers.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' An entry of any type other than EditHistoElevage throws InvalidCastException here.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Sits next to 20205 and 20206, the two letters that accompany the DNA analysis
                ' invoice, and is the one whose title says no invoice is raised because every
                ' animal must be resampled.
                Return 20207
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier non facturation Analyse A.D.N car tous les animaux à reprélever"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' Both arguments are 2009, as in the invoice letters it sits beside.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class CourrierResignatureAdhesionCpb
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierResignatureAdhesionCpb"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same fixed 1950 fallback as the rest of the file.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Same two failure paths as the other models: ArgumentNullException for Nothing,
            ' InvalidCastException for a non-EditHistoElevage entry.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Resignature letter; the variant issued after stopping C.L uses the next code,
                ' 20204.
                Return 20203
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier pour resignature adhésion CPB"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Identical to CourrierResignatureAdhesionCpb in every override but CodeModele and Titre.
    ''' </summary>
    Public NotInheritable Class CourrierResignatureAdhesionCpbArretCL
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierResignatureAdhesionCpbArretCL"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Chains with the fixed Annee of 1950, carrying the Obsolete warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Returns the linked Cheptel of the EditHistoElevage entry without checking it.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' One above the plain resignature letter's 20203.
                Return 20204
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier pour adhésion CPB suite arrêt C.L"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class CourrierFactureAdnAnimauxOk
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierFactureAdnAnimauxOk"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same 1950 fallback and Obsolete warning as the other CPB letters.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Cast and null guard as in every class of this file.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Paired with 20205, whose title adds animals to be resampled; this title carries
                ' no such mention.
                Return 20206
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier d'accompagnement - Facture Analyse A.D.N"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' CourrierInterne like every class in this file, so the document type gives no way
                ' to separate the DNA letters.
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class CourrierFactureAdnAvecReprelevementAnimaux
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierFactureAdnAvecReprelevementAnimaux"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Delegates with the fixed Annee of 1950, as all seven classes here do.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' A non-EditHistoElevage entry throws InvalidCastException; Nothing has already failed
            ' with ArgumentNullException.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Lowest of the three DNA analysis letters, which run from 20205 to 20207.
                Return 20205
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "C.P.B - Courrier d'accompagnement - Facture Analyse A.D.N avec animaux à reprélever"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.CourrierInterne
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' 2009 as both arguments, shared with all but CourrierListeTaureauxAdn in this
                ' file.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                ' Same Quarelia service constant that every model in this file returns.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
