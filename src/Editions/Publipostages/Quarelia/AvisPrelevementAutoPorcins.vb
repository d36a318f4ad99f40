Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.Facturation.Objets
Imports GallaTor.Objets
Imports GallaTor.Objets.References

Namespace Editions.Publipostages.Quarelia

#Region " AVIS de PRELEVTMENT AUTOMATIQUE - PORCINS "
''' <summary>
''' Représente l'�dition de publipostage des Avis de Prélèvemeent Automatique Porcins en Quarelia
''' </summary>
Public NotInheritable Class AvisPrelevementAutoPorcins
    Inherits BaseAvisPrelevementAuto

#Region "Constructeurs"
    ''' <summary>
    ''' Construit une instance de <see cref="AvisPrelevementAutoPorcins"/> avec les valeurs par défaut.
    ''' </summary>
    <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
    Public Sub New()
        ' The Obsolete attribute makes direct calls raise a build warning. This overload passes no
        ' service provider and a fixed year of 1950.
        Me.New(Nothing, New Annee(1950))
    End Sub

    ''' <summary>
    ''' Construit une instance de <see cref="AvisPrelevementAutoPorcins"/>.
    ''' </summary>
    ''' <param name="services">
    ''' Le <see cref="System.IServiceProvider"/> utilis� pour acc�der aux ressources suivantes
    ''' <list type="bullet">
    ''' <item><see cref="Facturation.Services.DonneesReference"/></item>
    ''' <item><see cref="GallaTor.Services.IFileSystemManagerService"/></item>
    ''' <item><see cref="GallaTor.Services.IEditQueueService"/></item>
    ''' </list>
    ''' </param>
    Public Sub New(services As IServiceProvider, annee As Annee)
        ' The edition has exactly one document group, built from the same services and year as the
        ' edition.
        MyBase.New(New Grp_AvisPrelevementAuto_Porcins(services, annee))
    End Sub

#End Region

#Region "Overrides"

    Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
        ArgumentNullException.ThrowIfNull(entity)

        ' Only invoices of category IPGPO qualify. This test only narrows: the base checks on
        ' type, year and notice date still run afterwards.
        If entity.Prestation.CodeCategorie <> "IPGPO" Then
            Return False
        End If

        Return MyBase.CheckElementValidity(entity)
    End Function

#End Region

End Class
#End Region

End Namespace
