' Assembles, for one herd over one period, the quantities to bill: the average cows present across
' up to three control visits, the weighing protocol, the advice type and count, the base
' contribution, the robot sampler rental, and invoice or direct-debit mode. The constructor loads
' contracts, visit records and herd complements, wraps the first three visits by date in private
' PassageCL objects, and then calls Calculer. Calculer derives the computed values, copies them
' into the editable billed values, and ends with RefreshErrors. Each PassageCL raises Changed when
' its date, protocol, cow count or emptiness changes, and the outer handler reruns Calculer, so
' any visit edit overwrites billed values entered by hand. Visit property events are relayed under
' outer property names suffixed with the visit number. Both classes persist state through paired
' write/read methods whose field order must match.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Facturation.Process.Extractions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.Arsoe.DictionarySpecialized
Imports Lordaren.Elevage.Objets.GestionCheptel
Imports Lordaren.InterServices.Objets


Namespace Objets.Extractions.Quarelia
    ''' <summary>
    ''' Instances come only from the public constructor or from deserialization, because
    ''' ReloadDataRow and FillEntityFromDataRow both refuse to load from a data row. Errors is
    ''' rebuilt at the end of every Calculer run.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class ControleLaitierQuarelia
        Inherits DataEntity
        Implements ICopyable(Of ControleLaitierQuarelia), IProcessErrors

#Region "Champs"

        ''' <summary>
        ''' Herd identifier captured once in the constructor. It is used for the direct-debit count
        ''' and to build empty visits.
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel
        Private _Cheptel As Cheptel

        Private _UL As UniteLaitiere

        ''' <summary>
        ''' Contracts as supplied by the caller, in their original order. Code that needs an order,
        ''' such as the sector choice, sorts them itself.
        ''' </summary>
        Private _Contrats As List(Of ContratPeseeCL)

        Private _Periode As String
        Private _DtDebPeriode As DateOnly
        Private _DtFinPeriode As DateOnly

        ''' <summary>
        ''' All visit records found for the period, sorted by date. Only the first three become
        ''' controls; a count above three is reported as error 22.
        ''' </summary>
        Private _Passages As RefletCLCollection
        Private _Errors As New ProcessErrorCollection
        Private _CatPrest As Facturation.Objets.CategoriePrestation

        ''' <summary>
        ''' Assigning one of these WithEvents fields, in the constructor or during deserialization,
        ''' attaches the Handles methods at the bottom of the class. From then on every Changed
        ''' event of that visit reruns Calculer.
        ''' </summary>
        Private WithEvents _Controle1 As PassageCL
        Private WithEvents _Controle2 As PassageCL
        Private WithEvents _Controle3 As PassageCL

        ''' <summary>
        ''' "F" with label "Facture" or "P" with label "Prélèvement". It is fixed in the constructor
        ''' and never recomputed.
        ''' </summary>
        Private _TypeFacture As String
        Private _LibelleTypeFacture As String

        Private _Secteur As String

        ''' <summary>
        ''' Four herd-complement flags read in the constructor. They feed
        ''' NombreCotisationBaseCalcule and NombreLocationPreleveurRobotCalcule.
        ''' </summary>
        Private _PrinonoExemptCotisationBase As Boolean
        Private _PrinonoDemiCotisationBase As Boolean
        Private _ExemptLocationPreleveurRobot As Boolean
        Private _DemiLocationPreleveurRobot As Boolean

        ''' <summary>
        ''' Computed/billed pair: Calculer sets the computed value and copies it into the billed
        ''' one, which the user may then edit until the next Calculer run.
        ''' </summary>
        Private _LocationPreleveurRobotCalcule As Boolean
        Private _LocationPreleveurRobot As Boolean

        ''' <summary>
        ''' Anomaly flags set by Calculer and reported by RefreshErrors as errors 23, 24, 25 and 33.
        ''' </summary>
        Private _ContratDifferents As Boolean
        Private _ContratAvecZeroVP As Boolean
        Private _ProtocoleNonValide As Boolean
        Private _ConseilNonValide As Boolean

        Private _NbCotBase As Decimal

        ''' <summary>
        ''' The average is the computed value; the billed count starts equal to it and can be edited
        ''' through LibelleNombreVachesFacturees.
        ''' </summary>
        Private _NbVachesMoyenne As Decimal
        Private _NbVachesFacturees As Decimal

        Private _SansPesee As Boolean

        Private _TypeProtocoleCalcule As TypageProtocolePeseeCL
        Private _TypeProtocoleFacture As TypageProtocolePeseeCL

        Private _NbConseilCalcule As Decimal
        Private _NbConseilFacture As Decimal

        Private _TypeConseilCalcule As TypageConseilCL
        Private _TypeConseilFacture As TypageConseilCL

        Private _AvecReducConseil As Boolean

        Private _NbLocationPreleveurRobot As Decimal
        Private _Commentaire As String

#End Region

#Region "Constructeurs"

        ''' <summary>
        ''' Order matters: every field read by Calculer must be set before the final call to it.
        ''' </summary>
        Public Sub New(ul As UniteLaitiere,
                       chept As Cheptel,
                       contrats As IEnumerable(Of ContratPeseeCL),
                       periode As String, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly)
            If ul Is Nothing Then Throw New ArgumentNullException(NameOf(ul))
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            If contrats Is Nothing Then Throw New ArgumentNullException(NameOf(contrats))
            If periode Is Nothing Then Throw New ArgumentNullException(NameOf(periode))
            ' A DateOnly cannot be Nothing, so MinValue is treated as the missing value and
            ' reported as a null argument.
            If dtDebPeriode = DateOnly.MinValue Then Throw New ArgumentNullException(NameOf(dtDebPeriode))
            If dtFinPeriode = DateOnly.MinValue Then Throw New ArgumentNullException(NameOf(dtFinPeriode))

            _UL = ul
            _Cheptel = chept

            ' The "CLAIT" category of the Quarelia service is needed for the direct debit counts
            ' here and in RefreshErrors, so the object cannot be built without it.
            _CatPrest = Facturation.Objets.CategoriePrestation.GetCategoriePrestation(InterServices.Objets.Organisme.GetOrganisme(Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia), "CLAIT")
            If _CatPrest Is Nothing Then Throw New InvalidOperationException($"La catégorie de prestation '{"CLAIT"}' n'a pas pû être chargée correctement")

            _NumeroCheptel = _Cheptel.NumeroCheptel
            _Contrats = New List(Of ContratPeseeCL)(contrats)

            If (Not _Contrats Is Nothing) AndAlso (_Contrats.Count > 0) Then
                ' Takes the sector of the contract with the latest start date by sorting ascending
                ' and taking the last element. Example: contracts starting in January (sector A)
                ' and June (sector B) give B. Count is above zero here, so the element is never
                ' the default.
                _Secteur = ((From c In _Contrats Order By c.DateDebutContrat).ElementAtOrDefault(_Contrats.Count - 1)).Secteur
            Else
                _Secteur = String.Empty
            End If

            _Periode = periode
            _DtDebPeriode = dtDebPeriode
            _DtFinPeriode = dtFinPeriode

            ' Zero active direct-debit memberships for this herd at period end selects invoice
            ' mode. RefreshErrors reports error 12 when only the holder-level membership exists.
            If AdhesionPrelAuto.GetCount(_NumeroCheptel, _CatPrest, _DtFinPeriode, True) = 0 Then
                _TypeFacture = "F" : _LibelleTypeFacture = "Facture"
            Else
                _TypeFacture = "P" : _LibelleTypeFacture = "Prélèvement"
            End If

            ' All four complements are checked at the current date, not at period end. Each Load
            ' reuses the same local variable, so the order of Load and IsComplementActif pairs
            ' must stay together.
            Dim complCheptel As TypeComplementCheptel = TypeComplementCheptel.Load("FACL_BAXCO", Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia)
            _PrinonoExemptCotisationBase = complCheptel.IsComplementActif(_Cheptel, DateOnlyHelper.Now)
            complCheptel = TypeComplementCheptel.Load("FACL_BADCO", Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia)
            _PrinonoDemiCotisationBase = complCheptel.IsComplementActif(_Cheptel, DateOnlyHelper.Now)

            complCheptel = TypeComplementCheptel.Load("FACL_PRXLO", Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia)
            _ExemptLocationPreleveurRobot = complCheptel.IsComplementActif(_Cheptel, DateOnlyHelper.Now)
            complCheptel = TypeComplementCheptel.Load("FACL_DPRLO", Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia)
            _DemiLocationPreleveurRobot = complCheptel.IsComplementActif(_Cheptel, DateOnlyHelper.Now)

            ' The records are re-sorted by DateControle so that _Controle1 is always the earliest
            ' visit.
            _Passages = RefletCLCollection.Load(_Cheptel, dtDebPeriode, dtFinPeriode, True)

            If (Not _Passages Is Nothing) AndAlso (_Passages.Count > 0) Then
                _Passages = RefletCLCollection.NewInstance((From reflet In _Passages Order By reflet.DateControle))

                ' Example: with five records, the three earliest become controls and the other two
                ' only count toward error 22.
                If _Passages.Count >= 1 Then _Controle1 = New PassageCL(_Passages.Item(0), _DtDebPeriode, _DtFinPeriode)
                If _Passages.Count >= 2 Then _Controle2 = New PassageCL(_Passages.Item(1), _DtDebPeriode, _DtFinPeriode)
                If _Passages.Count >= 3 Then _Controle3 = New PassageCL(_Passages.Item(2), _DtDebPeriode, _DtFinPeriode)
            End If

            ' Missing visits are filled with empty PassageCL objects, so all three fields are
            ' non-Nothing after construction. The rest of the class dereferences them without
            ' checks.
            If _Controle1 Is Nothing Then _Controle1 = New PassageCL(_NumeroCheptel, _DtDebPeriode, _DtFinPeriode)
            If _Controle2 Is Nothing Then _Controle2 = New PassageCL(_NumeroCheptel, _DtDebPeriode, _DtFinPeriode)
            If _Controle3 Is Nothing Then _Controle3 = New PassageCL(_NumeroCheptel, _DtDebPeriode, _DtFinPeriode)

            ' Calculer reads _UL, the complement flags, the three controls and _DtFinPeriode, so
            ' it must come after all of them are assigned.
            Calculer()
        End Sub

#End Region

#Region " Serialisation "

''' <summary>
''' Delegates to the base class; the owned fields are restored in InternalDeserializeOwnedData.
''' </summary>
Private Sub New(info As SerializationInfo, context As StreamingContext)
MyBase.New(info, context)
End Sub

<System.Security.SecurityCritical()> _
Public Overrides Sub GetObjectData(info As SerializationInfo,
context As StreamingContext)
MyBase.GetObjectData(info, context)
End Sub

''' <summary>
''' Writes every field in a fixed order that InternalDeserializeOwnedData reads back one for one. A
''' new field must be added at the same position in both methods, or every later value is read into
''' the wrong field.
''' </summary>
Protected Overrides Sub InternalSerializeOwnedData(writer As Global.GallaTor.FastSerializer.SerializationWriter, context As Object)
If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

MyBase.InternalSerializeOwnedData(writer, context)

With writer
.WriteObject(_NumeroCheptel)
.WriteObject(_Cheptel)
.WriteObject(_UL)
.WriteObject(_Contrats)
.WriteOptimized(_Periode)
.WriteOptimized(_DtDebPeriode)
.WriteOptimized(_DtFinPeriode)
.WriteObject(_Passages)
.WriteObject(_Errors)
.WriteObject(_Controle1)
.WriteObject(_Controle2)
.WriteObject(_Controle3)
.WriteOptimized(_TypeFacture)
.WriteOptimized(_LibelleTypeFacture)
.WriteOptimized(_Secteur)
.Write(_PrinonoExemptCotisationBase)
.Write(_PrinonoDemiCotisationBase)
.Write(_ExemptLocationPreleveurRobot)
.Write(_DemiLocationPreleveurRobot)
.Write(_LocationPreleveurRobotCalcule)
.Write(_LocationPreleveurRobot)
.Write(_ContratDifferents)
.Write(_ContratAvecZeroVP)
.Write(_ProtocoleNonValide)
.Write(_ConseilNonValide)
.WriteOptimized(_NbCotBase)
.WriteOptimized(_NbVachesMoyenne)
.WriteOptimized(_NbVachesFacturees)
.Write(_SansPesee)
.WriteObject(_TypeProtocoleCalcule)
.WriteObject(_TypeProtocoleFacture)
.WriteOptimized(_NbConseilCalcule)
.WriteOptimized(_NbConseilFacture)
.WriteObject(_TypeConseilCalcule)
.WriteObject(_TypeConseilFacture)
.Write(_AvecReducConseil)
.WriteOptimized(_NbLocationPreleveurRobot)
.WriteOptimized(Commentaire)
.WriteObject(_CatPrest)
End With
End Sub

''' <summary>
''' Reads fields in exactly the order InternalSerializeOwnedData wrote them.
''' </summary>
Protected Overrides Sub InternalDeserializeOwnedData(reader As Global.GallaTor.FastSerializer.SerializationReader, context As Object)
If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

MyBase.InternalDeserializeOwnedData(reader, context)

With reader
_NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
_Cheptel = CType(.ReadObject(), Cheptel)
_UL = CType(.ReadObject(), UniteLaitiere)
_Contrats = CType(.ReadObject(), List(Of ContratPeseeCL))
_Periode = .ReadOptimizedString()
_DtDebPeriode = .ReadOptimizedDateOnly()
_DtFinPeriode = .ReadOptimizedDateOnly()

_Passages = CType(.ReadObject(), RefletCLCollection)

_Errors = CType(.ReadObject(), ProcessErrorCollection)

' Assigning the WithEvents fields here reattaches the visit handlers, so recalculation and event
' relaying work again on the restored object.
_Controle1 = CType(.ReadObject(), PassageCL)
_Controle2 = CType(.ReadObject(), PassageCL)
_Controle3 = CType(.ReadObject(), PassageCL)

_TypeFacture = .ReadOptimizedString()
_LibelleTypeFacture = .ReadOptimizedString()

_Secteur = .ReadOptimizedString()

_PrinonoExemptCotisationBase = .ReadBoolean()
_PrinonoDemiCotisationBase = .ReadBoolean()
_ExemptLocationPreleveurRobot = .ReadBoolean()
_DemiLocationPreleveurRobot = .ReadBoolean()
_LocationPreleveurRobotCalcule = .ReadBoolean()
_LocationPreleveurRobot = .ReadBoolean()

_ContratDifferents = .ReadBoolean()
_ContratAvecZeroVP = .ReadBoolean()
_ProtocoleNonValide = .ReadBoolean()
_ConseilNonValide = .ReadBoolean()

_NbCotBase = .ReadOptimizedDecimal()

_NbVachesMoyenne = .ReadOptimizedDecimal()
_NbVachesFacturees = .ReadOptimizedDecimal()

_SansPesee = .ReadBoolean()

_TypeProtocoleCalcule = CType(.ReadObject(), TypageProtocolePeseeCL)
_TypeProtocoleFacture = CType(.ReadObject(), TypageProtocolePeseeCL)

_NbConseilCalcule = .ReadOptimizedDecimal()
_NbConseilFacture = .ReadOptimizedDecimal()

_TypeConseilCalcule = CType(.ReadObject(), TypageConseilCL)
_TypeConseilFacture = CType(.ReadObject(), TypageConseilCL)

_AvecReducConseil = .ReadBoolean()
_NbLocationPreleveurRobot = .ReadOptimizedDecimal()
' Restored through the property setter, which only stores the value.
Commentaire = .ReadOptimizedString()
_CatPrest = CType(.ReadObject(), Facturation.Objets.CategoriePrestation)
End With
End Sub

#End Region

#Region "ICopyable"

    ''' <summary>
    ''' Delegates to the base CopyCore; how deep the copy goes is decided there.
    ''' </summary>
    Public Function Copy() As ControleLaitierQuarelia Implements ICopyable(Of ControleLaitierQuarelia).Copy
        Return CopyCore()
    End Function

#End Region

#Region " Validations / Erreurs "

''' <summary>
''' Returns the single collection instance that RefreshErrors clears and refills, so a held
''' reference sees each refresh.
''' </summary>
Public ReadOnly Property Errors As ProcessErrorCollection Implements IProcessErrors.Errors
        Get
            Return _Errors
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean Implements IProcessErrors.HasErrors
    Get
    Return _Errors.Count > 0
    End Get
    End Property

    Public ReadOnly Property ErrorIcon As Icon Implements IProcessErrors.ErrorIcon
    Get
    If Not HasErrors Then Return My.Resources.ProjectRessources.IconeVide
    Return My.Resources.ProjectRessources.DangerRouge
    End Get
    End Property

    Public ReadOnly Property NombreErreurs As Integer Implements IProcessErrors.NombreErreurs
        Get
            Return _Errors.Count
        End Get
    End Property

    ''' <summary>
    ''' Raises PropertyChanging for the four error properties, rebuilds the list, then raises
    ''' PropertyChanged. Codes are grouped: 1–6 contracts, 11–12 holder and direct debit, 21–25
    ''' visits, 31–33 advice. Errors 23–25 and 33 come from flags set by Calculer, so a standalone
    ''' call reports the state of the last Calculer run.
    ''' </summary>
    Public Sub RefreshErrors() Implements IProcessErrors.RefreshErrors
        Dim CRLF As String = System.Environment.NewLine

        OnPropertyChanging("Errors")
        OnPropertyChanging("HasErrors")
        OnPropertyChanging("ErrorIcon")
        OnPropertyChanging("NombreErreurs")

        _Errors.Clear()

        ' A contract counts as open when its end date is unset (the default DateOnly) or falls
        ' after the period end. Example: one contract ended inside the period plus one open
        ' contract give 1, so error 2 is not raised.
        Dim NombreContratsOuverts As Integer = (From c As ContratPeseeCL In _Contrats Where (c.DateFinContrat = Nothing) OrElse (c.DateFinContrat > _DtFinPeriode)).Count

        'Pas de contrats considérés sur la période / Plusieurs contrats considérés sur la période
        If _Contrats.Count = 0 Then _Errors.Add(1, "Aucun contrat CL n'est actif sur la période.")
        If NombreContratsOuverts > 1 Then _Errors.Add(2, "Plusieurs contrats CL sont ouverts au même moment sur la période.")

        'Contrat considéré avec une date de démarrage postèrieur au début de la période / et/ou une date de fin antérieure à la fin de la période
        If _Contrats.Count = 1 Then
            ' With exactly one contract, two checks apply: an opening after the period start gives
            ' error 3, and a closure before the period end gives error 4.
            With _Contrats(0)
                If .DateDebutContrat > _DtDebPeriode Then _Errors.Add(3, "Le contrat CL a été ouvert en cours de période. Date d'ouverture : {0}.", .DateDebutContrat.ToShortDateString)
                If (.ContratClos) AndAlso (.DateFinContrat < _DtFinPeriode) Then _Errors.Add(4, "Le contrat CL se termine en cours de période. Date de clôture : {0}.", .DateFinContrat.ToShortDateString)
            End With
        Else
            'Vérification de la cohérence des contrats CL du point de vue des protocoles / secteurs
            Dim typeProtocoles As New HashSet(Of String)
            ' With zero or several contracts, each contract yields a protocol-sector key. Example:
            ' two contracts with the same protocol and sector "A" give one key and no error, while
            ' sectors "A" and "B" give two keys and error 5. With zero contracts the loop adds
            ' nothing.
            For Each contrat As ContratPeseeCL In _Contrats
                Dim key As String = $"{contrat.TypeProtocolePeseeCL}-{contrat.Secteur}"
                If Not typeProtocoles.Contains(key) Then typeProtocoles.Add(key)
            Next

            If typeProtocoles.Count > 1 Then
                Dim message As New System.Text.StringBuilder
                For Each contrat As ContratPeseeCL In _Contrats
                    If contrat.ContratClos Then
                        message.Append(CRLF & $"Protocole {contrat.LibelleTypeProtocolePeseeCL}: {contrat.DateDebutContrat.ToShortDateString} -> {contrat.DateFinContrat.ToShortDateString} / Agent : {contrat.Secteur}")
                    Else
                        ' Open contracts show a fixed placeholder instead of an end date.
                        message.Append(CRLF & $"Protocole {contrat.LibelleTypeProtocolePeseeCL}: {contrat.DateDebutContrat.ToShortDateString} -> {"../../...."} / Agent : {contrat.Secteur}")
                    End If
                Next
                _Errors.Add(5, "Il y a des contrats CL différents (protocole et/ou secteur) en cours de période. {0}", message.ToString)
            End If
        End If

        For Each contrat In _Contrats
            ' Reports each contract whose protocol is 0, with its raw fields. In VB, CInt(True) is
            ' -1, so Math.Abs shows the robot flag as 1 or 0.
            If contrat.TypeProtocolePeseeCL = 0 Then _Errors.Add(6, "Le type de protocole du contrat CL débutant le {0} n'est pas reconnu." & CRLF & "Détail : RespMesure='{1}'   NbTraiteObsv='{2}'   FreqPassage='{3}'   PresRobot='{4}' ", contrat.DateDebutContrat.ToShortDateString, contrat.ResponsableMesure, contrat.CodeNombreTraiteObserve, contrat.FrequencePassage, Math.Abs(CInt(contrat.PresenceRobot)))
        Next

        'Changement de détenteur en cours de période
        If _Cheptel.DateDebutActivite > _DtDebPeriode Then _Errors.Add(11, "Le cheptel a changé de détenteur au cours de la période. Le détenteur actuel est actif depuis le {0}.", _Cheptel.DateDebutActivite.ToShortDateString)

        ' Compares the holder-level count, built from the herd's number and tiers type, with the
        ' herd-level count. When only the holder level has a membership, the constructor has
        ' already chosen invoice mode, and error 12 explains why.
        Dim nbAdhesionsTiers As Integer = AdhesionPrelAuto.GetCount(New IdentifiantTiers(_Cheptel.NumeroCheptel.Numero, _Cheptel.NumeroCheptel.TypeTiers), _CatPrest, _DtFinPeriode, True)
        Dim nbAdhesionsCheptel As Integer = AdhesionPrelAuto.GetCount(_Cheptel.NumeroCheptel, _CatPrest, _DtFinPeriode, True)
        If (Not nbAdhesionsTiers = 0) And (nbAdhesionsCheptel = 0) Then
            _Errors.Add(12, "Le cheptel '{0}' a une autorisation de prélèvement active pour le contrôle laitier, mais elle ne correspond pas au détenteur 'FR {1}' actif sur ce cheptel en fin de période. Par précaution, la prestation à facturer est initialisée en mode 'Facture'. Il faut corriger l'autorisation de prélèvement enregistrée et relancer la recherche pour repasser en mode 'Prélèvement'.", _Cheptel.FormattedNumeroTiers, _Cheptel.NumeroCheptel.NumeroDetenteur)
        End If

        ' Error 21 fires only when all three visits are empty, which is also the case where
        ' Calculer sets the average to 0.
        If _Controle1.IsEmpty And _Controle2.IsEmpty And _Controle3.IsEmpty Then _Errors.Add(21, "Aucun contrôle n'a été trouvé pour la période prise en compte.")

        If _Passages.Count > 3 Then _Errors.Add(22, "Plus de 3 contrôles ont été trouvés pour la période prise en compte.")

        If _ContratDifferents Then _Errors.Add(23, "Le type de protocole est différent entre les contrôles pris en compte.")
        If _ContratAvecZeroVP Then _Errors.Add(24, "Il y a au moins un contrôle sans vaches présentes dans la période.")
        If _ProtocoleNonValide Then _Errors.Add(25, "Il y a au moins un contrôle dont le type de protocole n'est pas conforme avec la carte de service en vigueur au moment du passage.")

        If _TypeConseilCalcule = 0 Then _Errors.Add(31, "Le type de conseil <{0}> n'est pas reconnu.", _UL.LibelleTypeAdhesion)
        ' Not binds to the comparison before And applies. Error 32 therefore needs differing pass
        ' counts and a known advice type, and it is skipped for code "T".
        If Not _UL.NombrePassage = _UL.ConseilNombrePassages And _TypeConseilCalcule <> 0 Then
            If Not _UL.CodeNombreTraiteObserve = "T" Then _Errors.Add(32, "Le nombre de passages ({0}) prévu dans le conseil <{1}> est différent du nombre de passages ({2}) prévu dans le protocole de pesée <{3}> (Les protocoles alternés (T) sont ignorés dans ce test).", _UL.ConseilNombrePassages.ToNumberString, _UL.LibelleTypeAdhesion, _UL.NombrePassage.ToNumberString, LibelleTypeProtocoleCalcule)
        End If
        If _ConseilNonValide Then _Errors.Add(33, "Le type de conseil enregistré au niveau de l'UL ({0}) n'est pas conforme avec la carte de service en vigueur cette année.", _UL.LibelleTypeAdhesion)

        OnPropertyChanged("Errors")
        OnPropertyChanged("HasErrors")
        OnPropertyChanged("ErrorIcon")
        OnPropertyChanged("NombreErreurs")
    End Sub

#End Region

#Region "DataEntity"

    ''' <summary>
    ''' Reloading from storage is refused, because the object exists only in memory.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As System.Data.DataRow
        Get
            ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(dRow As System.Data.DataRow, rowPosition As Integer)
        Throw New NotSupportedException("L'objet 'ControleLaitierQuarelia' ne prend pas en charge la fonction 'FillEntityFromDataRow(dRow As DataRow)'.")
    End Sub

#Region "Identifiant / Type"

    ''' <summary>
    ''' Uses the null-safe NumeroCheptel property, so the identity comes from the herd object, not
    ''' from the stored _NumeroCheptel copy.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return NumeroCheptel.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Cheptel à facturer en Contrôle Laitier"
        End Get
    End Property

#End Region

#End Region

#Region "Identité du cheptel"

    ''' <summary>
    ''' Returns the herd object itself, typed as Tiers.
    ''' </summary>
    Public ReadOnly Property Tiers As Tiers
        Get
            Return _Cheptel
        End Get
    End Property

    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return _Cheptel?.NumeroCheptel
        End Get
    End Property

    Public ReadOnly Property NomEleveur As String
        Get
            If _Cheptel IsNot Nothing Then Return _Cheptel.Destinataire1
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property Commune As String
        Get
            If _Cheptel IsNot Nothing Then Return _Cheptel.Commune
            Return String.Empty
        End Get
    End Property


#End Region

#Region "Renseignements sur la période"

    Public ReadOnly Property NombreContratsPeriode As Integer
        Get
            If _Contrats IsNot Nothing Then
                Return _Contrats.Count
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property Periode As String
        Get
            Return _Periode
        End Get
    End Property

    Public ReadOnly Property DateDebutPeriode As DateOnly
        Get
            Return _DtDebPeriode
        End Get
    End Property

    Public ReadOnly Property DateFinPeriode As DateOnly
        Get
            Return _DtFinPeriode
        End Get
    End Property

    Public ReadOnly Property Passages As RefletCLCollection
        Get
            Return _Passages
        End Get
    End Property

    Public ReadOnly Property NombrePassages As Integer
        Get
            If _Passages IsNot Nothing Then
                Return _Passages.Count
            End If
            Return 0
        End Get
    End Property
#End Region

#Region "Contrôle 1"

    Public ReadOnly Property DatePassage1 As DateOnly
        Get
            Return _Controle1.DateControle
        End Get
    End Property
    ''' <summary>
    ''' Blank or unparsable text sets the default date, which empties the visit. Parsing uses the
    ''' current culture. PassageCL clears dates outside the period, and each effective change reruns
    ''' Calculer through Changed.
    ''' </summary>
    <SortType(SortType.AlphaNumeric)>
    Public Property LibelleDatePassage1 As String
        Get
            Return _Controle1.LibelleDateControle
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle1.DateControle = Nothing
            Else
                Dim dtSaisie As DateOnly
                _Controle1.DateControle = If(DateOnly.TryParse(value.Trim, dtSaisie), dtSaisie, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property ProtocolePassage1 As TypageProtocolePeseeCL
        Get
            Return _Controle1.TypeProtocole
        End Get
    End Property

    Public ReadOnly Property LibelleProtocolePassage1 As String
        Get
            Return _Controle1.LibelleTypeProtocole
        End Get
    End Property

    Public ReadOnly Property NombreVPPassage1 As Integer
        Get
            Return _Controle1.NombreVachesPresentes
        End Get
    End Property
    ''' <summary>
    ''' Blank text sets 0; unparsable text leaves the count unchanged. Any parsable integer is
    ''' accepted, so "-3" stores -3.
    ''' </summary>
    <SortType(SortType.Integer)>
    Public Property LibelleNombreVPPassage1 As String
        Get
            Return _Controle1.LibelleNombreVachesPresentes
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle1.NombreVachesPresentes = 0
            Else
                Dim _temp As Integer = 0
                If Integer.TryParse(value.Trim, _temp) Then _Controle1.NombreVachesPresentes = _temp
            End If
        End Set
    End Property

    ''' <summary>
    ''' Emptiness depends only on the visit date being the default, never on the cow count.
    ''' </summary>
    Public ReadOnly Property IsEmptyPassage1 As Boolean
        Get
            Return _Controle1.IsEmpty
        End Get
    End Property

#End Region

#Region "Contrôle 2"

    Public ReadOnly Property DatePassage2 As DateOnly
        Get
            Return _Controle2.DateControle
        End Get
    End Property
    ''' <summary>
    ''' Same parsing rules as LibelleDatePassage1, applied to the second visit.
    ''' </summary>
    <SortType(SortType.AlphaNumeric)>
    Public Property LibelleDatePassage2 As String
        Get
            Return _Controle2.LibelleDateControle
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle2.DateControle = Nothing
            Else
                Dim dtSaisie As DateOnly
                _Controle2.DateControle = If(DateOnly.TryParse(value.Trim, dtSaisie), dtSaisie, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property ProtocolePassage2 As TypageProtocolePeseeCL
        Get
            Return _Controle2.TypeProtocole
        End Get
    End Property

    Public ReadOnly Property LibelleProtocolePassage2 As String
        Get
            Return _Controle2.LibelleTypeProtocole
        End Get
    End Property

    Public ReadOnly Property NombreVPPassage2 As Integer
        Get
            Return _Controle2.NombreVachesPresentes
        End Get
    End Property
    ''' <summary>
    ''' Same rules as LibelleNombreVPPassage1, applied to the second visit.
    ''' </summary>
    <SortType(SortType.Integer)>
    Public Property LibelleNombreVPPassage2 As String
        Get
            Return _Controle2.LibelleNombreVachesPresentes
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle2.NombreVachesPresentes = 0
            Else
                Dim _temp As Integer = 0
                If Integer.TryParse(value.Trim, _temp) Then _Controle2.NombreVachesPresentes = _temp
            End If
        End Set
    End Property

    Public ReadOnly Property IsEmptyPassage2 As Boolean
        Get
            Return _Controle2.IsEmpty
        End Get
    End Property

#End Region

#Region "Contrôle 3"

    Public ReadOnly Property DatePassage3 As DateOnly
        Get
            Return _Controle3.DateControle
        End Get
    End Property
    ''' <summary>
    ''' Same parsing rules as LibelleDatePassage1, applied to the third visit.
    ''' </summary>
    <SortType(SortType.AlphaNumeric)>
    Public Property LibelleDatePassage3 As String
        Get
            Return _Controle3.LibelleDateControle
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle3.DateControle = Nothing
            Else
                Dim dtSaisie As DateOnly
                _Controle3.DateControle = If(DateOnly.TryParse(value.Trim, dtSaisie), dtSaisie, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property ProtocolePassage3 As TypageProtocolePeseeCL
        Get
            Return _Controle3.TypeProtocole
        End Get
    End Property

    Public ReadOnly Property LibelleProtocolePassage3 As String
        Get
            Return _Controle3.LibelleTypeProtocole
        End Get
    End Property

    Public ReadOnly Property NombreVPPassage3 As Integer
        Get
            Return _Controle3.NombreVachesPresentes
        End Get
    End Property
    ''' <summary>
    ''' Same rules as LibelleNombreVPPassage1, applied to the third visit.
    ''' </summary>
    <SortType(SortType.Integer)>
    Public Property LibelleNombreVPPassage3 As String
        Get
            Return _Controle3.LibelleNombreVachesPresentes
        End Get
        Set
            If (value Is Nothing) OrElse (String.IsNullOrEmpty(value.Trim)) Then
                _Controle3.NombreVachesPresentes = 0
            Else
                Dim _temp As Integer = 0
                If Integer.TryParse(value.Trim, _temp) Then _Controle3.NombreVachesPresentes = _temp
            End If
        End Set
    End Property

    Public ReadOnly Property IsEmptyPassage3 As Boolean
        Get
            Return _Controle3.IsEmpty
        End Get
    End Property

#End Region

#Region "Résumé des contrôles"

    ''' <summary>
    ''' Joins the non-empty visits and then the two counts. Example: two visits with 50 and 60 cows
    ''' give "&lt;date1&gt; (50 VP) - &lt;date2&gt; (60 VP) - Moy: 55.00 Fact: 55.00". The date and
    ''' decimal formats follow the current culture.
    ''' </summary>
    Public ReadOnly Property LibelleListeControles As String
        Get
            Dim _res As String = String.Empty

            If Not _Controle1.IsEmpty Then _res &= _Controle1.LibelleComplet & " - "
            If Not _Controle2.IsEmpty Then _res &= _Controle2.LibelleComplet & " - "
            If Not _Controle3.IsEmpty Then _res &= _Controle3.LibelleComplet & " - "

            _res &= String.Format("Moy: {0:N2} Fact: {1:N2}", _NbVachesMoyenne, _NbVachesFacturees)

            Return _res
        End Get
    End Property

    <SortType(SortType.Double)>
    Public ReadOnly Property LibelleNombreVachesMoyenne As String
        Get
            Return _NbVachesMoyenne.ToNumberString(2)
        End Get
    End Property

    Public ReadOnly Property NombreVachesMoyenne As Decimal
        Get
            Return _NbVachesMoyenne
        End Get
    End Property

    ''' <summary>
    ''' Blank text becomes "0", and unparsable text leaves the billed count unchanged. The advice
    ''' reduction is recomputed in every case. Example: "35" with a period ending in 2012 sets
    ''' AvecReductionConseil to True.
    ''' </summary>
    <SortType(SortType.Double)>
    Public Property LibelleNombreVachesFacturees As String
        Get
            Return _NbVachesFacturees.ToNumberString(2)
        End Get
        Set
            If String.IsNullOrEmpty(value) Then value = "0"

            Dim _temp As Decimal = Nothing
            If decimal.TryParse(value, _temp) Then
                If Not NombreVachesFacturees.Equals(value) Then
                    OnPropertyChanging("NombreVachesFacturees", "LibelleNombreVachesFacturees")
                    _NbVachesFacturees = _temp
                    OnPropertyChanged("NombreVachesFacturees", "LibelleNombreVachesFacturees")
                End If
            End If

            CheckReductionConseil(_DtFinPeriode)
        End Set
    End Property

    Public ReadOnly Property NombreVachesFacturees As Decimal
        Get
            Return _NbVachesFacturees
        End Get
    End Property

#End Region

#Region "Propriétés pour le cas particulier d'une 'Absence de pesée'"

    ''' <summary>
    ''' Stored and serialized only. Toggling it raises events when the value changes, but it does
    ''' not trigger Calculer.
    ''' </summary>
    Public Property SansPesee As Boolean
        Get
            Return _SansPesee
        End Get
        Set(value As Boolean)
            If Not _SansPesee = value Then
                OnPropertyChanging("SansPesee")
                _SansPesee = value
                OnPropertyChanged("SansPesee")
            End If
        End Set
    End Property

#End Region

#Region "Propriétés Annexes"

    ''' <summary>
    ''' Unlike the other editable properties, this setter raises no change notifications.
    ''' </summary>
    Public Property Commentaire As String
        Get
            Return _Commentaire
        End Get
        Set(Value As String)
            _Commentaire = Value
        End Set
    End Property

    Public ReadOnly Property PrinonoExemptCotisationBase As Boolean
        Get
            Return _PrinonoExemptCotisationBase
        End Get
    End Property

    Public ReadOnly Property PrinonoDemiCotisationBase As Boolean
        Get
            Return _PrinonoDemiCotisationBase
        End Get
    End Property

    Public ReadOnly Property ExemptLocationPreleveurRobot As Boolean
        Get
            Return _ExemptLocationPreleveurRobot
        End Get
    End Property

    Public ReadOnly Property DemiLocationPreleveurRobot As Boolean
        Get
            Return _DemiLocationPreleveurRobot
        End Get
    End Property

#End Region

#Region "Types de Facture (F/P)"

    ''' <summary>
    ''' Set once in the constructor from the direct-debit count. Editing visits does not change it.
    ''' </summary>
    Public ReadOnly Property TypeFacture As String
        Get
            Return _TypeFacture
        End Get
    End Property

    Public ReadOnly Property LibelleTypeFacture As String
        Get
            Return _LibelleTypeFacture
        End Get
    End Property

    Public ReadOnly Property SecteurCL As String
        Get
            Return _Secteur
        End Get
    End Property

#End Region

#Region "Protocoles"

    Public ReadOnly Property TypeProtocoleCalcule As TypageProtocolePeseeCL
        Get
            Return _TypeProtocoleCalcule
        End Get
    End Property

    ''' <summary>
    ''' A fresh dictionary is built on each read, and a type missing from it shows as "## ERROR ##".
    ''' </summary>
    Public ReadOnly Property LibelleTypeProtocoleCalcule As String
        Get
            Dim dict As New TypeProtocolePeseeCLDictionary
            If Not dict.ContainsKey(_TypeProtocoleCalcule) Then Return "## ERROR ##"
            Return dict.Item(_TypeProtocoleCalcule)
        End Get
    End Property

    ''' <summary>
    ''' The edited value is not used to recompute the robot rental; the next Calculer run overwrites
    ''' it with the computed protocol.
    ''' </summary>
    <SortType(SortType.Standard)>
    Public Property TypeProtocoleFacture As TypageProtocolePeseeCL
        Get
            Return _TypeProtocoleFacture
        End Get
        Set(value As TypageProtocolePeseeCL)
            If Not _TypeProtocoleFacture = value Then
                OnPropertyChanging("TypeProtocoleFacture")
                _TypeProtocoleFacture = value
                OnPropertyChanged("TypeProtocoleFacture")
            End If
        End Set
    End Property

#End Region

#Region "Conseil"

    Public ReadOnly Property TypeConseilCalcule As TypageConseilCL
        Get
            Return _TypeConseilCalcule
        End Get
    End Property

    ''' <summary>
    ''' Three types count as no advice here. Calculer's advice count also treats type 0 as no
    ''' advice.
    ''' </summary>
    Public ReadOnly Property AbsenceConseilCalcule As Boolean
        Get
            Return _TypeConseilCalcule = TypageConseilCL.Vide _
                Or _TypeConseilCalcule = TypageConseilCL.SimagriJP _
                Or _TypeConseilCalcule = TypageConseilCL.ValorMPM
        End Get
    End Property

    Public ReadOnly Property LibelleTypeConseilCalcule As String
        Get
            Dim dict As New TypeConseilCLDictionary
            If Not dict.ContainsKey(_TypeConseilCalcule) Then Return "## ERROR ##"
            Return dict.Item(_TypeConseilCalcule)
        End Get
    End Property

    <SortType(SortType.Standard)>
    Public Property TypeConseilFacture As TypageConseilCL
        Get
            Return _TypeConseilFacture
        End Get
        Set(value As TypageConseilCL)
            If Not _TypeConseilFacture = value Then
                OnPropertyChanging("TypeConseilFacture")
                _TypeConseilFacture = value
                OnPropertyChanged("TypeConseilFacture")
            End If
        End Set
    End Property

#End Region

#Region "Propriétés de facturation"

    Public ReadOnly Property LocationPreleveurRobotCalcule As Boolean
        Get
            Return _LocationPreleveurRobotCalcule
        End Get
    End Property

    ''' <summary>
    ''' Editing this flag does not change NombreLocationPreleveurRobot. Both are reset by the next
    ''' Calculer run.
    ''' </summary>
    Public Property LocationPreleveurRobot As Boolean
        Get
            Return _LocationPreleveurRobot
        End Get
        Set(value As Boolean)
            If Not _LocationPreleveurRobot = value Then
                OnPropertyChanging("LocationPreleveurRobot")
                _LocationPreleveurRobot = value
                OnPropertyChanged("LocationPreleveurRobot")
            End If
        End Set
    End Property

    Public ReadOnly Property NombreCotisationBase As Decimal
        Get
            Return _NbCotBase
        End Get
    End Property

    ''' <summary>
    ''' Exemption takes precedence over half rate. Example: with both flags set, the result is 0,
    ''' not 0.5.
    ''' </summary>
    Public ReadOnly Property NombreCotisationBaseCalcule As Decimal
        Get
            If _PrinonoExemptCotisationBase Then
                Return 0
            ElseIf _PrinonoDemiCotisationBase Then
                Return 0.5
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Blank text becomes 0, and unparsable text leaves the value unchanged.
    ''' </summary>
    <SortType(SortType.Double)>
    Public Property LibelleNombreCotisationBase As String
        Get
            Return _NbCotBase.ToNumberString(2)
        End Get
        Set
            If String.IsNullOrEmpty(value) Then value = "0"

            Dim _temp As Decimal = Nothing
            If decimal.TryParse(value, _temp) Then
                If Not NombreCotisationBase.Equals(value) Then
                    OnPropertyChanging("NombreCotisationBase", "LibelleNombreCotisationBase")
                    _NbCotBase = _temp
                    OnPropertyChanged("NombreCotisationBase", "LibelleNombreCotisationBase")
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property NombreConseilCalcule As Decimal
        Get
            Return _NbConseilCalcule
        End Get
    End Property

    <SortType(SortType.Double)>
    Public ReadOnly Property LibelleNombreConseilCalcule As String
        Get
            Return _NbConseilCalcule.ToNumberString(2)
        End Get
    End Property

    Public ReadOnly Property AvecReductionConseil As Boolean
        Get
            Return _AvecReducConseil
        End Get
    End Property

    Public ReadOnly Property NombreConseilFacture As Decimal
        Get
            Return _NbConseilFacture
        End Get
    End Property
    <SortType(SortType.Double)>
    Public Property LibelleNombreConseilFacture As String
        Get
            Return _NbConseilFacture.ToNumberString(2)
        End Get
        Set
            If String.IsNullOrEmpty(value) Then value = "0"

            Dim _temp As Decimal = Nothing
            If decimal.TryParse(value, _temp) Then
                If Not NombreConseilFacture.Equals(value) Then
                    OnPropertyChanging("NombreConseilFacture", "LibelleNombreConseilFacture")
                    _NbConseilFacture = _temp
                    OnPropertyChanged("NombreConseilFacture", "LibelleNombreConseilFacture")
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property NombreLocationPreleveurRobot As Decimal
        Get
            Return _NbLocationPreleveurRobot
        End Get
    End Property

    ''' <summary>
    ''' The result is 0 when rental is exempt or not computed. Otherwise it is halved by either
    ''' half-rate flag. Example: rental computed, no exemption, half base contribution set gives
    ''' 0.5.
    ''' </summary>
    Public ReadOnly Property NombreLocationPreleveurRobotCalcule As Decimal
        Get
            If _ExemptLocationPreleveurRobot Or (Not _LocationPreleveurRobotCalcule) Then
                Return 0
            Else
                If _PrinonoDemiCotisationBase Or _DemiLocationPreleveurRobot Then Return 0.5
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Blank text becomes 0, and unparsable text leaves the value unchanged.
    ''' </summary>
    <SortType(SortType.Double)>
    Public Property LibelleNombreLocationPreleveurRobot As String
        Get
            Return _NbLocationPreleveurRobot.ToNumberString(2)
        End Get
        Set
            If String.IsNullOrEmpty(value) Then value = "0"

            Dim _temp As Decimal = Nothing
            If decimal.TryParse(value, _temp) Then
                If Not _TypeProtocoleFacture.Equals(value) Then
                    OnPropertyChanging("NombreLocationPreleveurRobot", "NombreLocationPreleveurRobotCalcule")
                    _NbLocationPreleveurRobot = _temp
                    OnPropertyChanged("NombreLocationPreleveurRobot", "NombreLocationPreleveurRobotCalcule")
                End If
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Recomputes in dependency order: average cows, protocol, base contribution, advice, advice
    ''' reduction (which needs the billed cow count), robot rental (which needs the billed
    ''' protocol), and finally errors. Every billed field is reset to its computed value, so hand
    ''' edits are lost on each visit change.
    ''' </summary>
    Private Sub Calculer()
        OnPropertyChanging("NombreVachesMoyenne") : OnPropertyChanging("LibelleNombreVachesMoyenne")
        OnPropertyChanging("NombreVachesFacturees") : OnPropertyChanging("LibelleNombreVachesFacturees")
        OnPropertyChanging("TypeProtocoleCalcule", "LibelleTypeProtocoleCalcule", "TypeProtocoleFacture")
        OnPropertyChanging("TypeConseilCalcule", "LibelleTypeConseilCalcule", "TypeConseilFacture")
        OnPropertyChanging("NombreConseilCalcule", "LibelleNombreConseilCalcule", "NombreConseilFacture", "LibelleNombreConseilFacture")
        OnPropertyChanging("LocationPreleveurRobotCalcule") : OnPropertyChanging("LocationPreleveurRobot")

        'Calcul du nombre moyen de vaches présentes
        Dim _totalVaches As Integer = 0
        Dim _divBy As Integer = 0
        If Not _Controle1.IsEmpty Then
            _totalVaches += _Controle1.NombreVachesPresentes
            _divBy += 1
        End If
        If Not _Controle2.IsEmpty Then
            _totalVaches += _Controle2.NombreVachesPresentes
            _divBy += 1
        End If
        If Not _Controle3.IsEmpty Then
            _totalVaches += _Controle3.NombreVachesPresentes
            _divBy += 1
        End If
        'Le besoin de troncature à 2 chiffres max apres la virgule pour le nombre moyen des vaches controlées est demandé en Problème n°1925
        _NbVachesMoyenne = If(_divBy = 0, 0, Math.Floor(CDec(_totalVaches / _divBy) * 100D) / 100D)
        _NbVachesFacturees = _NbVachesMoyenne


        'Calcul du protocole de pesée
        Dim _tmpProt As TypageProtocolePeseeCL = 0
        _ContratAvecZeroVP = False : _ProtocoleNonValide = False
        If _Controle1.IsEmpty And _Controle2.IsEmpty And _Controle3.IsEmpty Then
            _ContratDifferents = False : _tmpProt = 0
        Else
            _ContratDifferents = False

            If Not _Controle1.IsEmpty Then
                If Not _tmpProt = _Controle1.TypeProtocole Then
                    If Not _tmpProt = 0 Then _ContratDifferents = True
                    _tmpProt = _Controle1.TypeProtocole
                End If
                If Not ProtocoleIsValid(_Controle1) Then _ProtocoleNonValide = True
                If _Controle1.NombreVachesPresentes = 0 Then _ContratAvecZeroVP = True
            End If

            If Not _Controle2.IsEmpty Then
                If Not _tmpProt = _Controle2.TypeProtocole Then
                    If Not _tmpProt = 0 Then _ContratDifferents = True
                    _tmpProt = _Controle2.TypeProtocole
                End If
                If Not ProtocoleIsValid(_Controle2) Then _ProtocoleNonValide = True
                If _Controle2.NombreVachesPresentes = 0 Then _ContratAvecZeroVP = True
            End If

            If Not _Controle3.IsEmpty Then
                If Not _tmpProt = _Controle3.TypeProtocole Then
                    If Not _tmpProt = 0 Then _ContratDifferents = True
                    _tmpProt = _Controle3.TypeProtocole
                End If
                If Not ProtocoleIsValid(_Controle3) Then _ProtocoleNonValide = True
                If _Controle3.NombreVachesPresentes = 0 Then _ContratAvecZeroVP = True
            End If
        End If
        ' The computed protocol becomes 0 when visits disagree. The billed protocol also becomes 0
        ' when any visit's protocol is invalid for its year.
        _TypeProtocoleCalcule = If(_ContratDifferents, 0, _tmpProt)
        _TypeProtocoleFacture = If(_ProtocoleNonValide, 0, _TypeProtocoleCalcule)

        'Calcul du nombre de cotisations de base
        _NbCotBase = NombreCotisationBaseCalcule

        'Calcul du conseil
        _TypeConseilCalcule = _UL.TypeAdhesion
        _TypeConseilFacture = _UL.TypeAdhesion
        _ConseilNonValide = False
        ' One advice unit is counted unless the type is 0, Vide, SimagriJP or ValorMPM.
        _NbConseilCalcule = If(_TypeConseilCalcule = 0 Or _TypeConseilCalcule = TypageConseilCL.Vide Or _TypeConseilCalcule = TypageConseilCL.SimagriJP Or _TypeConseilCalcule = TypageConseilCL.ValorMPM, 0, 1)
        _NbConseilFacture = _NbConseilCalcule

        ' Validity is judged on the period-end year. An invalid advice zeroes only the billed
        ' type, not the computed type or the counts.
        If Not ConseilIsValid(_UL, _DtFinPeriode) Then _ConseilNonValide = True
        _TypeConseilFacture = If(_ConseilNonValide, 0, _TypeConseilCalcule)

        ' Must follow the reset of _NbVachesFacturees above, because the reduction depends on the
        ' billed cow count.
        CheckReductionConseil(_DtFinPeriode)

        'Calcul de l'option location préleveur robot
        _LocationPreleveurRobotCalcule = (_TypeProtocoleFacture = TypageProtocolePeseeCL.Robot _
                                            Or _TypeProtocoleFacture = TypageProtocolePeseeCL.RobotCapteur _
                                            Or _TypeProtocoleFacture = TypageProtocolePeseeCL.simple_total _
                                            Or _TypeProtocoleFacture = TypageProtocolePeseeCL.simple_SICT _
                                            Or _TypeProtocoleFacture = TypageProtocolePeseeCL.Robot_SICT _
                                            Or _TypeProtocoleFacture = TypageProtocolePeseeCL.Controle_laitier_robot_RSX) _
                                            AndAlso (Not _ExemptLocationPreleveurRobot)
        ' Rental applies only to the six robot-related billed protocols and only when not exempt.
        ' The count then follows NombreLocationPreleveurRobotCalcule.
        _LocationPreleveurRobot = _LocationPreleveurRobotCalcule
        _NbLocationPreleveurRobot = NombreLocationPreleveurRobotCalcule

        OnPropertyChanged("NombreVachesMoyenne") : OnPropertyChanged("LibelleNombreVachesMoyenne")
        OnPropertyChanged("NombreVachesFacturees") : OnPropertyChanged("LibelleNombreVachesFacturees")
        OnPropertyChanged("TypeProtocoleCalcule", "LibelleTypeProtocoleCalcule", "TypeProtocoleFacture")
        OnPropertyChanged("TypeConseilCalcule", "LibelleTypeConseilCalcule", "TypeConseilFacture")
        OnPropertyChanged("NombreConseilCalcule", "LibelleNombreConseilCalcule", "NombreConseilFacture", "LibelleNombreConseilFacture")
        OnPropertyChanged("LocationPreleveurRobotCalcule") : OnPropertyChanged("LocationPreleveurRobot")

        ' Runs last, so the flags set above are already current when errors are rebuilt.
        RefreshErrors()
    End Sub

    ''' <summary>
    ''' Type 0 and visits in years up to 2008 are always accepted. Later visits must appear in the
    ''' protocol dictionary built for the visit's own year.
    ''' </summary>
    Private Shared Function ProtocoleIsValid(pass As PassageCL) As Boolean
        If pass.TypeProtocole = 0 Then Return True
        With pass
            Dim keyDict As TypageProtocolePeseeCL = .TypeProtocole
            Dim anneeDict As New Annee(.DateControle)
            Dim dictProt As New TypeProtocolePeseeCLDictionary(anneeDict)

            If anneeDict <= 2008 Then Return True
            Return dictProt.ContainsKey(keyDict)
        End With
    End Function

    ''' <summary>
    ''' Type 0 and period-end years up to 2010 are always accepted. Later years require the advice
    ''' type to appear in that year's dictionary.
    ''' </summary>
    Private Shared Function ConseilIsValid(ul As UniteLaitiere, dtFinPeriode As DateOnly) As Boolean
        If ul.TypeAdhesion = 0 Then Return True
        With ul
            Dim keyDict As TypageConseilCL = .TypeAdhesion
            Dim anneeDict As New Annee(dtFinPeriode)
            Dim dictConseil As TypeConseilCLDictionary = New TypeConseilCLDictionary(anneeDict)

            If anneeDict <= 2010 Then Return True
            Return dictConseil.ContainsKey(keyDict)
        End With
    End Function

    ''' <summary>
    ''' True only when the period ends in 2011 or 2012 and the billed cows are nonzero and below 40.
    ''' Examples: 35.5 in 2012 gives True, 0 gives False, and 40 gives False.
    ''' </summary>
    Private Sub CheckReductionConseil(dtFinPeriode As DateOnly)
        Dim anneeFin As New Annee(dtFinPeriode)

        OnPropertyChanging("AvecReductionConseil")
        _AvecReducConseil = ((anneeFin = 2011) Or (anneeFin = 2012)) AndAlso (Not _NbVachesFacturees = 0 And _NbVachesFacturees < 40)
        OnPropertyChanged("AvecReductionConseil")
    End Sub

    ''' <summary>
    ''' Any visit change reruns the whole calculation. A single date edit can raise Changed several
    ''' times and so recompute several times.
    ''' </summary>
    Private Sub _Controle_Changed(sender As Object, e As EventArgs) Handles _Controle1.Changed, _Controle2.Changed, _Controle3.Changed
        Calculer()
    End Sub

    ''' <summary>
    ''' Maps a visit's property name to the outer properties ending in its number. An emptiness
    ''' change touches all of them, because each label returns empty text for an empty visit.
    ''' </summary>
    Private Sub _Controle_PropertyChanging(sender As Object, e As PropertyChangingEventArgs) Handles _Controle1.PropertyChanging, _Controle2.PropertyChanging, _Controle3.PropertyChanging
        Dim nCtrl As Integer
        If sender Is _Controle1 Then nCtrl = 1
        If sender Is _Controle2 Then nCtrl = 2
        If sender Is _Controle3 Then nCtrl = 3

        If e.PropertyName = "DateControle" Then
            OnPropertyChanging($"DatePassage{nCtrl}")
            OnPropertyChanging($"LibelleDatePassage{nCtrl}")
        ElseIf e.PropertyName = "TypeProtocole" Then
            OnPropertyChanging($"ProtocolePassage{nCtrl}")
            OnPropertyChanging($"LibelleProtocolePassage{nCtrl}")
        ElseIf e.PropertyName = "NombreVachesPresentes" Then
            OnPropertyChanging($"NombreVPPassage{nCtrl}")
            OnPropertyChanging($"LibelleNombreVPPassage{nCtrl}")
        ElseIf e.PropertyName = "IsEmpty" Then
            OnPropertyChanging($"IsEmptyPassage{nCtrl}")

            OnPropertyChanging($"DatePassage{nCtrl}")
            OnPropertyChanging($"LibelleDatePassage{nCtrl}")

            OnPropertyChanging($"LibelleProtocolePassage{nCtrl}")
            OnPropertyChanging($"ProtocolePassage{nCtrl}")

            OnPropertyChanging($"NombreVPPassage{nCtrl}")
            OnPropertyChanging($"LibelleNombreVPPassage{nCtrl}")
        End If
    End Sub

    ''' <summary>
    ''' Mirror of _Controle_PropertyChanging for the after-change notifications, with the same name
    ''' mapping.
    ''' </summary>
    Private Sub _Controle_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Controle1.PropertyChanged, _Controle2.PropertyChanged, _Controle3.PropertyChanged
        Dim nCtrl As Integer
        If sender Is _Controle1 Then nCtrl = 1
        If sender Is _Controle2 Then nCtrl = 2
        If sender Is _Controle3 Then nCtrl = 3

        If e.PropertyName = "DateControle" Then
            OnPropertyChanged($"DatePassage{nCtrl}")
            OnPropertyChanged($"LibelleDatePassage{nCtrl}")
        ElseIf e.PropertyName = "TypeProtocole" Then
            OnPropertyChanged($"ProtocolePassage{nCtrl}")
            OnPropertyChanged($"LibelleProtocolePassage{nCtrl}")
        ElseIf e.PropertyName = "NombreVachesPresentes" Then
            OnPropertyChanged($"NombreVPPassage{nCtrl}")
            OnPropertyChanged($"LibelleNombreVPPassage{nCtrl}")
        ElseIf e.PropertyName = "IsEmpty" Then
            OnPropertyChanged($"IsEmptyPassage{nCtrl}")

            OnPropertyChanged($"DatePassage{nCtrl}")
            OnPropertyChanged($"LibelleDatePassage{nCtrl}")

            OnPropertyChanged($"ProtocolePassage{nCtrl}")
            OnPropertyChanged($"LibelleProtocolePassage{nCtrl}")

            OnPropertyChanged($"NombreVPPassage{nCtrl}")
            OnPropertyChanged($"LibelleNombreVPPassage{nCtrl}")
        End If
    End Sub

#Region "Classe privée 'PassageCL'"

    ''' <summary>
    ''' One visit: date, protocol from the contract active on that date, and cows present. It raises
    ''' Changed for every effective change so the owner can recompute.
    ''' </summary>
    <Serializable()>
    Private NotInheritable Class PassageCL
        Inherits SerializablePropertyTrackingObject
        Implements ICopyable(Of PassageCL)

#Region "Champs"

        Private _DtControle As DateOnly
        Private _TypeProtocole As TypageProtocolePeseeCL
        ''' <summary>
        ''' Derived from the date alone by MajEmpty: true exactly when the date is the default
        ''' value.
        ''' </summary>
        Private _IsEmpty As Boolean

        Private _NbVP As Integer

        ''' <summary>
        ''' Bounds used by LoadContratFromDate to reject dates outside the period.
        ''' </summary>
        Private _DtDebPeriode As DateOnly
        Private _DtFinPeriode As DateOnly

        Private _NumeroCheptel As IdentifiantCheptel

#End Region

#Region "Evènements"

        ''' <summary>
        ''' Raised after a field changes and before its PropertyChanged, so the owner's Calculer
        ''' runs while the property-change notification is still pending.
        ''' </summary>
        Public Event Changed(sender As Object, e As EventArgs)

        Private Sub OnChanged(e As EventArgs)
            RaiseEvent Changed(Me, e)
        End Sub

#End Region

#Region "Constructeurs"

        Public Sub New(numeroCheptel As IdentifiantCheptel, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly)
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            If dtDebPeriode = DateOnly.MinValue Then Throw New ArgumentNullException(NameOf(dtDebPeriode))
            If dtFinPeriode = DateOnly.MinValue Then Throw New ArgumentNullException(NameOf(dtFinPeriode))

            _TypeProtocole = TypageProtocolePeseeCL.Vide

            _DtDebPeriode = dtDebPeriode
            _DtFinPeriode = dtFinPeriode

            _NumeroCheptel = numeroCheptel

            ' Events raised here reach no handler in ControleLaitierQuarelia, because the visit is
            ' assigned to its WithEvents field only after construction returns.
            Reset()
        End Sub

        ''' <summary>
        ''' Sets the date and cow count directly on the fields, so no Changed event fires and the
        ''' period check in LoadContratFromDate is not applied. MajEmpty then marks the visit
        ''' non-empty when the record has a date.
        ''' </summary>
        Public Sub New(reflet As RefletCL, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly)
            Me.New(reflet.NumeroCheptel, dtDebPeriode, dtFinPeriode)
            _DtControle = reflet.DateControle

            Dim c As ContratPeseeCL = ContratPeseeCL.Load(reflet.NumeroCheptel, reflet.DateControle)
            _TypeProtocole = If(c Is Nothing, TypageProtocolePeseeCL.Vide, c.TypeProtocolePeseeCL)
            _NbVP = reflet.NombreVachesPresentes

            MajEmpty()
        End Sub

#End Region

#Region " Serialisation "

Private Sub New(info As SerializationInfo, context As StreamingContext)
MyBase.New(info, context)
End Sub

<System.Security.SecurityCritical()> _
Public Overrides Sub GetObjectData(info As SerializationInfo,
context As StreamingContext)
MyBase.GetObjectData(info, context)
End Sub

''' <summary>
''' The protocol is written as an Integer and cast back on read. The field order must match
''' InternalDeserializeOwnedData.
''' </summary>
Protected Overrides Sub InternalSerializeOwnedData(writer As Global.GallaTor.FastSerializer.SerializationWriter, context As Object)
If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

MyBase.InternalSerializeOwnedData(writer, context)

With writer
.WriteOptimized(_DtControle)
.WriteOptimized(CType(_TypeProtocole, Integer))
.Write(_IsEmpty)
.WriteOptimized(_NbVP)
.WriteOptimized(_DtDebPeriode)
.WriteOptimized(_DtFinPeriode)
.WriteObject(_NumeroCheptel)
End With
End Sub

Protected Overrides Sub InternalDeserializeOwnedData(reader As Global.GallaTor.FastSerializer.SerializationReader, context As Object)
If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

MyBase.InternalDeserializeOwnedData(reader, context)

With reader
_DtControle = .ReadOptimizedDateOnly()
_TypeProtocole = CType(reader.ReadOptimizedInt32(), TypageProtocolePeseeCL)
_IsEmpty = .ReadBoolean()

_NbVP = reader.ReadOptimizedInt32()

_DtDebPeriode = reader.ReadOptimizedDateOnly()
_DtFinPeriode = reader.ReadOptimizedDateOnly()

_NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
End With
End Sub

#End Region

#Region "ICopyable"

        Public Function Copy() As PassageCL Implements ICopyable(Of PassageCL).Copy
            Return CopyCore()
        End Function

#End Region

#Region "Propriétés"

#Region "Date de contrôle"

        ''' <summary>
        ''' An effective change raises Changed before the protocol is reloaded, so the owner first
        ''' recomputes with the old protocol. LoadContratFromDate and MajEmpty then raise Changed
        ''' again if the protocol or emptiness changes.
        ''' </summary>
        Public Property DateControle As DateOnly
            Get
                Return _DtControle
            End Get
            Set
                If Not _DtControle.Equals(Value) Then
                    OnPropertyChanging("DateControle", "LibelleDateControle")
                    _DtControle = Value
                    OnChanged(EventArgs.Empty)
                    OnPropertyChanged("DateControle", "LibelleDateControle")
                End If

                ' Runs even when the date is unchanged, so setting the same date still rechecks
                ' the period bounds and reloads the contract.
                LoadContratFromDate()
                MajEmpty()
            End Set
        End Property

        Public ReadOnly Property LibelleDateControle As String
            Get
                If Not _IsEmpty Then Return _DtControle.ToShortDateString
                Return String.Empty
            End Get
        End Property

#End Region

#Region "Type de contrat (Protocole)"

        Public ReadOnly Property TypeProtocole As TypageProtocolePeseeCL
            Get
                Return _TypeProtocole
            End Get
        End Property

        Public ReadOnly Property LibelleTypeProtocole As String
            Get
                If _IsEmpty Then
                    Return String.Empty
                Else
                    Dim dict As New TypeProtocolePeseeCLDictionary
                    Return If(dict.ContainsKey(_TypeProtocole), dict.Item(_TypeProtocole), "## ERROR ##")
                End If
            End Get
        End Property

#End Region

#Region "Etat du contrôle"

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _IsEmpty
            End Get

        End Property

#End Region

#Region "Nombre de vaches"

        ''' <summary>
        ''' Changing the count never affects IsEmpty.
        ''' </summary>
        Public Property NombreVachesPresentes As Integer
            Get
                Return _NbVP
            End Get
            Set
                If Not _NbVP.Equals(Value) Then
                    OnPropertyChanging("NombreVachesPresentes", "LibelleNombreVachesPresentes")
                    _NbVP = Value
                    OnChanged(EventArgs.Empty)
                    OnPropertyChanged("NombreVachesPresentes", "LibelleNombreVachesPresentes")
                End If
            End Set
        End Property

        Public ReadOnly Property LibelleNombreVachesPresentes As String
            Get
                If Not _IsEmpty Then Return _NbVP.ToNumberInvariantString
                Return String.Empty
            End Get
        End Property

#End Region

#Region "Libellé complet"

        ''' <summary>
        ''' Example: a visit with 42 cows shows "&lt;date&gt; (42 VP)"; an empty visit shows empty
        ''' text.
        ''' </summary>
        Public ReadOnly Property LibelleComplet As String
            Get
                If Not _IsEmpty Then Return $"{_DtControle.ToShortDateString} ({_NbVP} VP)"
                Return String.Empty
            End Get
        End Property

#End Region

#End Region

        ''' <summary>
        ''' Clears the date, which reloads the protocol as Vide through the setter, sets the count
        ''' to 0, and recomputes emptiness.
        ''' </summary>
        Public Sub Reset()
            DateControle = Nothing
            NombreVachesPresentes = 0

            MajEmpty()
        End Sub

        ''' <summary>
        ''' Raises the events only when emptiness actually flips.
        ''' </summary>
        Private Sub MajEmpty()
            Dim _val As Boolean = (_DtControle = Nothing)
            If Not _IsEmpty = _val Then
                OnPropertyChanging("IsEmpty")
                _IsEmpty = _val
                OnChanged(EventArgs.Empty)
                OnPropertyChanged("IsEmpty")
            End If
        End Sub

        ''' <summary>
        ''' A default date gives Vide. Otherwise the protocol comes from the contract loaded for
        ''' this herd on that date, and Vide is used when no contract is found.
        ''' </summary>
        Private Sub LoadContratFromDate()
            Dim _newProtocole As TypageProtocolePeseeCL
            Select Case _DtControle
                Case Nothing
                    _newProtocole = TypageProtocolePeseeCL.Vide
                Case Else
                    ' A date outside the period is cleared through the setter, which recursively
                    ' reloads with Vide and marks the visit empty. Example: for a January-to-March
                    ' period, an April date is erased.
                    If _DtControle < _DtDebPeriode OrElse _DtControle > _DtFinPeriode Then
                        DateControle = Nothing
                        Return
                    End If

                    Dim contratPassage As ContratPeseeCL = ContratPeseeCL.Load(_NumeroCheptel, _DtControle)
                    _newProtocole = If(contratPassage Is Nothing, TypageProtocolePeseeCL.Vide, contratPassage.TypeProtocolePeseeCL)
            End Select

            If Not _TypeProtocole = _newProtocole Then
                OnPropertyChanging("TypeProtocole", "LibelleTypeProtocole")
                _TypeProtocole = _newProtocole
                OnChanged(EventArgs.Empty)
                OnPropertyChanged("TypeProtocole", "LibelleTypeProtocole")
            End If
        End Sub
    End Class

#End Region

End Class
End Namespace
