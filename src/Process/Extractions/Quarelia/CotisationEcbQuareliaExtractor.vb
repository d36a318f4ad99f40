' Lists the herd cotisation records for a chosen year and turns each record the user ticks into a
' saved billing order. Rechercher replaces the held collection with a fresh load, the grid shows
' it through FieldsInfo, and selection is driven by SelectAll, SelectNone and each element's
' Selected flag. GenerateCommandes then builds one order with a single article per selected
' element, saves it and removes that element. InternalOrganisme and InternalPrestation come from
' the base class and must be set for searching or generating to do anything.
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.UI.Core
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.Objets.Extractions

Namespace Process.Extractions.Quarelia

	Public Class CotisationEcbQuareliaExtractor
		Inherits BaseExtractPrestation
		Implements ICommandeExtractor
		''' <summary>
		''' Starts as an empty collection so the count and selection members work before any search;
		''' Rechercher swaps in a new instance, dropping earlier selections.
		''' </summary>
		Private _Elements As CotisationCpbCollection = CotisationCpbCollection.NewInstance()

        Public Sub New()
            MyBase.New(QuareliaGlobals.ServiceElevageQuarelia, "CPB_COT")
        End Sub

        Public ReadOnly Property Data As Object Implements ICommandeExtractor.Data
            Get
                Return _Elements
            End Get
        End Property

        Public ReadOnly Property NombreSelectionne As Integer Implements ICommandeExtractor.NombreSelectionne
            Get
                Return _Elements.NombreTotalSelectionne
            End Get
        End Property

        Public ReadOnly Property NombreTotal As Integer Implements ICommandeExtractor.NombreTotal
            Get
                Return _Elements.Count
            End Get
        End Property

        ''' <summary>
        ''' The year and period are ignored, so the columns never change; the "Selected" column is
        ''' the checkbox that GenerateCommandes reads.
        ''' </summary>
        Public Function FieldsInfo(an As Annee, periode As String) As DataFieldInfoCollection Implements ICommandeExtractor.FieldsInfo
            Dim infos As New DataFieldInfoCollection
            infos.Add("*", 20, "Selected", False, True, FieldSortMode.None, FieldVisualType.CheckBox)
            infos.Add("Cheptel", 68, "NumCheptel", True, True)
            infos.Add("Nom", 120, "NomEleveur", True, True)
            infos.Add("Commune", 100, "Commune", True, True)
            infos.Add("Nb.", 30, "NombreBovins", True, False)
            infos.Add("Deb. ECB", 77, "DateDebutEcb", True, False)
            infos.Add("Fin ECB", 77, "DateFinEcb", True, False)
            infos.Add("Deb. CL", 77, "DateDebutCl", True, False)
            infos.Add("Fin CL", 77, "DateFinCl", True, False)
            infos.Add("CCBV", 37, "AdherentControlePerfViande", True, False, FieldSortMode.None, FieldVisualType.CheckBox)
            Return infos
        End Function

        Public ReadOnly Property UseCategorieCheptelPanel As Boolean Implements ICommandeExtractor.UseCategorieCheptelPanel
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ShowErrorsPanel As Boolean Implements ICommandeExtractor.ShowErrorsPanel
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property PeriodeFacturation As TypePeriodeFacturation Implements ICommandeExtractor.PeriodeFacturation
            Get
                Return TypePeriodeFacturation.Aucune
            End Get
        End Property

        Public ReadOnly Property Organisme As InterServices.Objets.Organisme Implements ICommandeExtractor.Organisme
            Get
                Return InternalOrganisme
            End Get
        End Property

        Public ReadOnly Property Prestation As Prestation Implements ICommandeExtractor.Prestation
            Get
                Return InternalPrestation
            End Get
        End Property

        Public ReadOnly Property Annees As AnneeCollection Implements ICommandeExtractor.Annees
            Get
                ' Only the single year from the fixed bounds 2009 to 2009 is offered.
                Return Annee.GetAnnees(2009, 2009)
            End Get
        End Property

        Public Sub SelectAll() Implements ICommandeExtractor.SelectAll
            _Elements.SelectAll()
        End Sub

        Public Sub SelectNone() Implements ICommandeExtractor.SelectNone
            _Elements.SelectNone()
        End Sub

        Public Sub Rechercher(an As Annee, mois As String, departement As Departement, nbMax As Integer,
                              adhHcp As Boolean, adhCpl As Boolean, adhCpv As Boolean, adhCplv As Boolean) Implements ICommandeExtractor.Rechercher
            ' Without a prestation the search silently keeps the current data, and the null check
            ' on the year applies only then; mois is not used.
            If InternalPrestation IsNot Nothing Then
                ArgumentNullException.ThrowIfNull(an, NameOf(an))
                _Elements = CotisationCpbCollection.Load(an, InternalPrestation, departement, nbMax, adhHcp, adhCpl, adhCpv, adhCplv, AddressOf HandleBaseFormEvents)
            End If
        End Sub

        Public Sub ClearData() Implements ICommandeExtractor.ClearData
            _Elements.Clear()
        End Sub

		Public Sub GenerateCommandes(an As Annee, mois As String) Implements ICommandeExtractor.GenerateCommandes
			If (InternalOrganisme IsNot Nothing) AndAlso (InternalPrestation IsNot Nothing) AndAlso (an IsNot Nothing) Then
				Dim i As Integer
				Dim commande As Commande
				Dim article As CdeArticle
				' The upper bound is evaluated once, so after removals the check below ends the
				' loop once i passes the shrunken end.
				For i = 0 To _Elements.Count - 1
					If i > _Elements.Count - 1 Then
						Exit For
					End If
					If _Elements(i).Selected Then
						commande = New Commande
						article = New CdeArticle

						With commande
							' Orders for the current year are dated today, and orders for any
							' other year are dated on that year's last day.
							.DateValeur = DateOnly.FromDateTime(If(New Annee(DateTime.Now) <> an, an.DernierJour, DateTime.Today))
							.Annee = an
							.Prestation = InternalPrestation
							.NumeroTiers = _Elements(i).Tiers.NumeroTiers
							.Organisme = InternalOrganisme
							.TypeFacture = "F"
							.TypePaiement = String.Empty

							article.CodeCommande = -1
							article.NombreElement = 1
							' The tariff is looked up from the value date and organisme code, so
							' both must be set first.
							article.TarifArticle = TarifArticle.Load(commande.DateValeur, commande.CodeOrganisme, "CPB", "COTIS")

							.Articles.Add(article)
							' Totals are recomputed after the article is added so the saved order
							' carries its price.
							.RecalculTotaux()
							.SaveToDatabase()
						End With

						' Removing the billed element and setting i to -1 makes Next restart the
						' scan at 0. For example, with three elements where only index 1 is
						' selected, the loop bills it, restarts, checks indices 0 and 1 of the
						' remaining two, then exits at i = 2. Without the removal, the restart
						' would bill the same element forever.
						_Elements.RemoveAt(i)
						i = -1
					End If
				Next
			End If
		End Sub
	End Class

End Namespace
