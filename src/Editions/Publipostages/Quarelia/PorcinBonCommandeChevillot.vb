' Declares a one-off mailing of Commande entities printed through a single
' Grp_PorcinBonCommandeChevillot group. Orders enter and leave through IEditionPonctuelle, and
' reprints reload the order linked to an edit history entry. An order is accepted only when it
' names a manufacturer and then passes the base rules.
Namespace Editions.Publipostages.Quarelia

	Public NotInheritable Class PorcinBonCommandeChevillot
		Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Lordaren.Facturation.Objets.Commande)
		Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Commande)

#Region "Constructeur"

		''' <summary>
		''' Cette surcharge de Sub New() ne doit pas être utilisée directement.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New GallaTor.Objets.References.Annee(1950))
		End Sub

		Public Sub New(ByVal services As IServiceProvider, ByVal annee As GallaTor.Objets.References.Annee)
			' services and annee only build the document group, which is what the base constructor
			' receives.
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_PorcinBonCommandeChevillot(services, annee))
		End Sub

#End Region ' #Region "Constructeur" 

#Region "Propriétés"

		Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Lordaren.Facturation.Objets.Commande
			ArgumentNullException.ThrowIfNull(edit, "edit")
			' Unlike the Facture mailings, this returns the LinkedCommande of the EditHistoFact.
			' Another history type raises InvalidCastException.
			Return CType(edit, Lordaren.Facturation.Editions.EditHistoFact).LinkedCommande
		End Function

		Protected Overrides ReadOnly Property AllowChooseDocuments() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' #Region "Propriétés" 

#Region "Méthodes"

		Public Overloads Sub AjouterElement(ByVal entity As Objets.Commande) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Commande).AjouterElement
			MyBase.InternalAjouterElement(entity)
		End Sub

		Protected Overloads Overrides Function CheckElementValidity(ByVal entity As Objets.Commande) As Boolean
			ArgumentNullException.ThrowIfNull(entity, "entity")

			' Pas de fabricant associé
			If String.IsNullOrEmpty(entity.CodeFabricant) Then
				Return False
			End If

			Return MyBase.CheckElementValidity(entity)
		End Function

		Public Overloads Sub SupprimerElement(ByVal entity As Objets.Commande) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Commande).SupprimerElement
			MyBase.InternalSupprimerElement(entity)
		End Sub

#End Region ' #Region "Méthodes" 

	End Class

End Namespace
