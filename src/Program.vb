Imports System.Globalization
Imports System.IO
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.Objets.Extractions.Quarelia
Imports Lordaren.Facturation.Process.Extractions.Quarelia

''' <summary>
''' The start: one command per job. The database file is the setting LORDAREN_BASE (default
''' lordaren.db in the current folder).
''' </summary>
Public Module Program

    Private Const Usage As String =
        "Commandes :" & vbLf &
        "  creer-base [script.sql ...]" & vbLf &
        "  extraire-cl PRESTATION ANNEE PERIODE DEBUT FIN [--departement N] [--max N] [CHEPTEL:Propriete=valeur ...]" & vbLf &
        "  commandes-cpb ANNEE [--departement N] [--max N] [--hcp] [--cpl] [--cpv] [--cplv]"

    Public Function Main(args() As String) As Integer
        Lordaren.Core.Data.NewLordarenDataWorker.ConnectionString = "Data Source=" & If(Environment.GetEnvironmentVariable("LORDAREN_BASE"), "lordaren.db")
        Dim options As New Dictionary(Of String, String)
        Dim valeurs As New List(Of String)
        Dim i As Integer = 1
        While i < args.Length
            If args(i) = "--departement" OrElse args(i) = "--max" Then
                options(args(i).Substring(2)) = args(i + 1)
                i += 1
            ElseIf args(i).StartsWith("--", StringComparison.Ordinal) Then
                options(args(i).Substring(2)) = String.Empty
            Else
                valeurs.Add(args(i))
            End If
            i += 1
        End While
        Dim commande As String = If(args.Length = 0, String.Empty, args(0))
        If commande = "creer-base" Then
            CreerBase(valeurs)
        ElseIf commande = "extraire-cl" AndAlso valeurs.Count >= 5 Then
            ExtraireCl(valeurs, options)
        ElseIf commande = "commandes-cpb" AndAlso valeurs.Count >= 1 Then
            CommandesCpb(valeurs, options)
        Else
            Console.Error.WriteLine(Usage)
            Return 1
        End If
        Return 0
    End Function

    Private Function Departement(options As Dictionary(Of String, String)) As Departement
        Return CType(If(options.ContainsKey("departement"), Integer.Parse(options("departement"), CultureInfo.InvariantCulture), 0), Departement)
    End Function

    Private Function Maximum(options As Dictionary(Of String, String)) As Integer
        Return If(options.ContainsKey("max"), Integer.Parse(options("max"), CultureInfo.InvariantCulture), 0)
    End Function

    Private Function Jour(texte As String) As DateOnly
        Return DateOnly.ParseExact(texte, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs the schema scripts shipped in Sql/, then the scripts given.
    ''' </summary>
    Private Sub CreerBase(scripts As List(Of String))
        Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
        For Each script As String In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "Sql"), "*.sql").OrderBy(Function(f) f).Concat(scripts)
            worker.ExecuteNonQuery(CommandType.Text, File.ReadAllText(script))
            Console.WriteLine($"Script exécuté : {Path.GetFileName(script)}")
        Next
    End Sub

    Private Sub ExtraireCl(valeurs As List(Of String), options As Dictionary(Of String, String))
        Dim prest As Prestation = Prestation.Load(Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia, valeurs(0))
        If prest Is Nothing Then
            Console.Error.WriteLine($"Prestation inconnue : {valeurs(0)}")
            Return
        End If
        Dim lignes As ControleLaitierQuareliaCollection = ControleLaitierQuareliaCollection.Load(New Annee(Integer.Parse(valeurs(1), CultureInfo.InvariantCulture)), prest,
            Departement(options), Maximum(options), valeurs(2), Jour(valeurs(3)), Jour(valeurs(4)))
        If lignes Is Nothing Then Return
        ' Corrections CHEPTEL:Propriete=valeur, set as the list would set them.
        For Each correction As String In valeurs.Skip(5)
            Dim cheptel As String = correction.Substring(0, correction.IndexOf(":"c))
            Dim propriete As String = correction.Substring(cheptel.Length + 1, correction.IndexOf("="c) - cheptel.Length - 1)
            For Each ligne As ControleLaitierQuarelia In lignes.Where(Function(l) l.NumeroCheptel.Numero = cheptel)
                CallByName(ligne, propriete, CallType.Let, correction.Substring(correction.IndexOf("="c) + 1))
            Next
        Next
        For Each ligne As ControleLaitierQuarelia In lignes
            With ligne
                Console.WriteLine($"{.NumeroCheptel} {.NomEleveur} | {.LibelleTypeFacture} | secteur {.SecteurCL} | {.LibelleListeControles}" &
                                  $" | protocole {.LibelleTypeProtocoleCalcule} facturé {CInt(.TypeProtocoleFacture)} | conseil {.LibelleTypeConseilCalcule} x{.LibelleNombreConseilCalcule} facturé {CInt(.TypeConseilFacture)} x{.LibelleNombreConseilFacture}" &
                                  $" | réduction conseil {.AvecReductionConseil} | cotisation de base {.LibelleNombreCotisationBase} | location préleveur robot {.LibelleNombreLocationPreleveurRobot}" &
                                  If(String.IsNullOrEmpty(.Commentaire), String.Empty, $" | {.Commentaire}"))
                For Each erreur In .Errors
                    Console.WriteLine($"    {erreur}")
                Next
            End With
        Next
    End Sub

    Private Sub CommandesCpb(valeurs As List(Of String), options As Dictionary(Of String, String))
        Dim an As New Annee(Integer.Parse(valeurs(0), CultureInfo.InvariantCulture))
        Dim extracteur As New CotisationEcbQuareliaExtractor()
        extracteur.Rechercher(an, String.Empty, Departement(options), Maximum(options),
                              options.ContainsKey("hcp"), options.ContainsKey("cpl"), options.ContainsKey("cpv"), options.ContainsKey("cplv"))
        Dim trouves As List(Of CotisationCpb) = CType(extracteur.Data, CotisationCpbCollection).ToList()
        extracteur.SelectAll()
        extracteur.GenerateCommandes(an, String.Empty)
        For Each cheptel As CotisationCpb In trouves.Except(CType(extracteur.Data, CotisationCpbCollection))
            Console.WriteLine($"Commande enregistrée : {cheptel.NumCheptel} {cheptel.NomEleveur}")
        Next
    End Sub

End Module
