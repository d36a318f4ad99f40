' Stand-in for the maker's Lordaren.InterServices.Objets library: organisations and tiers of the
' InfoCentre database.
Imports GallaTor.Data
Imports Lordaren.Core.Entities
Imports Microsoft.Data.SqlClient

Namespace Lordaren.InterServices.Objets

    <Serializable>
    Public Class Organisme

        Private Sub New(row As DataRow)
            CodeOrganisme = row.GetString("CodeOrganisme")
            Libelle = row.GetString("Libelle")
        End Sub

        Public ReadOnly Property CodeOrganisme As String
        Public ReadOnly Property Libelle As String

        ''' <summary>
        ''' The organisation of that code, or Nothing.
        ''' </summary>
        Public Shared Function GetOrganisme(code As String) As Organisme
            Dim t As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT CodeOrganisme, Libelle FROM ORGANISME WHERE CodeOrganisme = @Code", New SqlParameter("@Code", code))
            If t.Rows.Count = 0 Then Return Nothing
            Return New Organisme(t.Rows(0))
        End Function

    End Class

    ''' <summary>
    ''' A tiers number with its type; two identifiers are equal when both match.
    ''' </summary>
    <Serializable>
    Public Class IdentifiantTiers
        Implements IEquatable(Of IdentifiantTiers)

        Public Sub New(numero As String, typeTiers As TypeTiersEnum)
            ArgumentNullException.ThrowIfNull(numero)
            Me.Numero = numero
            Me.TypeTiers = typeTiers
        End Sub

        Public ReadOnly Property Numero As String
        Public ReadOnly Property TypeTiers As TypeTiersEnum

        Public Overridable ReadOnly Property NumeroDetenteur As String
            Get
                Return Numero
            End Get
        End Property

        Public Overloads Function Equals(other As IdentifiantTiers) As Boolean Implements IEquatable(Of IdentifiantTiers).Equals
            Return other IsNot Nothing AndAlso other.Numero = Numero AndAlso other.TypeTiers = TypeTiers
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, IdentifiantTiers))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return HashCode.Combine(Numero, TypeTiers)
        End Function

        Public Overrides Function ToString() As String
            Return Numero
        End Function

    End Class

    ''' <summary>
    ''' A tiers as recorded in the TIERS table for one activity period.
    ''' </summary>
    <Serializable>
    Public Class Tiers

        Protected Sub New(numeroTiers As IdentifiantTiers, row As DataRow)
            Me.NumeroTiers = numeroTiers
            Destinataire1 = row.GetString("Destinataire1")
            Commune = row.GetString("Commune")
        End Sub

        Public ReadOnly Property NumeroTiers As IdentifiantTiers
        Public ReadOnly Property Destinataire1 As String
        Public ReadOnly Property Commune As String

        Public ReadOnly Property FormattedNumeroTiers As String
            Get
                Return NumeroTiers.Numero
            End Get
        End Property

    End Class

End Namespace
