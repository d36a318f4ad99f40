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

        ''' <summary>
        ''' The department of the tiers: the first two digits of its number.
        ''' </summary>
        Public Function ToDepartement() As GallaTor.Objets.References.Departement
            Return CType(Integer.Parse(Numero.Substring(0, 2), Globalization.CultureInfo.InvariantCulture), GallaTor.Objets.References.Departement)
        End Function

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
    ''' A postal block of a tiers (table ADRESSE).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Adresse
        Implements GallaTor.Domain.Entities.IAdresse

        Friend Sub New(row As DataRow)
            Destinataire1 = row.GetString("Destinataire1")
            AdresseSeuleFormatted = row.GetString("AdresseSeule")
            CodePostalCommune = $"{row.GetString("CodePostal")} {row.GetString("Commune")}".Trim()
        End Sub

        Public ReadOnly Property Destinataire1 As String Implements GallaTor.Domain.Entities.IAdresse.Destinataire1
        Public ReadOnly Property AdresseSeuleFormatted As String Implements GallaTor.Domain.Entities.IAdresse.AdresseSeuleFormatted
        Public ReadOnly Property CodePostalCommune As String Implements GallaTor.Domain.Entities.IAdresse.CodePostalCommune

    End Class

    ''' <summary>
    ''' A tiers as recorded in the TIERS table for one activity period, with its own postal block.
    ''' </summary>
    <Serializable>
    Public Class Tiers
        Implements GallaTor.Domain.Entities.IAdresse

        Protected Sub New(numeroTiers As IdentifiantTiers, row As DataRow)
            Me.NumeroTiers = numeroTiers
            Destinataire1 = row.GetString("Destinataire1")
            Commune = row.GetString("Commune")
            AdresseSeuleFormatted = row.GetString("AdresseSeule")
            CodePostalCommune = $"{row.GetString("CodePostal")} {Commune}".Trim()
            CodeOctagri = row.GetString("CodeOctagri")
        End Sub

        Public ReadOnly Property NumeroTiers As IdentifiantTiers
        Public ReadOnly Property Destinataire1 As String Implements GallaTor.Domain.Entities.IAdresse.Destinataire1
        Public ReadOnly Property Commune As String
        Public ReadOnly Property AdresseSeuleFormatted As String Implements GallaTor.Domain.Entities.IAdresse.AdresseSeuleFormatted
        Public ReadOnly Property CodePostalCommune As String Implements GallaTor.Domain.Entities.IAdresse.CodePostalCommune
        Public ReadOnly Property CodeOctagri As String

        Public ReadOnly Property FormattedNumeroTiers As String
            Get
                Return NumeroTiers.Numero
            End Get
        End Property

        Private Function LireAdresse(typeAdresse As String) As GallaTor.Domain.Entities.IAdresse
            Dim t As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT * FROM ADRESSE WHERE Numero = @Numero AND TypeTiers = @TypeTiers AND TypeAdresse = @TypeAdresse",
                New SqlParameter("@Numero", NumeroTiers.Numero), New SqlParameter("@TypeTiers", CInt(NumeroTiers.TypeTiers)), New SqlParameter("@TypeAdresse", typeAdresse))
            Return If(t.Rows.Count = 0, Nothing, New Adresse(t.Rows(0)))
        End Function

        ''' <summary>
        ''' The mailing address recorded for the tiers, or Nothing.
        ''' </summary>
        Public ReadOnly Property AdresseCourrier As GallaTor.Domain.Entities.IAdresse
            Get
                Return LireAdresse("COURRIER")
            End Get
        End Property

        ''' <summary>
        ''' The billing address recorded for the tiers, or Nothing.
        ''' </summary>
        Public ReadOnly Property AdresseFacturation As GallaTor.Domain.Entities.IAdresse
            Get
                Return LireAdresse("FACTURATION")
            End Get
        End Property

        ''' <summary>
        ''' The same tiers as recorded today (its current holder for a herd).
        ''' </summary>
        Public Overridable ReadOnly Property TiersActuel As Tiers
            Get
                Return Load(NumeroTiers, DateOnly.FromDateTime(Date.Today))
            End Get
        End Property

        Protected Shared Function LireTiers(id As IdentifiantTiers, dateRef As DateOnly) As DataRow
            Dim t As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT * FROM TIERS WHERE Numero = @Numero AND TypeTiers = @TypeTiers AND DateDebutActivite <= @Date AND (DateFinActivite IS NULL OR DateFinActivite >= @Date) ORDER BY DateDebutActivite DESC LIMIT 1",
                New SqlParameter("@Numero", id.Numero), New SqlParameter("@TypeTiers", CInt(id.TypeTiers)), New SqlParameter("@Date", dateRef))
            Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
        End Function

        Public Overrides Function ToString() As String
            Return $"tiers {FormattedNumeroTiers}"
        End Function

        ''' <summary>
        ''' The tiers as recorded on that day, or Nothing.
        ''' </summary>
        Public Shared Function Load(id As IdentifiantTiers, dateRef As DateOnly) As Tiers
            Dim row As DataRow = LireTiers(id, dateRef)
            Return If(row Is Nothing, Nothing, New Tiers(id, row))
        End Function

    End Class

    ''' <summary>
    ''' The accounting entity of an organisation and its bank details over time (table
    ''' OPTIONS_COMPTABILITE).
    ''' </summary>
    Public NotInheritable Class Comptabilite

        Private ReadOnly _CodeOrganisme As String

        Private Sub New(codeOrganisme As String)
            _CodeOrganisme = codeOrganisme
        End Sub

        Public Shared Function GetComptabilite(codeOrganisme As String) As Comptabilite
            Return New Comptabilite(codeOrganisme)
        End Function

        ''' <summary>
        ''' The options in force on that day, or Nothing.
        ''' </summary>
        Public Function GetOptions(d As Date) As OptionsComptabilite
            Dim t As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT * FROM OPTIONS_COMPTABILITE WHERE CodeOrganisme = @CodeOrganisme AND DateDebut <= @Date ORDER BY DateDebut DESC LIMIT 1",
                New SqlParameter("@CodeOrganisme", _CodeOrganisme), New SqlParameter("@Date", DateOnly.FromDateTime(d)))
            Return If(t.Rows.Count = 0, Nothing, New OptionsComptabilite(t.Rows(0).GetString("Iban"), t.Rows(0).GetString("Bic")))
        End Function

    End Class

    Public NotInheritable Class OptionsComptabilite

        Friend Sub New(iban As String, bic As String)
            Me.Iban = iban
            Me.Bic = bic
        End Sub

        Public ReadOnly Property Iban As String
        Public ReadOnly Property Bic As String

    End Class

End Namespace
