' Defines the DorbeTec cheque-return letter group. Unlike the levy groups, it derives from
' GrpBaseFacture and carries no OS-platform attributes. The constructor passes the year to the
' base class and registers a single letter document. The properties return constant metadata, with
' years starting at 2015.
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.Documents.DorbeTec
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.DorbeTec
Friend NotInheritable Class Grp_CourrierRenvoiChequeDorbeTec : Inherits GrpBaseFacture

#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		MyBase.New(annee)
		Using doc As New Doc_LettreRenvoiCheque_DorbeTec(services, 1)
			MyBase.AddDocument(doc)
		End Using
	End Sub
#End Region

#Region "Impl�mentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			Return 59101
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "DorbeTec - Courrier Renvoi Ch�que"
		End Get
	End Property
	Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
		Get
			' This is the only DorbeTec group shown whose document type is LettreRenvoiCheque
			' instead of AppelCotisation.
			Return TypeDocEdit.LettreRenvoiCheque
		End Get
	End Property
#End Region

#Region "Impl�mentation de GrpBaseList"
	Public Overrides ReadOnly Property Annees As AnneeCollection
		Get
			Return Annee.GetAnnees(2015)
		End Get
	End Property
	Public Overrides ReadOnly Property HasReedition As Boolean
		Get
			Return True
		End Get
	End Property
	''' <summary>
	''' This is the only DorbeTec group shown that returns False here, while HasReedition above
	''' still returns True.
	''' </summary>
	Public Overrides ReadOnly Property ShowInList As Boolean
		Get
			Return False
		End Get
	End Property
#End Region

	Public Overrides ReadOnly Property CodeOrganisme As String
		Get
			Return Global.Lordaren.Elevage.QuareliaGlobals.DorbeTec
		End Get
	End Property

End Class


End Namespace
