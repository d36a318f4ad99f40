' Stand-in for the maker's GallaTor.Objets.References library (years and departments).
Imports System.Globalization

Namespace GallaTor.Objets.References

    ''' <summary>
    ''' A calendar year, compared and shifted with Integer values.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Annee
        Implements IEquatable(Of Annee), IComparable(Of Annee)

        Private ReadOnly _Valeur As Integer

        Public Sub New(valeur As Integer)
            _Valeur = valeur
        End Sub

        Public Sub New(d As Date)
            Me.New(d.Year)
        End Sub

        Public Sub New(d As DateOnly)
            Me.New(d.Year)
        End Sub

        Public ReadOnly Property Valeur As Integer
            Get
                Return _Valeur
            End Get
        End Property

        Public ReadOnly Property Notation2Chiffres As String
            Get
                Return (_Valeur Mod 100).ToString("00", CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property Notation4Chiffres As String
            Get
                Return _Valeur.ToString("0000", CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property PremierJour As Date
            Get
                Return New Date(_Valeur, 1, 1)
            End Get
        End Property

        Public ReadOnly Property DernierJour As Date
            Get
                Return New Date(_Valeur, 12, 31)
            End Get
        End Property

        ''' <summary>
        ''' Last day of a monthly period of this year, the period being the month number ("01" to "12").
        ''' </summary>
        Public Function DonneDernierJourPeriode(periode As String) As Date
            Dim mois As Integer = Integer.Parse(periode, CultureInfo.InvariantCulture)
            Return New Date(_Valeur, mois, Date.DaysInMonth(_Valeur, mois))
        End Function

        Public Shared Function GetAnnees(premiere As Integer) As AnneeCollection
            Return GetAnnees(premiere, Date.Today.Year)
        End Function

        Public Shared Function GetAnnees(premiere As Integer, derniere As Integer) As AnneeCollection
            Dim c As New AnneeCollection
            For a As Integer = premiere To derniere
                c.Add(New Annee(a))
            Next
            Return c
        End Function

        Public Overrides Function ToString() As String
            Return Notation4Chiffres
        End Function

        Public Overloads Function Equals(other As Annee) As Boolean Implements IEquatable(Of Annee).Equals
            Return other IsNot Nothing AndAlso other._Valeur = _Valeur
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, Annee))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _Valeur
        End Function

        Public Function CompareTo(other As Annee) As Integer Implements IComparable(Of Annee).CompareTo
            Return _Valeur.CompareTo(other._Valeur)
        End Function

        Public Shared Operator =(a As Annee, b As Annee) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a._Valeur = b._Valeur
        End Operator

        Public Shared Operator <>(a As Annee, b As Annee) As Boolean
            Return Not a = b
        End Operator

        Public Shared Operator =(a As Annee, n As Integer) As Boolean
            Return a._Valeur = n
        End Operator

        Public Shared Operator <>(a As Annee, n As Integer) As Boolean
            Return a._Valeur <> n
        End Operator

        Public Shared Operator <(a As Annee, n As Integer) As Boolean
            Return a._Valeur < n
        End Operator

        Public Shared Operator >(a As Annee, n As Integer) As Boolean
            Return a._Valeur > n
        End Operator

        Public Shared Operator <=(a As Annee, n As Integer) As Boolean
            Return a._Valeur <= n
        End Operator

        Public Shared Operator >=(a As Annee, n As Integer) As Boolean
            Return a._Valeur >= n
        End Operator

        Public Shared Operator <=(n As Integer, a As Annee) As Boolean
            Return n <= a._Valeur
        End Operator

        Public Shared Operator >=(n As Integer, a As Annee) As Boolean
            Return n >= a._Valeur
        End Operator

        Public Shared Operator +(a As Annee, n As Integer) As Annee
            Return New Annee(a._Valeur + n)
        End Operator

        Public Shared Operator -(a As Annee, n As Integer) As Annee
            Return New Annee(a._Valeur - n)
        End Operator

    End Class

    <Serializable>
    Public Class AnneeCollection
        Inherits List(Of Annee)
    End Class

    ''' <summary>
    ''' A range of days, both included.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Periode

        Public Sub New(debut As Date, fin As Date)
            Me.Debut = debut
            Me.Fin = fin
        End Sub

        Public ReadOnly Property Debut As Date
        Public ReadOnly Property Fin As Date

    End Class

    ''' <summary>
    ''' French department number.
    ''' </summary>
    Public Enum Departement
        Bas_Rhin = 67
        Haut_Rhin = 68
    End Enum

End Namespace
