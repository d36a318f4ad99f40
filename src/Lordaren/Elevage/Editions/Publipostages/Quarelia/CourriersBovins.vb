' Defines five sealed bovine letter and form models on ElevageBaseArchivePublipostage, all working
' on a Cheptel taken from an EditHistoElevage history entry. Each is built with an Annee passed
' straight to the base, and each overrides the same five read-only properties with fixed values.
' The prefilled order form is typed TypeDocEdit.Bovins with code 20001, while the contract,
' cessation, new-holder and PFO membership letters are typed CourrierInterne with codes 20901 to
' 20904. None declares fields, so instances differ only through those constants and the year given
' at construction.
Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    ''' <summary>
    ''' The only model in this file whose TypeDocument is Bovins; the other four classes here use
    ''' CourrierInterne.
    ''' </summary>
    Public NotInheritable Class BovinsBonCommandePretabule
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="BovinsBonCommandePretabule"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Hands the base a fixed Annee of 1950 so a parameterless construction still supplies
            ' a non-Nothing year; marked Obsolete so direct use raises a warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            ' The Annee goes to the base untouched; nothing in this class validates or stores it.
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            ' Fails fast with an ArgumentNullException naming edit instead of a
            ' NullReferenceException when LinkedCheptel is read.
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Assumes the history entry is an EditHistoElevage: any other IEditHisto throws
            ' InvalidCastException, and the linked Cheptel is returned without further checks.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' 20001 stands apart from the 2090x codes of the four CourrierInterne letters in
                ' this file.
                Return 20001
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Bovins - Bon de commande prétabulé"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Bovins places this form under a different document type from the rest of the
                ' file, so code that groups by TypeDocument sees it separately.
                Return TypeDocEdit.Bovins
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' Passes 2009 as both arguments, like every model in this file; the collection is
                ' requested again on each read.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class ContratDetenteurElevageBovin
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="ContratDetenteurElevageBovin"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same 1950 fallback and Obsolete warning as the prefilled order form.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Same cast as the other models: only EditHistoElevage entries get through, Nothing
            ' having been rejected just above.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' 20903 is the third of the 2090x run: the cessation letter holds 20901, the
                ' new-holder letter 20902 and the PFO membership letter 20904.
                Return 20903
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Bovins - Contrat détenteur (2 exemplaires)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Internal-letter type shared with the next three classes, so TypeDocument alone
                ' does not separate them; CodeModele does.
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

    Public NotInheritable Class CourrierConfirmationCessationBovine
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierConfirmationCessationBovine"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Delegates with the same fixed Annee of 1950; direct calls get an Obsolete warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' A non-EditHistoElevage entry throws InvalidCastException here, after Nothing has
            ' already been turned into an ArgumentNullException.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Lowest code of the 2090x run in this file.
                Return 20901
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Bovins - Demande de confirmation de cessation d'activité bovine"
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

    Public NotInheritable Class CourrierNouveauDetenteurBovin
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierNouveauDetenteurBovin"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same fixed 1950 fallback as the other models; the attribute warns anyone calling it
            ' directly.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Identical mapping to the other bovine models: the linked Cheptel of the
            ' EditHistoElevage entry, unchecked.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Sits between the cessation letter (20901) and the contract (20903).
                Return 20902
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Bovin - Courrier d'information - Nouveau détenteur"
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

    Public NotInheritable Class LogicielDetenteurEnvoiConventionQuarelia
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="LogicielDetenteurEnvoiConventionQuarelia"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Chains with the fixed 1950 Annee, like every model in this file.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Nothing and non-EditHistoElevage entries fail here exactly as in the other models of
            ' this file.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Highest code of the 2090x run here, after the contract's 20903.
                Return 20904
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Bovins - Courrier d'adhésion notification PFO"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' CourrierInterne, like the three letters before it; only the order form above
                ' differs.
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
                ' Same service constant as every model here, so all five classes share one
                ' organisme.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
