' Stand-in for the maker's GallaTor.Data library: progress arguments, list column definitions
' and the readers of data-row values.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.Data

    Public Class DataProcessingEventArgs
        Inherits EventArgs

        Public Sub New(position As Integer, total As Integer, loadId As Guid)
            Me.Position = position
            Me.Total = total
            Me.LoadId = loadId
        End Sub

        Public ReadOnly Property Position As Integer
        Public ReadOnly Property Total As Integer
        Public ReadOnly Property LoadId As Guid

    End Class

    Public Enum FieldSortMode
        None
        Automatic
    End Enum

    Public Enum FieldVisualType
        Text
        CheckBox
    End Enum

    ''' <summary>
    ''' One column of a list: its header, width and the property it shows.
    ''' </summary>
    Public NotInheritable Class DataFieldInfo

        Public Sub New(header As String, width As Integer, propertyName As String, visible As Boolean, [readOnly] As Boolean, sortMode As FieldSortMode, visualType As FieldVisualType)
            Me.Header = header
            Me.Width = width
            Me.PropertyName = propertyName
            Me.Visible = visible
            Me.ReadOnly = [readOnly]
            Me.SortMode = sortMode
            Me.VisualType = visualType
        End Sub

        Public ReadOnly Property Header As String
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Visible As Boolean
        Public ReadOnly Property [ReadOnly] As Boolean
        Public ReadOnly Property SortMode As FieldSortMode
        Public ReadOnly Property VisualType As FieldVisualType

    End Class

    Public NotInheritable Class DataFieldInfoCollection
        Inherits List(Of DataFieldInfo)

        Public Overloads Sub Add(header As String, width As Integer, propertyName As String, visible As Boolean, [readOnly] As Boolean,
                                 Optional sortMode As FieldSortMode = FieldSortMode.Automatic, Optional visualType As FieldVisualType = FieldVisualType.Text)
            Add(New DataFieldInfo(header, width, propertyName, visible, [readOnly], sortMode, visualType))
        End Sub

    End Class

    ''' <summary>
    ''' Typed reads of the values of a data row filled from the database (dates as yyyy-MM-dd text).
    ''' </summary>
    Public Module DataRowExtensions

        <Extension>
        Public Function GetString(row As DataRow, column As String) As String
            Return If(IsDBNull(row(column)), String.Empty, Convert.ToString(row(column), CultureInfo.InvariantCulture))
        End Function

        <Extension>
        Public Function GetInteger(row As DataRow, column As String) As Integer
            Return If(IsDBNull(row(column)), 0, Convert.ToInt32(row(column), CultureInfo.InvariantCulture))
        End Function

        <Extension>
        Public Function GetDecimal(row As DataRow, column As String) As Decimal
            Return If(IsDBNull(row(column)), 0D, Convert.ToDecimal(row(column), CultureInfo.InvariantCulture))
        End Function

        <Extension>
        Public Function GetBoolean(row As DataRow, column As String) As Boolean
            Return Not IsDBNull(row(column)) AndAlso Convert.ToInt64(row(column), CultureInfo.InvariantCulture) <> 0
        End Function

        <Extension>
        Public Function GetDateTime(row As DataRow, column As String) As Date
            If IsDBNull(row(column)) Then Return Nothing
            Return Date.Parse(Convert.ToString(row(column), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A missing date reads as Nothing (DateOnly.MinValue).
        ''' </summary>
        <Extension>
        Public Function GetDateOnly(row As DataRow, column As String) As DateOnly
            If IsDBNull(row(column)) Then Return Nothing
            Return DateOnly.ParseExact(Convert.ToString(row(column), CultureInfo.InvariantCulture).Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
