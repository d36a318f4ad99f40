Imports GallaTor.Data
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets
Imports Microsoft.Data.SqlClient

Namespace Editions

    ''' <summary>
    ''' The kind of document of an edition, under which its history is kept. The files name one
    ''' kind under several spellings; spellings of the same kind share one value.
    ''' </summary>
    Public Enum TypeDocEdit
        Recu = 1
        AvisPrelevement = 2
        Rappels = 2
    End Enum

    ''' <summary>
    ''' The edition history of a billing object for one kind of document (tables EDIT_HISTO and
    ''' EDIT_HISTO_SUIVI): the first edition is rank 0, each reminder the next rank.
    ''' </summary>
    Public NotInheritable Class EditHistoFact
        Inherits BaseEditHisto

        Private ReadOnly _IdFacture As Integer

        Private Sub New(row As DataRow, suivis As DataTable)
            MyBase.New(suivis.Rows.Cast(Of DataRow).Select(Function(s) New EditHistoView(CByte(s.GetInteger("Rang")), s.GetDateTime("DateHeureEdition"), s.GetString("CodeReponse"))))
            IdEditHisto = row.GetInteger("IdEditHisto")
            TypeDocument = CType(row.GetInteger("TypeDocument"), TypeDocEdit)
            CodeModele = row.GetInteger("CodeModele")
            Annee = New Annee(row.GetInteger("Annee"))
            _IdFacture = row.GetInteger("IdFacture")
        End Sub

        Public ReadOnly Property IdEditHisto As Integer
        Public ReadOnly Property TypeDocument As TypeDocEdit
        Public ReadOnly Property CodeModele As Integer
        Public ReadOnly Property Annee As Annee

        Public ReadOnly Property LinkedFacture As Facture
            Get
                Return Facture.Load(_IdFacture)
            End Get
        End Property

        Public ReadOnly Property SuiviInitial As EditHistoView
            Get
                Return EditHistoViewCollection.First()
            End Get
        End Property

        Public ReadOnly Property DernierSuivi As EditHistoView
            Get
                Return EditHistoViewCollection.Last()
            End Get
        End Property

        ''' <summary>
        ''' The column and value that link a history entry to a billing object.
        ''' </summary>
        Private Shared Function Lien(entite As Object) As (Colonne As String, Valeur As Object)
            Select Case True
                Case TypeOf entite Is Facture
                    Return ("IdFacture", CType(entite, Facture).IdFacture)
                Case TypeOf entite Is Cotisation
                    Return ("IdFacture", CType(entite, Cotisation).IdFacture)
                Case Else
                    Throw New NotSupportedException($"Aucun historique d'édition n'est tenu pour {entite}.")
            End Select
        End Function

        Private Shared Function Lire(texte As String, ParamArray parameters() As SqlParameter) As DataTable
            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text, texte, parameters)
        End Function

        Private Shared Function Construire(row As DataRow) As EditHistoFact
            Return New EditHistoFact(row, Lire("SELECT * FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = @Id ORDER BY Rang", New SqlParameter("@Id", row.GetInteger("IdEditHisto"))))
        End Function

        Public Shared Function Load(idEditHisto As Integer) As EditHistoFact
            Dim t As DataTable = Lire("SELECT * FROM EDIT_HISTO WHERE IdEditHisto = @Id", New SqlParameter("@Id", idEditHisto))
            Return If(t.Rows.Count = 0, Nothing, Construire(t.Rows(0)))
        End Function

        ''' <summary>
        ''' The history of the object for that kind of document, or Nothing when it was never edited.
        ''' </summary>
        Public Shared Function Charger(entite As Object, typeDocument As TypeDocEdit) As EditHistoFact
            Dim l = Lien(entite)
            Dim t As DataTable = Lire($"SELECT * FROM EDIT_HISTO WHERE TypeDocument = @TypeDocument AND {l.Colonne} = @Valeur",
                                      New SqlParameter("@TypeDocument", CInt(typeDocument)), New SqlParameter("@Valeur", l.Valeur))
            Return If(t.Rows.Count = 0, Nothing, Construire(t.Rows(0)))
        End Function

        ''' <summary>
        ''' Records an edition of the object: a new history entry for rank 0, a new rank otherwise.
        ''' </summary>
        Public Shared Function Enregistrer(entite As Object, typeDocument As TypeDocEdit, codeModele As Integer, codeOrganisme As String, annee As Annee, vue As EditHistoView) As EditHistoFact
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            Dim histo As EditHistoFact = Charger(entite, typeDocument)
            Dim id As Integer
            If histo Is Nothing Then
                Dim l = Lien(entite)
                id = Convert.ToInt32(worker.ExecuteScalar(CommandType.Text,
                    $"INSERT INTO EDIT_HISTO (TypeDocument, CodeModele, CodeOrganisme, Annee, {l.Colonne}) VALUES (@TypeDocument, @CodeModele, @CodeOrganisme, @Annee, @Valeur) RETURNING IdEditHisto",
                    New SqlParameter("@TypeDocument", CInt(typeDocument)), New SqlParameter("@CodeModele", codeModele), New SqlParameter("@CodeOrganisme", codeOrganisme),
                    New SqlParameter("@Annee", annee.Valeur), New SqlParameter("@Valeur", l.Valeur)))
            Else
                id = histo.IdEditHisto
            End If
            worker.ExecuteNonQuery(CommandType.Text, "INSERT INTO EDIT_HISTO_SUIVI (IdEditHisto, Rang, DateHeureEdition) VALUES (@Id, @Rang, @Date)",
                                   New SqlParameter("@Id", id), New SqlParameter("@Rang", CInt(vue.Rang)), New SqlParameter("@Date", vue.DateHeureEdition))
            Return Load(id)
        End Function

    End Class

End Namespace
