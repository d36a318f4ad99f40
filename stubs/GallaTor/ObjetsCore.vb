' Stand-in for the maker's GallaTor.Objets.Core library: change-tracking entities, their
' collections with progress events and selection, and coded processing errors.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core

    Public Interface ICopyable(Of T)
        Function Copy() As T
    End Interface

    ''' <summary>
    ''' Raises PropertyChanging/PropertyChanged for named properties, and copies itself through the
    ''' owned data that derived classes write and read in the same order.
    ''' </summary>
    <Serializable>
    Public MustInherit Class SerializablePropertyTrackingObject
        Implements INotifyPropertyChanging, INotifyPropertyChanged, ISerializable

        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
        End Sub

        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            ArgumentNullException.ThrowIfNull(info)
        End Sub

        Protected Sub OnPropertyChanging(ParamArray propertyNames() As String)
            For Each nom As String In propertyNames
                RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(nom))
            Next
        End Sub

        Protected Sub OnPropertyChanged(ParamArray propertyNames() As String)
            For Each nom As String In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(nom))
            Next
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        End Sub

        Friend Sub SerializeOwnedData(writer As SerializationWriter)
            InternalSerializeOwnedData(writer, Nothing)
        End Sub

        Friend Sub DeserializeOwnedData(reader As SerializationReader)
            InternalDeserializeOwnedData(reader, Nothing)
        End Sub

        ''' <summary>
        ''' A new object of the same type holding the owned data written by this one.
        ''' </summary>
        Protected Function CopyCore() As Object
            Dim writer As New SerializationWriter
            writer.WriteObject(Me)
            Return New SerializationReader(writer).ReadObject()
        End Function

    End Class

    ''' <summary>
    ''' An entity of the business model, filled from a data row, that can be ticked in a list.
    ''' </summary>
    <Serializable>
    Public MustInherit Class DataEntity
        Inherits SerializablePropertyTrackingObject

        Private _Selected As Boolean

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Property Selected As Boolean
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                If _Selected <> value Then
                    OnPropertyChanging("Selected")
                    _Selected = value
                    OnPropertyChanged("Selected")
                End If
            End Set
        End Property

        Public MustOverride ReadOnly Property IdentiteEntiteMetier As String

        Public MustOverride ReadOnly Property TypeEntiteMetier As String

        Protected MustOverride ReadOnly Property ReloadDataRow As DataRow

        Protected MustOverride Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        Friend Sub FillFromDataRow(dRow As DataRow, rowPosition As Integer)
            FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        Protected Sub ThrowNoReloadSupportException()
            Throw New NotSupportedException($"L'objet '{Me.GetType().Name}' ne peut pas être rechargé depuis la base de données.")
        End Sub

    End Class

    ''' <summary>
    ''' A list of entities filled from a table or item by item, reporting its progress through
    ''' DataProcessing.
    ''' </summary>
    <Serializable>
    Public MustInherit Class BaseDataEntityCollection(Of T As DataEntity)
        Inherits Collection(Of T)
        Implements ISerializable

        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
        End Sub

        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            ArgumentNullException.ThrowIfNull(info)
        End Sub

        Protected Sub InitializeCollection(items As IEnumerable(Of T))
            Clear()
            If items Is Nothing Then Return
            For Each item As T In items
                Add(item)
            Next
        End Sub

        Protected Overridable Sub OnDataProcessing(e As DataProcessingEventArgs)
            RaiseEvent DataProcessing(Me, e)
        End Sub

        ''' <summary>
        ''' Adds one entity per row of the table, each filled by the entity itself.
        ''' </summary>
        Public Sub Fill(raiseEvents As Boolean, table As DataTable)
            ArgumentNullException.ThrowIfNull(table)
            Dim chargement As Guid = Guid.NewGuid()
            For i As Integer = 0 To table.Rows.Count - 1
                Dim item As T = CType(Activator.CreateInstance(GetType(T), nonPublic:=True), T)
                item.FillFromDataRow(table.Rows(i), i)
                Fill(raiseEvents, item, i, table.Rows.Count, chargement)
            Next
        End Sub

        Public Sub Fill(raiseEvents As Boolean, item As T, position As Integer, total As Integer, loadId As Guid)
            Add(item)
            If raiseEvents Then OnDataProcessing(New DataProcessingEventArgs(position, total, loadId))
        End Sub

        Public ReadOnly Property NombreTotalSelectionne As Integer
            Get
                Return Enumerable.Count(Me, Function(x) x.Selected)
            End Get
        End Property

        Public Sub SelectAll()
            For Each item As T In Me
                item.Selected = True
            Next
        End Sub

        Public Sub SelectNone()
            For Each item As T In Me
                item.Selected = False
            Next
        End Sub

        Protected Shared Sub ConnectDataProcessingEvents(c As BaseDataEntityCollection(Of T), handler As EventHandler(Of DataProcessingEventArgs))
            If c IsNot Nothing AndAlso handler IsNot Nothing Then AddHandler c.DataProcessing, handler
        End Sub

        Protected Shared Sub DisconnectDataProcessingEvents(c As BaseDataEntityCollection(Of T), handler As EventHandler(Of DataProcessingEventArgs))
            If c IsNot Nothing AndAlso handler IsNot Nothing Then RemoveHandler c.DataProcessing, handler
        End Sub

        Protected Shared Sub ConnectDataProcessingEvents(c As BaseDataEntityCollection(Of T), worker As Lordaren.Core.Data.NewLordarenDataWorker, handler As EventHandler(Of DataProcessingEventArgs))
            ConnectDataProcessingEvents(c, handler)
            If worker IsNot Nothing AndAlso handler IsNot Nothing Then AddHandler worker.DataProcessing, handler
        End Sub

        Protected Shared Sub DisconnectDataProcessingEvents(c As BaseDataEntityCollection(Of T), worker As Lordaren.Core.Data.NewLordarenDataWorker, handler As EventHandler(Of DataProcessingEventArgs))
            DisconnectDataProcessingEvents(c, handler)
            If worker IsNot Nothing AndAlso handler IsNot Nothing Then RemoveHandler worker.DataProcessing, handler
        End Sub

    End Class

    <Serializable>
    Public NotInheritable Class ProcessError

        Public Sub New(code As Integer, message As String)
            Me.Code = code
            Me.Message = message
        End Sub

        Public ReadOnly Property Code As Integer
        Public ReadOnly Property Message As String

        Public Overrides Function ToString() As String
            Return $"[{Code}] {Message}"
        End Function

    End Class

    <Serializable>
    Public NotInheritable Class ProcessErrorCollection
        Inherits List(Of ProcessError)

        Public Overloads Sub Add(code As Integer, message As String, ParamArray args() As Object)
            Add(New ProcessError(code, If(args Is Nothing OrElse args.Length = 0, message, String.Format(message, args))))
        End Sub

    End Class

    Public Interface IProcessErrors
        ReadOnly Property Errors As ProcessErrorCollection
        ReadOnly Property HasErrors As Boolean
        ReadOnly Property ErrorIcon As System.Drawing.Icon
        ReadOnly Property NombreErreurs As Integer
        Sub RefreshErrors()
    End Interface

    Public Enum SortType
        Standard
        AlphaNumeric
        [Integer]
        [Double]
    End Enum

    ''' <summary>
    ''' How a list column bound to the property sorts its values.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public NotInheritable Class SortTypeAttribute
        Inherits Attribute

        Public Sub New(type As SortType)
            Me.Type = type
        End Sub

        Public ReadOnly Property Type As SortType

    End Class

End Namespace
