Imports System.ComponentModel
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.Objets.Extractions.Quarelia

''' <summary>
''' Tests the dairy recording extraction. Each herd built by Cheptel becomes one
''' ControleLaitierQuarelia line; the tests check its error codes, average cow counts, protocol,
''' advice and billing values, and how its editable text properties recompute them. Unlike the other
''' classes, this one loads no example data.
''' </summary>
Public Class ControleLaitierTests
    Inherits Base

    Public Sub New()
        ' Reference rows used by every test: protocol types 10, 2 and 11 match the A4, Robot and
        ' AT4 field sets that Cheptel writes. Advice types are 20, 1 and 30. The 2015 and 2012
        ' service cards leave out protocol 11 and advice 30. Prestation 1 (CRAEL, CL_FACT) is the
        ' one that Charger and extraire-cl load.
        Executer("INSERT INTO TYPE_PROTOCOLE_PESEE_CL VALUES (10, 'A4', 'E', '2', '4', 0), (2, 'Robot', 'E', 'R', '4', 1), (11, 'AT4', 'E', 'T', '4', 0);
                  INSERT INTO TYPE_CONSEIL_CL VALUES (20, 'Conseil complet', 3), (1, 'Sans conseil', 0), (30, 'Ancien conseil', 3);
                  INSERT INTO CARTE_SERVICE_CL VALUES (2015, 'PROTOCOLE', 10), (2015, 'PROTOCOLE', 2), (2015, 'CONSEIL', 20), (2015, 'CONSEIL', 1), (2012, 'CONSEIL', 20), (2012, 'PROTOCOLE', 10);
                  INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie) VALUES (1, 'CRAEL', 'CL_FACT', 'CLAIT');")
    End Sub

    ''' <summary>
    ''' A herd with its holder since 2010, its dairy unit and its contracts ("debut/fin/protocole", fin
    ''' empty when open, protocole A4, Robot, AT4 or another code) and visits ("date=vaches").
    ''' </summary>
    Private Shared Sub Cheptel(numero As String, contrats As String, visites As String, Optional conseil As Integer = 20, Optional passages As Integer = 3)
        ' The holder is active from 2010 with no end date and 50 bovines; the dairy unit row
        ' carries the advice code, its label "Conseil n" and the number of passages.
        Executer($"INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1, Commune, NombreBovins) VALUES ('{numero}', 1, '{numero}', '2010-01-01', NULL, 'ELEVEUR {numero}', 'COMMUNE', 50);
                   INSERT INTO CL_UL VALUES ('{numero}', {conseil}, 'Conseil {conseil}', {passages}, '2', 'S1');")
        ' Each contract "debut/fin/protocole" is split on "/". For "2014-01-01//A4", c(1) is empty
        ' and the end date becomes NULL.
        For Each contrat As String In contrats.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            Dim c() As String = contrat.Split("/"c)
            ' The protocol name picks the four protocol columns; any other name gets X values that
            ' match no protocol type.
            Dim champs As String = If(c(2) = "Robot", "'E', 'R', '4', 1", If(c(2) = "AT4", "'E', 'T', '4', 0", If(c(2) = "A4", "'E', '2', '4', 0", "'X', 'X', 'X', 0")))
            ' The sector is "S-" plus the start date, so a test can tell which contract a line
            ' used.
            Executer($"INSERT INTO CONTRAT_PESEE_CL (NumeroCheptel, DateDebutContrat, DateFinContrat, Secteur, ResponsableMesure, CodeNombreTraiteObserve, FrequencePassage, PresenceRobot)
                       VALUES ('{numero}', '{c(0)}', {If(c(1) = "", "NULL", $"'{c(1)}'")}, 'S-{c(0)}', {champs})")
        Next
        For Each visite As String In visites.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            ' Each "date=vaches" visit becomes one REFLET_CL row; the count is inserted unquoted,
            ' as a number.
            Executer($"INSERT INTO REFLET_CL VALUES ('{numero}', '{visite.Split("="c)(0)}', {visite.Split("="c)(1)})")
        Next
    End Sub

    ''' <summary>
    ''' Loads the lines of January to March with period code "03" straight from the library, keyed
    ''' by herd number; a duplicate herd number would make ToDictionary throw.
    ''' </summary>
    Private Shared Function Charger(Optional an As Integer = 2015) As Dictionary(Of String, ControleLaitierQuarelia)
        Return ControleLaitierQuareliaCollection.Load(New Annee(an), Prestation.Load("CRAEL", "CL_FACT"), Nothing, 0, "03",
                                                      New DateOnly(an, 1, 1), New DateOnly(an, 3, 31)).ToDictionary(Function(l) l.NumeroCheptel.Numero)
    End Function

    ''' <summary>
    ''' The line's error codes in the order the line holds them, so they can be compared with
    ''' arrays.
    ''' </summary>
    Private Shared Function Codes(ligne As ControleLaitierQuarelia) As Integer()
        Return ligne.Errors.Select(Function(e) e.Code).ToArray()
    End Function

    <Fact>
    Public Sub ExtraireCl_ImprimeUneLigneParCheptelAvecSesErreurs()
        ' Only 67000001 gets an automatic debit membership, and it prints as Prélèvement. Its
        ' visits average (40 + 42 + 45) / 3 = 42.33.
        Cheptel("67000001", "2014-01-01//A4", "2015-01-12=40 2015-02-10=42 2015-03-09=45")
        Cheptel("68000002", "2014-06-01//Robot", "2015-01-20=60 2015-03-02=0", conseil:=1, passages:=0)
        Cheptel("68000003", "2014-06-01//A4", "2015-01-20=10")
        Executer("INSERT INTO ADHESION_PREL_AUTO (Numero, TypeTiers, NumeroDetenteur, CodeOrganisme, CodeCategorie, DateDebut) VALUES ('67000001', 1, '67000001', 'CRAEL', 'CLAIT', '2012-01-01')")

        ' The department filter keeps only the 67 herd, so the output has exactly one line.
        Dim r = Lancer("extraire-cl", "CL_FACT", "2015", "03", "2015-01-01", "2015-03-31", "--departement", "67")
        Assert.Equal(0, r.Code)
        Dim lignes() As String = r.Sortie.Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries)
        Assert.Single(lignes)
        Assert.StartsWith("67000001 ELEVEUR 67000001 | Prélèvement | secteur S-2014-01-01 |", lignes(0))
        Assert.Contains("Moy: 42.33 Fact: 42.33 | protocole A4 facturé 10 | conseil Conseil complet x1.00 facturé 20 x1.00", lignes(0))

        ' The trailing "herd:property=value" argument edits a line before printing. Raising
        ' passage 2 from 0 to 58 gives (60 + 58) / 2 = 59.00 and removes error 24. 68000003 must
        ' not appear in this run.
        r = Lancer("extraire-cl", "CL_FACT", "2015", "03", "2015-01-01", "2015-03-31", "--max", "1", "--departement", "68", "68000002:LibelleNombreVPPassage2=58")
        Assert.Contains("68000002 ELEVEUR 68000002 | Facture |", r.Sortie)
        Assert.Contains("Moy: 59.00 Fact: 59.00 | protocole Robot facturé 2 | conseil Sans conseil x0.00", r.Sortie)
        Assert.Contains("location préleveur robot 1.00", r.Sortie)
        Assert.DoesNotContain("[24]", r.Sortie)
        Assert.DoesNotContain("68000003", r.Sortie)
    End Sub

    <Fact>
    Public Sub CorrigerUneLigne_RecalculeEtRafraichitLesErreurs()
        ' The A4 contract ends on 31 January and the Robot one starts on 1 February. With passage
        ' 2 at zero, the line starts with codes 5, 23 and 24 and a computed protocol of 0.
        Cheptel("67000001", "2014-01-01/2015-01-31/A4 2015-02-01//Robot", "2015-01-12=40 2015-02-10=0")
        Dim ligne As ControleLaitierQuarelia = Charger()("67000001")
        Assert.Equal({5, 23, 24}, Codes(ligne))
        Assert.Equal(0, CInt(ligne.TypeProtocoleCalcule))

        Dim notifiees As New List(Of String)
        ' Records every property name the line notifies, to show that derived values raise
        ' PropertyChanged when a text property is set.
        AddHandler ligne.PropertyChanged, Sub(s As Object, e As PropertyChangedEventArgs) notifiees.Add(e.PropertyName)
        ligne.LibelleNombreVPPassage2 = "44"
        ' The fr-FR culture is set around the day-first date text, then the invariant culture that
        ' Base set is put back for the rest of the test.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("fr-FR")
        ligne.LibelleDatePassage1 = "20/02/2015"
        Globalization.CultureInfo.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ' Once passage 1 is on 20 February, both visits fall in the Robot contract: the average is
        ' (40 + 44) / 2 = 42, the protocol is Robot, the robot rental is 1, and codes 23 and 24
        ' are gone.
        Assert.Equal(42D, ligne.NombreVachesMoyenne)
        Assert.Equal(TypageProtocolePeseeCL.Robot, ligne.TypeProtocoleCalcule)
        Assert.Equal(1D, ligne.NombreLocationPreleveurRobot)
        Assert.DoesNotContain(23, Codes(ligne))
        Assert.DoesNotContain(24, Codes(ligne))
        Assert.Contains("ProtocolePassage1", notifiees)

        ' A passage date after the 31 March period end empties passage 2, so the average falls
        ' back to passage 1 alone, 40.
        ligne.LibelleDatePassage2 = "2015-05-01"
        Assert.True(ligne.IsEmptyPassage2)
        Assert.Equal(40D, ligne.NombreVachesMoyenne)

        ' The billed count can be set apart from the average, which keeps its value of 40.
        ligne.LibelleNombreVachesFacturees = "35"
        Assert.Equal((35D, 40D), (ligne.NombreVachesFacturees, ligne.NombreVachesMoyenne))
    End Sub

    <Fact>
    Public Sub Regles_ErreursDesContrats()
        ' Two open contracts overlapping in 2015 give codes 2 and 5, and the later contract's
        ' sector is used. A contract starting inside the period gives 3, one ending inside it
        ' gives 4, and an unknown protocol gives 6. Only codes below 10 are compared.
        Cheptel("67000001", "2014-01-01//A4 2015-02-01//Robot", "2015-02-10=30")
        Cheptel("67000002", "2015-02-01//A4", "2015-02-10=30")
        Cheptel("67000003", "2014-01-01/2015-02-28/A4", "2015-02-10=30")
        Cheptel("67000004", "2014-01-01//inconnu", "2015-02-10=30")
        Dim lignes = Charger()
        Assert.Equal({2, 5}, Codes(lignes("67000001")).Where(Function(c) c < 10))
        Assert.Equal("S-2015-02-01", lignes("67000001").SecteurCL)
        Assert.Equal({3}, Codes(lignes("67000002")).Where(Function(c) c < 10))
        Assert.Equal({4}, Codes(lignes("67000003")).Where(Function(c) c < 10))
        Assert.Equal({6}, Codes(lignes("67000004")).Where(Function(c) c < 10))

        ' A line built directly with an empty contract list raises code 1.
        Dim sansContrat As New ControleLaitierQuarelia(UniteLaitiere.Load(New IdentifiantCheptel("67000002")), Lordaren.Elevage.Objets.Arsoe.Cheptel.Load(New IdentifiantCheptel("67000002"), New DateOnly(2015, 3, 31)),
                                                       New List(Of ContratPeseeCL), "03", New DateOnly(2015, 1, 1), New DateOnly(2015, 3, 31))
        Assert.Contains(1, Codes(sansContrat))
    End Sub

    <Fact>
    Public Sub Regles_ControlesEtProtocoles()
        ' With no visit the line has only code 21 and an average of 0; with four visits in the
        ' quarter it has code 22, 4 passages and an average of 11.
        Cheptel("67000001", "2014-01-01//A4", "")
        Cheptel("67000002", "2014-01-01//A4", "2015-01-05=10 2015-01-25=11 2015-02-15=12 2015-03-05=13")
        Cheptel("67000003", "2014-01-01//AT4", "2015-01-05=10")
        Dim lignes = Charger()
        Assert.Equal({21}, Codes(lignes("67000001")))
        Assert.Equal(0D, lignes("67000001").NombreVachesMoyenne)
        Assert.Equal({22}, Codes(lignes("67000002")))
        Assert.Equal(11D, lignes("67000002").NombreVachesMoyenne)
        Assert.Equal(4, lignes("67000002").NombrePassages)
        Assert.Equal({25}, Codes(lignes("67000003")))
        ' AT4 is computed as protocol 11, a type left off the 2015 card, yet it is billed as 0
        ' with code 25.
        Assert.Equal(11, CInt(lignes("67000003").TypeProtocoleCalcule))
        Assert.Equal(0, CInt(lignes("67000003").TypeProtocoleFacture))
    End Sub

    <Fact>
    Public Sub Regles_ConseilEtReduction()
        ' Year 2012, checked against the 2012 card. Advice 0 matches no advice type and gives 31.
        ' Advice 30 is off the card: it gives 33, is counted once, is billed as 0 and still earns
        ' the advice reduction. Two passages give 32 and no reduction.
        Cheptel("67000001", "2011-01-01//A4", "2012-01-05=35", conseil:=0)
        Cheptel("67000002", "2011-01-01//A4", "2012-01-05=35", conseil:=30)
        Cheptel("67000003", "2011-01-01//A4", "2012-01-05=40", passages:=2)
        Dim lignes = Charger(2012)
        Assert.Equal({31}, Codes(lignes("67000001")))
        Assert.Equal({33}, Codes(lignes("67000002")))
        Assert.Equal(1D, lignes("67000002").NombreConseilCalcule)
        Assert.Equal(0, CInt(lignes("67000002").TypeConseilFacture))
        Assert.True(lignes("67000002").AvecReductionConseil)
        Assert.Equal({32}, Codes(lignes("67000003")))
        Assert.False(lignes("67000003").AvecReductionConseil)
    End Sub

    <Fact>
    Public Sub Regles_ModeDeFacturationEtLocationRobot()
        Cheptel("67000001", "2014-01-01//Robot", "2015-01-05=30")
        Cheptel("67000002", "2014-01-01//Robot", "2015-01-05=30")
        Cheptel("67000003", "2014-01-01//Robot", "2015-01-05=30")
        Cheptel("67000004", "2014-01-01//A4", "2015-01-05=30")
        ' Debit membership goes to herds 67000001 and 67000002. The holder of 67000002 ends on 31
        ' January and a different holder starts on 1 February. Complements FACL_DPRLO, FACL_PRXLO,
        ' FACL_BADCO and FACL_BAXCO go to herds 2, 3, 4 and 3 respectively.
        Executer("UPDATE TIERS SET DateFinActivite = '2015-01-31' WHERE Numero = '67000002';
                  INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1, Commune, NombreBovins) VALUES ('67000002', 1, '67999999', '2015-02-01', NULL, 'REPRENEUR', 'COMMUNE', 50);
                  INSERT INTO ADHESION_PREL_AUTO (Numero, TypeTiers, NumeroDetenteur, CodeOrganisme, CodeCategorie, DateDebut) VALUES
                      ('67000001', 1, '67000001', 'CRAEL', 'CLAIT', '2012-01-01'), ('67000002', 1, '67000002', 'CRAEL', 'CLAIT', '2012-01-01');
                  INSERT INTO CHEPTEL_COMPLEMENT VALUES ('67000002', 'FACL_DPRLO', 'CRAEL', '2014-01-01', NULL), ('67000003', 'FACL_PRXLO', 'CRAEL', '2014-01-01', NULL),
                      ('67000004', 'FACL_BADCO', 'CRAEL', '2014-01-01', NULL), ('67000003', 'FACL_BAXCO', 'CRAEL', '2014-01-01', NULL);")
        Dim lignes = Charger()
        ' The herd with debit membership and no complement is billed as P, with a full robot
        ' rental and a full base levy.
        Assert.Equal(("P", 1D, 1D), (lignes("67000001").TypeFacture, lignes("67000001").NombreLocationPreleveurRobot, lignes("67000001").NombreCotisationBase))
        ' The herd whose holder changes mid-period is billed as F, with half a robot rental and
        ' codes 11 and 12.
        Assert.Equal(("F", 0.5D, 1D), (lignes("67000002").TypeFacture, lignes("67000002").NombreLocationPreleveurRobot, lignes("67000002").NombreCotisationBase))
        Assert.Equal({11, 12}, Codes(lignes("67000002")))
        ' Editing a copy leaves codes 11 and 12 in place, so the recompute keeps these holder and
        ' complement errors.
        Dim copie As ControleLaitierQuarelia = lignes("67000002").Copy()
        copie.LibelleNombreVPPassage1 = "31"
        Assert.Equal({11, 12}, Codes(copie))
        ' 67000003 gets neither a rental nor a base levy. 67000004 gets no rental and half a base
        ' levy.
        Assert.Equal((False, 0D, 0D), (lignes("67000003").LocationPreleveurRobot, lignes("67000003").NombreLocationPreleveurRobot, lignes("67000003").NombreCotisationBase))
        Assert.Equal((False, 0D, 0.5D), (lignes("67000004").LocationPreleveurRobot, lignes("67000004").NombreLocationPreleveurRobot, lignes("67000004").NombreCotisationBase))
    End Sub

End Class
