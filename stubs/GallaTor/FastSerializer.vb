' Stand-in for the maker's GallaTor.FastSerializer library: the owned-data writer and reader
' that SerializablePropertyTrackingObject uses to copy an object.
Imports System.IO
Imports GallaTor.Objets.Core

Namespace GallaTor.FastSerializer

    ''' <summary>
    ''' Writes values in order. Objects that carry their own owned data are written in full; any
    ''' other object is kept by reference in the writer's object table, which the reader shares.
    ''' </summary>
    Public NotInheritable Class SerializationWriter

        Private ReadOnly _Flux As New MemoryStream
        Private ReadOnly _Ecrivain As New BinaryWriter(_Flux)
        Friend ReadOnly Objets As New List(Of Object)

        Public Sub Write(value As Boolean)
            _Ecrivain.Write(value)
        End Sub

        Public Sub WriteOptimized(value As String)
            _Ecrivain.Write(value IsNot Nothing)
            If value IsNot Nothing Then _Ecrivain.Write(value)
        End Sub

        Public Sub WriteOptimized(value As DateOnly)
            _Ecrivain.Write(value.DayNumber)
        End Sub

        Public Sub WriteOptimized(value As Decimal)
            _Ecrivain.Write(value)
        End Sub

        Public Sub WriteOptimized(value As Integer)
            _Ecrivain.Write(value)
        End Sub

        Public Sub WriteObject(value As Object)
            Dim possede As SerializablePropertyTrackingObject = TryCast(value, SerializablePropertyTrackingObject)
            If possede IsNot Nothing Then
                _Ecrivain.Write(CByte(1))
                _Ecrivain.Write(value.GetType().AssemblyQualifiedName)
                possede.SerializeOwnedData(Me)
            Else
                _Ecrivain.Write(CByte(0))
                Objets.Add(value)
                _Ecrivain.Write(Objets.Count - 1)
            End If
        End Sub

        Friend Function ToArray() As Byte()
            _Ecrivain.Flush()
            Return _Flux.ToArray()
        End Function

    End Class

    Public NotInheritable Class SerializationReader

        Private ReadOnly _Lecteur As BinaryReader
        Private ReadOnly _Objets As List(Of Object)

        Friend Sub New(writer As SerializationWriter)
            _Lecteur = New BinaryReader(New MemoryStream(writer.ToArray()))
            _Objets = writer.Objets
        End Sub

        Public Function ReadBoolean() As Boolean
            Return _Lecteur.ReadBoolean()
        End Function

        Public Function ReadOptimizedString() As String
            If Not _Lecteur.ReadBoolean() Then Return Nothing
            Return _Lecteur.ReadString()
        End Function

        Public Function ReadOptimizedDateOnly() As DateOnly
            Return DateOnly.FromDayNumber(_Lecteur.ReadInt32())
        End Function

        Public Function ReadOptimizedDecimal() As Decimal
            Return _Lecteur.ReadDecimal()
        End Function

        Public Function ReadOptimizedInt32() As Integer
            Return _Lecteur.ReadInt32()
        End Function

        Public Function ReadObject() As Object
            If _Lecteur.ReadByte() = 1 Then
                Dim t As Type = Type.GetType(_Lecteur.ReadString(), True)
                Dim o As SerializablePropertyTrackingObject = CType(Runtime.CompilerServices.RuntimeHelpers.GetUninitializedObject(t), SerializablePropertyTrackingObject)
                o.DeserializeOwnedData(Me)
                Return o
            End If
            Return _Objets(_Lecteur.ReadInt32())
        End Function

    End Class

End Namespace
