' Defines the general EvteLor poultry ATM levy-call reminder. The constructor passes the year to
' the base class, then adds one levy-call document built with NumeroModeleDocument.Aucun, but only
' for years from 2011. Earlier years produce a group without documents. It has its own model code,
' 30103, distinct from the 2010-only chair and label groups.
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.EvteLor
<Global.System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Grp_CotisationAtmVolaille_Rappel : Inherits GrpBaseCotisation

	#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		MyBase.New(annee)
		' Every year listed in Annees, 2011 onward, gets the document.
		If annee >= 2011 Then
			' This group passes Aucun where the 2010 chair and label groups pass Document1 or
			' Document2 to this same document class.
			Using doc As New Documents.EvteLor.Doc_AppelCotisationCotisationAtmVolaille(services, 1, annee, NumeroModeleDocument.Aucun)
				MyBase.AddDocument(doc)
			End Using
		End If
	End Sub
#End Region

#Region "Implémentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			Return 30103
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "Volailles - Cotisation ATM - Rappel"
		End Get
	End Property
	Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
		Get
			Return TypeDocEdit.AppelCotisation
		End Get
	End Property
#End Region

#Region "Impl�mentation de GrpBaseList"
	Public Overrides ReadOnly Property Annees As AnneeCollection
		Get
			' Only a start year, 2011, is given, matching the constructor's >= 2011 test, so 2010
			' is neither listed nor given a document.
			Return Annee.GetAnnees(2011)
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
