' Declares one ovin/caprin letter model on ElevageBaseArchivePublipostage. It hands the Annee it
' is built with to the base and maps each history entry to its linked Cheptel through LoadEntity.
' Its other overrides return fixed values for the model code, title, document type, years and
' organisme.
Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage.Editions.Publipostages.Quarelia

    ''' <summary>
    ''' Ovin/caprin information letter on movement notification. Its code 21901 belongs to the
    ''' 21xxx ovin/caprin series.
    ''' </summary>
    Public NotInheritable Class CourrierInformationNotifMvtOCQuarelia
        Inherits ElevageBaseArchivePublipostage(Of Objets.Arsoe.Cheptel)

        ''' <summary>
        ''' Crée un nouveau <see cref="CourrierInformationNotifMvtOCQuarelia"/>.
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
            ' Only EditHistoElevage entries are accepted: Nothing fails one line earlier with
            ' ArgumentNullException, and any other IEditHisto type throws InvalidCastException
            ' here.
            Return CType(edit, EditHistoElevage).LinkedCheptel
        End Function

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 21901
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                ' The year 2009 is written into the title text itself, matching the 2009 given to
                ' GetAnnees below, so a change of year means editing both places.
                Return "Ovins/Caprins - Courrier d'information Notification de mouvements 2009"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Unlike the ovin/caprin order forms, which use BonCommandeOC, this letter is
                ' filed as CourrierInterne.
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

End Namespace
