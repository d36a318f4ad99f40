Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets

Namespace UIWorkers

    ''' <summary>
    ''' Which levies a mass search returns: those not yet edited for the edition's model, or those
    ''' already edited (for a reprint).
    ''' </summary>
    Public Enum ModeRechercheMasse
        NonEditees
        Editees
    End Enum

End Namespace

Namespace Editions

    ''' <summary>
    ''' An edition of annual levies whose elements come from a mass search.
    ''' </summary>
    Public Interface IEditionMasseCotisationElevage
        Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As UIWorkers.ModeRechercheMasse,
                               estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean)
    End Interface

End Namespace
