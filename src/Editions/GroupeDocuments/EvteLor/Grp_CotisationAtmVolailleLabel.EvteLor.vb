Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.EvteLor
''' <summary>
''' Fee group for the ATM label. Like the chair reminder, it holds a document only for 2010.
''' </summary>
<Global.System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Grp_CotisationAtmVolailleLabel : Inherits GrpBaseCotisation

#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		MyBase.New(annee)
		If annee = 2010 Then
			' Same document class as the chair reminder, but with model Document2. The label reminder
			' group also uses Document2.
			Using doc As New Documents.EvteLor.Doc_AppelCotisationCotisationAtmVolaille(services, 1, annee, NumeroModeleDocument.Document2)
				MyBase.AddDocument(doc)
			End Using
		End If
	End Sub
#End Region

#Region "Implémentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			' The label reminder group returns the same 30102.
			Return 30102
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "Volailles - Cotisation ATM Label"
		End Get
	End Property
	Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
		Get
			Return TypeDocEdit.AppelCotisation
		End Get
	End Property
#End Region

#Region "Implémentation de GrpBaseList"
	Public Overrides ReadOnly Property Annees As AnneeCollection
		Get
			' Single-year range that matches the 2010 test in the constructor. No other year is
			' offered.
			Return Annee.GetAnnees(2010, 2010)
		End Get
	End Property
	Public Overrides ReadOnly Property HasReedition As Boolean
		Get
			Return True
		End Get
	End Property
	Public Overrides ReadOnly Property ShowInList As Boolean
		Get
			Return True
		End Get
	End Property
#End Region

	Public Overrides ReadOnly Property CodeOrganisme As String
		Get
			Return Global.Lordaren.Elevage.QuareliaGlobals.EvteLor
		End Get
	End Property

End Class
End Namespace
