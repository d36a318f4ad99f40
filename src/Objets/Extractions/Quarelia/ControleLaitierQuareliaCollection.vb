' Builds a collection of ControleLaitierQuarelia entries for one billing period. A stored
' procedure returns one row per weighing contract, and each row becomes a ContratPeseeCL. The
' contracts are grouped by herd identifier, and each group is joined with the herd's UniteLaitiere
' and its Cheptel as of the period end to make one entry. Both public Load overloads check their
' arguments and hand off to LoadPeriode. The optional handler is attached to the data worker
' around the query and to the result collection around the filling loop, so the caller sees
' progress for both phases.
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets

Namespace Objets.Extractions.Quarelia

    ''' <summary>
    ''' Serializable collection with private constructors, so instances come only from NewInstance,
    ''' LoadPeriode or deserialization.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class ControleLaitierQuareliaCollection
        Inherits BaseDataEntityCollection(Of ControleLaitierQuarelia)

#Region "Constructeur - Serialisation"

        Private Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Deserialization constructor; all state is restored by the base collection.
        ''' </summary>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' Defers entirely to the base, so any field added to this class is not serialized unless
        ''' it is written here.
        ''' </summary>
        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region "Factory Methods"
        Public Shared Function NewInstance() As ControleLaitierQuareliaCollection

            Return New ControleLaitierQuareliaCollection()

        End Function

        ''' <summary>
        ''' Creates an empty collection, then lets the base InitializeCollection take the items of
        ''' the query result.
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of ControleLaitierQuarelia)) As ControleLaitierQuareliaCollection

            Dim x As ControleLaitierQuareliaCollection = ControleLaitierQuareliaCollection.NewInstance()

            x.InitializeCollection(queryResult)

            Return x

        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Same as the handler overload, but without progress reporting. an and prest are checked
        ''' because LoadPeriode dereferences both when it builds the parameters. departement is not
        ''' checked, and any value other than the two Rhin départements selects all.
        ''' </summary>
        Public Shared Function Load(an As Annee, prest As Prestation, departement As Departement, nbMax As Integer, periode As String, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly) As ControleLaitierQuareliaCollection

            ArgumentNullException.ThrowIfNull(an, NameOf(an))

            ArgumentNullException.ThrowIfNull(prest, NameOf(prest))

            Return ControleLaitierQuareliaCollection.LoadPeriode(an, prest, departement, nbMax, periode, dtDebPeriode, dtFinPeriode, Nothing)

        End Function

        ''' <summary>
        ''' Events from both the query and the filling loop are raised to handler.
        ''' </summary>
        Public Shared Function Load(an As Annee, prest As Prestation, departement As Departement, nbMax As Integer, periode As String, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ControleLaitierQuareliaCollection

            ArgumentNullException.ThrowIfNull(an, NameOf(an))

            ArgumentNullException.ThrowIfNull(prest, NameOf(prest))

            Return ControleLaitierQuareliaCollection.LoadPeriode(an, prest, departement, nbMax, periode, dtDebPeriode, dtFinPeriode, handler)

        End Function

#End Region

#Region "Private Methods"

        Private Shared Function LoadPeriode(an As Annee, prest As Prestation, dep As Departement, nbMax As Integer, periode As String, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ControleLaitierQuareliaCollection

            Dim dpt As String

            ' Maps the département to a pattern ending in %: Bas_Rhin gives "67%", Haut_Rhin gives
            ' "68%", and anything else gives "%" alone.
            If dep = Departement.Bas_Rhin Then
                dpt = "67%"
            ElseIf dep = Departement.Haut_Rhin Then
                dpt = "68%"
            Else
                dpt = "%"
            End If

            Dim dataWorker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()

            ' This first instance only receives the worker's events during the query; it is
            ' replaced before the entries are filled.
            Dim c As ControleLaitierQuareliaCollection = ControleLaitierQuareliaCollection.NewInstance()

            ' Connected just before GetDataTable and disconnected right after it, so the handler
            ' does not stay attached to the worker.
            BaseDataEntityCollection(Of ControleLaitierQuarelia).ConnectDataProcessingEvents(c, dataWorker, handler)

            ' @CdAnnee uses the two-digit year notation, while @Periode appends periode to the
            ' four-digit notation; for example, periode "03" follows the four year digits.
            Dim r As DataTable = dataWorker.GetDataTable(
                handler,
                CommandType.StoredProcedure,
                "dbo.sp_extract_cheptel_for_Controle_Laitier_Quarelia",
                New Microsoft.Data.SqlClient.SqlParameter("@CdAnnee", an.Notation2Chiffres),
                New Microsoft.Data.SqlClient.SqlParameter("@CdPrestation", prest.IdPrestation),
                New Microsoft.Data.SqlClient.SqlParameter("@Departement", dpt),
                New Microsoft.Data.SqlClient.SqlParameter("@MaxElev", nbMax),
                New Microsoft.Data.SqlClient.SqlParameter("@Periode", an.Notation4Chiffres & periode),
                New Microsoft.Data.SqlClient.SqlParameter("@DtDebPeriode", dtDebPeriode),
                New Microsoft.Data.SqlClient.SqlParameter("@DtFinPeriode", dtFinPeriode))

            BaseDataEntityCollection(Of ControleLaitierQuarelia).DisconnectDataProcessingEvents(c, dataWorker, handler)

            ' A Nothing table makes the method return Nothing, which differs from the empty
            ' collection returned when the table holds no contract.
            If r Is Nothing Then

                c = Nothing

            Else

                ' Le data table retourné par la procédure stockée contient
                ' une ligne par contrat de pesée.

                ' Il faut donc charger les données cheptel et compléter les numéros des contrats de pesées effectués pendant 
                ' la période de facturation

                Dim d As New Dictionary(Of Lordaren.Elevage.Objets.Arsoe.IdentifiantCheptel, List(Of ContratPeseeCL))

                Dim contrats As Lordaren.Elevage.Objets.Arsoe.ContratPeseeCLCollection = Lordaren.Elevage.Objets.Arsoe.ContratPeseeCLCollection.NewInstance()

                ' Fill turns each row of the table into a ContratPeseeCL.
                contrats.Fill(True, r)

                If contrats Is Nothing OrElse contrats.Count = 0 Then

                    ' Having no contracts gives an empty collection, not Nothing.
                    Return (New ControleLaitierQuareliaCollection())

                Else

                    ' On organise d'abord les contrats de pesées par identifiant de cheptel
                    For Each contrat As ContratPeseeCL In contrats

                        ' Contracts with an equal NumeroCheptel share one list, so the grouping
                        ' relies on IdentifiantCheptel equality. For example, three rows for one
                        ' herd and one row for another give two keys, with lists of 3 and 1.
                        Dim id As Elevage.Objets.Arsoe.IdentifiantCheptel = contrat.NumeroCheptel

                        If (d.ContainsKey(id)) Then

                            d(id).Add(contrat)

                        Else

                            d.Add(id, New List(Of ContratPeseeCL)())
                            d(id).Add(contrat)

                        End If
                    Next

                    ' A fresh collection receives the entries; this overload, which takes no
                    ' worker, relays the collection's own fill progress to handler.
                    c = New ControleLaitierQuareliaCollection()
                    ControleLaitierQuareliaCollection.ConnectDataProcessingEvents(c, handler)

                    Dim cpt As Integer = 0
                    ' One Guid is passed to every Fill call of this load.
                    Dim guidChargement As Guid = Guid.NewGuid()

                    For Each kvp As KeyValuePair(Of Lordaren.Elevage.Objets.Arsoe.IdentifiantCheptel, List(Of ContratPeseeCL)) In d

                        ' Both lookups run before either result is checked, and the Cheptel is
                        ' taken as of dtFinPeriode.
                        Dim ul As UniteLaitiere = UniteLaitiere.Load(kvp.Key)
                        Dim cheptelCharge As Lordaren.Elevage.Objets.Arsoe.Cheptel = Lordaren.Elevage.Objets.Arsoe.Cheptel.Load(kvp.Key, dtFinPeriode)

                        ' A herd missing either record is reported to the user and skipped, and
                        ' the loop goes on with the other herds.
                        If ul Is Nothing Then

                            GallaTor.UI.Core.UserMessage.MessageCritical("Incohérence de données dans l'InfoCentre", "Aucun enregistrement (Vue CL_UL) n'a été trouvé pour le cheptel {0}." & Environment.NewLine & "Le chargement de la facturation de ce cheptel va être ignoré.", kvp.Key)

                        ElseIf cheptelCharge Is Nothing Then

                            GallaTor.UI.Core.UserMessage.MessageCritical("Incohérence de données dans l'InfoCentre", "Aucun enregistrement (Table TIERS) à la date du {1} n'a été trouvé pour le cheptel {0} ." & Environment.NewLine & "Le chargement de la facturation de ce cheptel va être ignoré.", kvp.Key, dtFinPeriode.ToShortDateString())

                        Else

                            ' All contracts of the herd go into a single entry, together with the
                            ' period code and its bounds.
                            Dim cheptelCL As New ControleLaitierQuarelia(ul, cheptelCharge, kvp.Value, periode, dtDebPeriode, dtFinPeriode)

                            c.Fill(True, cheptelCL, cpt, d.Count, guidChargement)

                        End If

                        ' Incremented for skipped herds too, so cpt runs from 0 to d.Count - 1 and
                        ' the progress given to Fill stays relative to d.Count.
                        cpt += 1

                    Next

                    ' Detaches handler from the result collection once every herd has been
                    ' processed.
                    ControleLaitierQuareliaCollection.DisconnectDataProcessingEvents(c, handler)

                End If

            End If

            Return c

        End Function

#End Region

    End Class

End Namespace
