Namespace Editions.Publipostages.Quarelia

	''' <summary>
	''' Pig receipt for invoices whose service category code is "IPGPO". The shared BaseRecu checks
	''' run after that.
	''' </summary>
	Public NotInheritable Class RecuPorcins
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
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_Recu_Porcins(services, annee))
		End Sub

#End Region

#Region "Méthodes"

		Protected Overloads Overrides Function CheckElementValidity(ByVal entity As Objets.Facture) As Boolean
			ArgumentNullException.ThrowIfNull(entity, "entity")

			' Pas de reçu pour cette prestation
			If entity.Prestation.CodeCategorie <> "IPGPO" Then
				Return False
			End If

			Return MyBase.CheckElementValidity(entity)
		End Function

#End Region

	End Class

End Namespace
