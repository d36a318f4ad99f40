' Defines three sealed ovin/caprin order-form models that plug into ElevageBaseArchivePublipostage
' by overriding the same set of members. Each one passes the Annee it is built with straight to
' the base. Its LoadEntity turns each IEditHisto it is handed into the linked Cheptel, which is
' the entity every model here works on. The three classes share TypeDocEdit.BonCommandeOC, the
' same organisme constant and the same GetAnnees arguments, so CodeModele and Titre are the only
' values that tell them apart.
Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    ''' <summary>
    ''' Sealed, so these overrides are final; the generic argument fixes Cheptel as the type
    ''' LoadEntity must return.
    ''' </summary>
    Public NotInheritable Class OvinCaprinBonCommandeBS
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="OvinCaprinBonCommandeBS"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Chains to the Annee constructor with a fixed Annee built from 1950, so the base
            ' never receives Nothing even here; the Obsolete attribute makes any direct call show
            ' a warning.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            ' The year is passed on unchanged; the class declares no fields, so all instance state
            ' lives in the base.
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            ' Checking first gives callers an ArgumentNullException naming edit; without it, CType
            ' would let Nothing through and the failure would surface as a NullReferenceException
            ' when LinkedCheptel is read.
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' The cast requires the history entry to be an EditHistoElevage, and any other
            ' IEditHisto implementation throws InvalidCastException here; LinkedCheptel is
            ' returned as is, with no further check.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Identifies this model among the order forms: the GT form uses 21003 and the I2
                ' form 21201, all under the same TypeDocument.
                Return 21005
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ovins/Caprins - Bon de commande (BS)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.BonCommandeOC
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As GallaTor.Objets.References.AnneeCollection
            Get
                ' Passes 2009 as both arguments; GetAnnees is called again on every read of the
                ' property.
                Return GallaTor.Objets.References.Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                ' Reads the shared Quarelia service constant, so changing that global changes the
                ' organisme of every model in these files at once.
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

    Public NotInheritable Class OvinCaprinBonCommandeGT
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="OvinCaprinBonCommandeGT"/>.
        ''' </summary>
        ''' <remarks>Cette surcharge de Sub New() ne doit pas être utilisée directement.</remarks>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Sub New()
            ' Same fixed 1950 fallback as the BS form, with the same Obsolete warning for direct
            ' callers.
            Me.New(New GallaTor.Objets.References.Annee(1950))
        End Sub

        Sub New(ByVal annee As GallaTor.Objets.References.Annee)
            MyBase.New(annee)
        End Sub

        Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Objets.Arsoe.Cheptel
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            ' Same cast as the BS form: an entry that is not an EditHistoElevage throws
            ' InvalidCastException.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' 21003, distinct from the BS form's 21005 and the I2 form's 21201; this value and
                ' Titre are the only members that differ from OvinCaprinBonCommandeBS.
                Return 21003
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ovins/Caprins - Bon de commande (GT)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.BonCommandeOC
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

    Public NotInheritable Class OvinCaprinBonCommandeI2
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="OvinCaprinBonCommandeI2"/>.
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
            If edit Is Nothing Then Throw New ArgumentNullException(NameOf(edit))
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' 21201 stands apart from the 2100x codes of the other two order forms, yet shares
                ' their TypeDocument, years and organisme.
                Return 21201
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ovins/Caprins - Bon de commande (2ème repere)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return TypeDocEdit.BonCommandeOC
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

End Namespace
