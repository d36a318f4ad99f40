' Declares a BaseRecu receipt printed through the Grp_Recu_ControlePerfViande group. It differs
' from the other receipts only in the prestation category it accepts.
Namespace Editions.Publipostages.Quarelia

	Public NotInheritable Class RecuControlePerfViande
		Inherits BaseRecu

#Region "Constructeur"

		''' <summary>
		''' Cette surcharge de Sub New() ne doit pas être utilisée directement.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New GallaTor.Objets.References.Annee(1950))
		End Sub

		Public Sub New(ByVal services As IServiceProvider, ByVal annee As GallaTor.Objets.References.Annee)
			' Only the group built from services and annee is passed to BaseRecu.
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_Recu_ControlePerfViande(services, annee))
		End Sub

#End Region

#Region "Méthodes"

		Protected Overloads Overrides Function CheckElementValidity(ByVal entity As Objets.Facture) As Boolean
			ArgumentNullException.ThrowIfNull(entity, "entity")

			' Pas de reçu pour cette prestation
			If entity.Prestation.CodeCategorie <> "CPBV" Then
				Return False
			End If

			Return MyBase.CheckElementValidity(entity)
		End Function

#End Region

	End Class

End Namespace
