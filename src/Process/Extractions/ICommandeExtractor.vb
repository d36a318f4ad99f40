Imports GallaTor.Data
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets

Namespace Process.Extractions

    Public Enum TypePeriodeFacturation
        Aucune
    End Enum

    ''' <summary>
    ''' Finds the elements to bill for a service, lets them be ticked, and makes one order per
    ''' ticked element.
    ''' </summary>
    Public Interface ICommandeExtractor
        ReadOnly Property Data As Object
        ReadOnly Property NombreSelectionne As Integer
        ReadOnly Property NombreTotal As Integer
        Function FieldsInfo(an As Annee, periode As String) As DataFieldInfoCollection
        ReadOnly Property UseCategorieCheptelPanel As Boolean
        ReadOnly Property ShowErrorsPanel As Boolean
        ReadOnly Property PeriodeFacturation As TypePeriodeFacturation
        ReadOnly Property Organisme As Lordaren.InterServices.Objets.Organisme
        ReadOnly Property Prestation As Prestation
        ReadOnly Property Annees As AnneeCollection
        Sub SelectAll()
        Sub SelectNone()
        Sub Rechercher(an As Annee, mois As String, departement As Departement, nbMax As Integer, adhHcp As Boolean, adhCpl As Boolean, adhCpv As Boolean, adhCplv As Boolean)
        Sub ClearData()
        Sub GenerateCommandes(an As Annee, mois As String)
    End Interface

    ''' <summary>
    ''' Base of the extractors of one service of an organisation, both loaded at creation (Nothing
    ''' when missing from the database).
    ''' </summary>
    Public MustInherit Class BaseExtractPrestation

        ''' <summary>
        ''' The progress of the searches, for the screen that shows it.
        ''' </summary>
        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs)

        Protected Sub New(codeOrganisme As String, codePrestation As String)
            InternalOrganisme = Lordaren.InterServices.Objets.Organisme.GetOrganisme(codeOrganisme)
            InternalPrestation = Prestation.Load(codeOrganisme, codePrestation)
        End Sub

        Protected ReadOnly Property InternalOrganisme As Lordaren.InterServices.Objets.Organisme
        Protected ReadOnly Property InternalPrestation As Prestation

        Protected Sub HandleBaseFormEvents(sender As Object, e As DataProcessingEventArgs)
            RaiseEvent DataProcessing(sender, e)
        End Sub

    End Class

End Namespace
