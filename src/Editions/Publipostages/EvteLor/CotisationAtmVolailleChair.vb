' Declares the EvteLor mailing of Cotisation entities titled "Volailles - Cotisation ATM Chair",
' with the same structure as CotisationAtmVolaille. It differs in its model code, its document
' groups and its year list. The mass search loads cotisations for this model code through
' CotisationCollection.LoadForEdition and gives them to the base class. Reprints reach the
' cotisation attached to the invoice of an edit history entry. The edition mode decides whether
' the first-edition or the Rappel group is printed, and reply and reminder calls are delegated to
' base helpers.
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Imports Lordaren.Facturation.Editions.GroupeDocuments.EvteLor
Imports Lordaren.Facturation.Objets

Namespace Editions.Publipostages.EvteLor

	<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
	<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
	Public NotInheritable Class CotisationAtmVolailleChair
		Inherits ElevageFacturationBasePublipostage(Of Cotisation)
		Implements IEditionMasseCotisationElevage, ISuiviReponse, IEditionRelance

#Region "Constructeur"

		''' <summary>
		''' Cette surcharge de Sub New() ne doit pas être utilisée directement.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			' Chains to the main constructor with no service provider and a fixed Annee(1950). The
			' Obsolete attribute makes any direct call a compiler warning.
			Me.New(Nothing, New GallaTor.Objets.References.Annee(1950))
		End Sub

		Public Sub New(ByVal services As IServiceProvider, ByVal annee As Annee)
			' The provider and year are kept by the base class and read back as Services and Annee
			' when document groups are built.
			MyBase.New(services, annee)
		End Sub

#End Region ' Constructeurs

#Region "Proprietes"

		Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property HasReedition() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CodeModele() As Integer
			Get
				' Fixed model code, sent to LoadForEdition by RechercheEditMasse. It therefore
				' selects which cotisations count as still to edit for this mailing.
				Return 30101
			End Get
		End Property

		Public Overrides ReadOnly Property ShowInList() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property Titre() As String
			Get
				Return "Volailles - Cotisation ATM Chair"
			End Get
		End Property

		Protected Overrides ReadOnly Property AllowChooseDocuments() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Lordaren.Facturation.Objets.Cotisation
			ArgumentNullException.ThrowIfNull(edit, "edit")
			' Any IEditHisto that is not an EditHistoFact makes CType throw InvalidCastException.
			' The entity returned is the linked invoice's ComplementCotisation.
			Return CType(edit, Lordaren.Facturation.Editions.EditHistoFact).LinkedFacture.ComplementCotisation
		End Function

		Protected Overrides Sub OnLoadingGroupeDocuments(ByVal e As GallaTor.Objets.Editions.LoadingGroupeDocumentsEventArgs(Of Lordaren.Facturation.Objets.Cotisation))

			MyBase.OnLoadingGroupeDocuments(e)
			ArgumentNullException.ThrowIfNull(e, "e")

			' Edit and Preview add Grp_CotisationAtmVolailleChair, and the two second-edition
			' modes add its Rappel counterpart. Every other mode clears Groupes, including any
			' group the base call added.
			If e.Mode = ModeEditionDocument.Edit Or e.Mode = ModeEditionDocument.Preview Then
				e.Groupes.Add(New Grp_CotisationAtmVolailleChair(MyBase.Services, MyBase.Annee))
			ElseIf e.Mode = ModeEditionDocument.Edit_2eEdition Or e.Mode = ModeEditionDocument.Preview_2eEdition Then
				e.Groupes.Add(New Grp_CotisationAtmVolailleChair_Rappel(MyBase.Services, MyBase.Annee))
			Else
				e.Groupes.Clear()
			End If

		End Sub

		Public Overrides ReadOnly Property Annees() As AnneeCollection
			Get
				' GetAnnees receives 2010 as both arguments, unlike CotisationAtmVolaille, which
				' passes 2011 alone.
				Return GallaTor.Objets.References.Annee.GetAnnees(2010, 2010)
			End Get
		End Property

		Public Overrides ReadOnly Property CodeOrganisme() As String
			Get
				Return Elevage.QuareliaGlobals.EvteLor
			End Get
		End Property

		Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
			Get
				Return TypeDocEdit.AppelCotisation
			End Get
		End Property

#End Region ' Proprietes

#Region "Méthodes"

		Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As Objets.TypeCotisation, dept As Departement, mode As UIWorkers.ModeRechercheMasse, estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements Editions.IEditionMasseCotisationElevage.RechercheEditMasse
			' The null check on typeCotis runs before the hourglass is set, so a bad call leaves
			' the UI untouched. The collection LoadForEdition returns goes straight to
			' InternalRechercheMasseResult.
			ArgumentNullException.ThrowIfNull(typeCotis, "typeCotis")
			MyBase.ParentCursorSetHourglass()
			MyBase.ParentStatusSetInfo(GallaTor.UI.Core.FormIcons.Loupe, "Recherche des cotisations restant à éditer en masse ...")
			Dim cotisations As Objets.CotisationCollection = Objets.CotisationCollection.LoadForEdition(maxRecords, Me.CodeModele, typeCotis, dept, mode, estAdherantCpl, estAdherantCpv, estAdherantHcp, estAdherantCplv)
			MyBase.InternalRechercheMasseResult(cotisations)
			' Cursor and status are restored only after the results have been handed over. No
			' exception handling surrounds these steps, so a failed load leaves the hourglass and
			' the search message on screen.
			MyBase.ParentCursorSetDefaut()
			MyBase.ParentResetAllStatusInfo()
		End Sub

		Public Sub EnregistreReponse(codeReponse As String) Implements GallaTor.Objets.Editions.ISuiviReponse.EnregistreReponse
			' Each reply-tracking and reminder member from here on simply forwards its arguments
			' to the corresponding base method.
			MyBase.InternalEnregistreReponse(codeReponse)
		End Sub

		Public Sub RechercheNonReponse(dept As GallaTor.Objets.References.Departement) Implements GallaTor.Objets.Editions.ISuiviReponse.RechercheNonReponse
			MyBase.InternalFacturationRechercheNonReponse(dept)
		End Sub

		Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements GallaTor.Objets.Editions.IEditionRelance.RechercheRelance
			MyBase.InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
		End Sub

		Public Sub AjouterElementRelance(edit As GallaTor.Objets.Editions.BaseEditHisto) Implements GallaTor.Objets.Editions.IEditionRelance.AjouterElementRelance
			MyBase.InternalAjouterElementRelance(edit)
		End Sub

		Public Sub SupprimerElementRelance(edit As GallaTor.Objets.Editions.BaseEditHisto) Implements GallaTor.Objets.Editions.IEditionRelance.SupprimerElementRelance
			MyBase.InternalSupprimerElementRelance(edit)
		End Sub

#End Region ' Méthodes

	End Class

End Namespace
