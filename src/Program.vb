Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.Publipostages
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.Objets.ModeleCommande
Imports Lordaren.Facturation.Objets.Extractions.Quarelia
Imports Lordaren.Facturation.Process.Extractions.Quarelia

''' <summary>
''' The start: one command per job; the settings are read by Parametres.Charger.
''' </summary>
Public Module Program

    ''' <summary>
    ''' Executer prints this text to standard error whenever the command is unknown or its number of
    ''' positional values does not fit a branch. It has to match the branches there.
    ''' </summary>
    Private Const Usage As String =
        "Commandes :" & vbLf &
        "  creer-base [script.sql ...]" & vbLf &
        "  extraire-cl PRESTATION ANNEE PERIODE DEBUT FIN [--departement N] [--max N] [CHEPTEL:Propriete=valeur ...]" & vbLf &
        "  commandes-cpb ANNEE [--departement N] [--max N] [--hcp] [--cpl] [--cpv] [--cplv]" & vbLf &
        "  editions" & vbLf &
        "  editer EDITION ANNEE MODE ID ... [--facture]" & vbLf &
        "  reediter EDITION ID_HISTORIQUE MODE" & vbLf &
        "  reponse EDITION ID_HISTORIQUE CODE" & vbLf &
        "  non-reponses EDITION ANNEE [--departement N]" & vbLf &
        "  relancer EDITION ANNEE JOURS [--max N]" & vbLf &
        "  masse EDITION ANNEE TYPE_COTISATION MODE [--departement N] [--max N] [--editees] [--hcp] [--cpl] [--cpv] [--cplv]" & vbLf &
        "  bon-commande ID_COMMANDE"

    Public Function Main(args() As String) As Integer
        ' The settings are loaded first because they set the connection string and folders that
        ' every command below uses.
        Parametres.Charger()
        Dim options As New Dictionary(Of String, String)
        Dim valeurs As New List(Of String)
        ' args(0) is the command, so option parsing starts at index 1.
        Dim i As Integer = 1
        While i < args.Length
            ' These two options take the next argument as their value, stored under the name
            ' without its dashes. For example, "--max 50" gives options("max") = "50", and i then
            ' skips the consumed value.
            If args(i) = "--departement" OrElse args(i) = "--max" Then
                options(args(i).Substring(2)) = args(i + 1)
                i += 1
            ElseIf args(i).StartsWith("--", StringComparison.Ordinal) Then
                ' Every other flag is stored with an empty value, because callers only test its
                ' presence through ContainsKey. A repeated option overwrites the earlier one.
                options(args(i).Substring(2)) = String.Empty
            Else
                valeurs.Add(args(i))
            End If
            i += 1
        End While
        Dim commande As String = If(args.Length = 0, String.Empty, args(0))
        Try
            Return Executer(commande, valeurs, options)
        Catch ex As Exception
            ' Editer calls AjouterElement through MethodInfo.Invoke, which wraps the real
            ' exception, so one level is unwrapped to show its message. Any failure returns 2, a
            ' usage error returns 1 and success returns 0.
            Dim cause As Exception = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
            Console.Error.WriteLine($"Erreur : {cause.Message}")
            Return 2
        End Try
    End Function

    Private Function Executer(commande As String, valeurs As List(Of String), options As Dictionary(Of String, String)) As Integer
        If commande = "creer-base" Then
            CreerBase(valeurs)
        ElseIf commande = "extraire-cl" AndAlso valeurs.Count >= 5 Then
            ExtraireCl(valeurs, options)
        ElseIf commande = "commandes-cpb" AndAlso valeurs.Count >= 1 Then
            CommandesCpb(valeurs, options)
        ElseIf commande = "editions" Then
            ListerEditions()
        ElseIf commande = "editer" AndAlso valeurs.Count >= 4 Then
            Editer(valeurs, options.ContainsKey("facture"))
        ElseIf commande = "reediter" AndAlso valeurs.Count = 3 Then
            Reediter(valeurs)
        ElseIf commande = "reponse" AndAlso valeurs.Count = 3 Then
            Reponse(valeurs)
        ElseIf commande = "non-reponses" AndAlso valeurs.Count = 2 Then
            ' The edition must implement ISuiviReponse; otherwise the CType throws and Main
            ' returns 2. No document is written, so only the histories are printed.
            Dim pub As Object = Edition(valeurs(0), AnneeDe(valeurs(1)))
            CType(pub, ISuiviReponse).RechercheNonReponse(Departement(options))
            Imprimer(pub, Array.Empty(Of String)())
        ElseIf commande = "relancer" AndAlso valeurs.Count = 3 Then
            Dim pub As Object = Edition(valeurs(0), AnneeDe(valeurs(1)))
            ' The third value is a number of days, passed along with the --max option. The
            ' documents are always produced in Rappel mode.
            CType(pub, IEditionRelance).RechercheRelance(Maximum(options), Integer.Parse(valeurs(2), CultureInfo.InvariantCulture))
            Imprimer(pub, pub.Editer(ModeEditionDocument.Rappel))
        ElseIf commande = "masse" AndAlso valeurs.Count = 4 Then
            Dim pub As Object = Edition(valeurs(0), AnneeDe(valeurs(1)))
            ' TYPE_COTISATION is an id loaded from the database; an unknown id stops the command.
            Dim typeCotis As TypeCotisation = TypeCotisation.Load(Integer.Parse(valeurs(2), CultureInfo.InvariantCulture))
            If typeCotis Is Nothing Then Throw New ArgumentException($"Type de cotisation inconnu : {valeurs(2)}")
            ' --editees selects the editions already made, and its absence selects those not yet
            ' made. The four category flags are passed as booleans.
            CType(pub, IEditionMasseCotisationElevage).RechercheEditMasse(Maximum(options), typeCotis, Departement(options),
                If(options.ContainsKey("editees"), UIWorkers.ModeRechercheMasse.Editees, UIWorkers.ModeRechercheMasse.NonEditees),
                options.ContainsKey("hcp"), options.ContainsKey("cpl"), options.ContainsKey("cpv"), options.ContainsKey("cplv"))
            Imprimer(pub, pub.Editer(Mode(valeurs(3))))
        ElseIf commande = "bon-commande" AndAlso valeurs.Count = 1 Then
            BonCommande(Integer.Parse(valeurs(0), CultureInfo.InvariantCulture))
        Else
            Console.Error.WriteLine(Usage)
            Return 1
        End If
        Return 0
    End Function

    Private Function Departement(options As Dictionary(Of String, String)) As Departement
        ' When the option is absent, the value 0 is cast to Departement. Any given number, such as
        ' 67, is cast without a check against the enum's members.
        Return CType(If(options.ContainsKey("departement"), Integer.Parse(options("departement"), CultureInfo.InvariantCulture), 0), Departement)
    End Function

    Private Function Maximum(options As Dictionary(Of String, String)) As Integer
        ' When --max is absent, 0 is passed; its meaning is left to the search that receives it.
        Return If(options.ContainsKey("max"), Integer.Parse(options("max"), CultureInfo.InvariantCulture), 0)
    End Function

    Private Function AnneeDe(texte As String) As Annee
        Return New Annee(Integer.Parse(texte, CultureInfo.InvariantCulture))
    End Function

    Private Function Jour(texte As String) As DateOnly
        ' Only the form yyyy-MM-dd is accepted; any other form throws, and Main returns 2.
        Return DateOnly.ParseExact(texte, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs the schema scripts shipped in Sql/, then the scripts given.
    ''' </summary>
    Private Sub CreerBase(scripts As List(Of String))
        ' One worker runs every script. Each file is sent whole as a single command text.
        Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
        ' The shipped scripts run in the sorted order of their paths, so their names set the
        ' order. The scripts given on the command line follow, in the order given.
        For Each script As String In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "Sql"), "*.sql").OrderBy(Function(f) f).Concat(scripts)
            worker.ExecuteNonQuery(CommandType.Text, File.ReadAllText(script))
            Console.WriteLine($"Script exécuté : {Path.GetFileName(script)}")
        Next
    End Sub

    Private Sub ExtraireCl(valeurs As List(Of String), options As Dictionary(Of String, String))
        Dim prest As Prestation = Prestation.Load(Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia, valeurs(0))
        ' An unknown service prints an error but returns normally, so the exit code is still 0.
        If prest Is Nothing Then
            Console.Error.WriteLine($"Prestation inconnue : {valeurs(0)}")
            Return
        End If
        Dim lignes As ControleLaitierQuareliaCollection = ControleLaitierQuareliaCollection.Load(AnneeDe(valeurs(1)), prest,
            Departement(options), Maximum(options), valeurs(2), Jour(valeurs(3)), Jour(valeurs(4)))
        If lignes Is Nothing Then Return
        ' Corrections CHEPTEL:Propriete=valeur, set as the list would set them.
        For Each correction As String In valeurs.Skip(5)
            ' A correction such as "12345:Commentaire=a=b" gives the herd "12345", the property
            ' "Commentaire" and the value "a=b", because only the first '=' splits the text. A
            ' missing ':' or '=' makes Substring throw.
            Dim cheptel As String = correction.Substring(0, correction.IndexOf(":"c))
            Dim propriete As String = correction.Substring(cheptel.Length + 1, correction.IndexOf("="c) - cheptel.Length - 1)
            ' The correction applies to every line of that herd. A herd with no line is skipped
            ' silently.
            For Each ligne As ControleLaitierQuarelia In lignes.Where(Function(l) l.NumeroCheptel.Numero = cheptel)
                ' CallByName with CallType.Let goes through the property's setter with late
                ' binding and converts the text to the property's type. An unknown property name
                ' throws.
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
        Dim an As Annee = AnneeDe(valeurs(0))
        Dim extracteur As New CotisationEcbQuareliaExtractor()
        extracteur.Rechercher(an, String.Empty, Departement(options), Maximum(options),
                              options.ContainsKey("hcp"), options.ContainsKey("cpl"), options.ContainsKey("cpv"), options.ContainsKey("cplv"))
        ' The found elements are copied before GenerateCommandes runs so that they can be compared
        ' with Data afterwards.
        Dim trouves As List(Of CotisationCpb) = CType(extracteur.Data, CotisationCpbCollection).ToList()
        ' Everything found is ticked before the orders are generated.
        extracteur.SelectAll()
        extracteur.GenerateCommandes(an, String.Empty)
        ' A herd is reported as recorded when it was found before GenerateCommandes and is no
        ' longer in Data afterwards. Except compares them with CotisationCpb's own equality.
        For Each cheptel As CotisationCpb In trouves.Except(CType(extracteur.Data, CotisationCpbCollection))
            Console.WriteLine($"Commande enregistrée : {cheptel.NumCheptel} {cheptel.NomEleveur}")
        Next
    End Sub

    ''' <summary>
    ''' The type of entity of an edition class (a billing edition or an archived letter), or
    ''' Nothing when the class is not an edition.
    ''' </summary>
    Private Function TypeEntite(t As Type) As Type
        ' The loop climbs the base types until it finds a generic base built from either
        ' definition. For example, a class deriving from FacturationBasePublipostage(Of Facture)
        ' yields Facture.
        Dim b As Type = t
        While b IsNot Nothing
            If b.IsGenericType AndAlso (b.GetGenericTypeDefinition() Is GetType(FacturationBasePublipostage(Of )) OrElse b.GetGenericTypeDefinition() Is GetType(Lordaren.Elevage.Editions.ElevageBaseArchivePublipostage(Of ))) Then Return b.GetGenericArguments()(0)
            b = b.BaseType
        End While
        Return Nothing
    End Function

    Private Function EstArchive(t As Type) As Boolean
        ' The archive base is closed over the entity type and tested against t. The callers pass
        ' only edition types, since a non-edition would give Nothing to MakeGenericType, which
        ' throws.
        Return GetType(Lordaren.Elevage.Editions.ElevageBaseArchivePublipostage(Of )).MakeGenericType(TypeEntite(t)).IsAssignableFrom(t)
    End Function

    Private Function Editions() As IEnumerable(Of Type)
        ' Every concrete type in this assembly that has an entity type counts as an edition. They
        ' are sorted by simple name, and Edition looks them up by that name.
        Return GetType(Program).Assembly.GetTypes().Where(Function(t) Not t.IsAbstract AndAlso TypeEntite(t) IsNot Nothing).OrderBy(Function(t) t.Name)
    End Function

    Private Function Edition(nom As String, annee As Annee) As Object
        Dim t As Type = Editions().FirstOrDefault(Function(e) e.Name = nom)
        If t Is Nothing Then Throw New ArgumentException($"Édition inconnue : {nom}")
        ' A first instance is built with the parameterless constructor only to read the years the
        ' edition serves. The first and last of those years bound the range shown in the refusal.
        Dim annees As AnneeCollection = Activator.CreateInstance(t).Annees
        If Not annees.Contains(annee) Then Throw New ArgumentException($"L'édition {nom} ne sert que les années {annees(0)} à {annees.Last()} : {annee} est refusée.")
        ' An archive edition is built from the year alone, and a billing edition from Nothing and
        ' the year. Activator chooses the constructor from these arguments.
        Return Activator.CreateInstance(t, If(EstArchive(t), New Object() {annee}, New Object() {Nothing, annee}))
    End Function

    Private Function Mode(nom As String) As ModeEditionDocument
        ' Enum.Parse is case-sensitive here and also accepts a numeric string.
        Return CType([Enum].Parse(GetType(ModeEditionDocument), nom), ModeEditionDocument)
    End Function

    Private Sub ListerEditions()
        For Each t As Type In Editions()
            Dim e As Object = Activator.CreateInstance(t)
            ' These members are read by late binding on a throwaway instance of each edition.
            Console.WriteLine($"{t.Name} | {e.CodeModele} | {e.Titre} | {e.Annees(0)}-{e.Annees(e.Annees.Count - 1)} | {If(e.ShowInList, "dans la liste", "hors liste")}")
        Next
    End Sub

    ''' <summary>
    ''' The entity of that id for an edition: an invoice, the levy of an invoice, an order, a
    ''' mandate, or a tiers (its number, then /type when it is not 1).
    ''' </summary>
    Private Function Entite(t As Type, id As String) As Object
        Dim e As Object
        If t Is GetType(Lordaren.InterServices.Objets.Tiers) Then
            ' For example, "A123/2" gives number A123 with TypeTiers 2, and "A123" gives type 1.
            ' The tiers is loaded as it stands today, through ChargerTiers.
            Dim parties() As String = id.Split("/"c)
            e = ChargerTiers(New Lordaren.InterServices.Objets.IdentifiantTiers(parties(0), CType(If(parties.Length > 1, CInt(parties(1)), 1), Lordaren.Core.Entities.TypeTiersEnum)))
        Else
            Dim numero As Integer = Integer.Parse(id, CultureInfo.InvariantCulture)
            ' Types other than Cotisation, Commande and AdhesionPrelAuto, Facture among them, are
            ' loaded as invoices.
            Select Case t
                Case GetType(Cotisation) : e = Cotisation.Load(numero)
                Case GetType(Commande) : e = Commande.Load(numero)
                Case GetType(AdhesionPrelAuto) : e = AdhesionPrelAuto.Load(numero)
                Case Else : e = Facture.Load(numero)
            End Select
        End If
        ' One unknown id stops the whole command before any document is produced.
        If e Is Nothing Then Throw New ArgumentException($"Aucun élément {id} de type {t.Name}.")
        Return e
    End Function

    Private Sub Imprimer(pub As Object, fichiers As IReadOnlyList(Of String))
        For Each f As String In fichiers
            Console.WriteLine($"Document écrit : {f}")
        Next
        For Each e As Object In pub.Elements
            ' Archive editions get no billing history, so the loop stops at their first element.
            If EstArchive(pub.GetType()) Then Exit For
            ' The history is looked up for each element and the edition's document type; nothing
            ' is printed when there is none.
            Dim histo As EditHistoFact = EditHistoFact.Charger(e, pub.TypeDocument)
            If histo IsNot Nothing Then Console.WriteLine($"Historique {histo.IdEditHisto} ({e}) : " & String.Join(", ", histo.EditHistoViewCollection.Select(Function(v) $"rang {v.Rang} le {v.DateHeureEdition:g}{If(v.CodeReponse Is Nothing, "", $" réponse {v.CodeReponse}")}")))
        Next
    End Sub

    ''' <summary>
    ''' Runs an edition for a year and a mode on the entities given by id, each added through
    ''' AjouterElement (by invoice with --facture when the edition takes them).
    ''' </summary>
    Private Sub Editer(valeurs As List(Of String), parFacture As Boolean)
        Dim pub As Object = Edition(valeurs(0), AnneeDe(valeurs(1)))
        ' With --facture, the elements are invoices whatever the edition's own entity type is. The
        ' interface is closed over the chosen type, so pub must implement IEditionPonctuelle of
        ' that type for Invoke to succeed.
        Dim t As Type = If(parFacture, GetType(Facture), TypeEntite(pub.GetType()))
        Dim ajouter As MethodInfo = GetType(IEditionPonctuelle(Of )).MakeGenericType(t).GetMethod("AjouterElement")
        ' The ids follow the edition, the year and the mode, and are added in the order given.
        For Each id As String In valeurs.Skip(3)
            ajouter.Invoke(pub, {Entite(t, id)})
        Next
        Imprimer(pub, pub.Editer(Mode(valeurs(2))))
    End Sub

    ''' <summary>
    ''' Records the reply to the last letter of a history entry.
    ''' </summary>
    Private Sub Reponse(valeurs As List(Of String))
        ' The year of the edition comes from the history entry, not from the command line.
        Dim histo As EditHistoFact = EditHistoFact.Load(Integer.Parse(valeurs(1), CultureInfo.InvariantCulture))
        If histo Is Nothing Then Throw New ArgumentException($"Historique inconnu : {valeurs(1)}")
        Dim pub As Object = Edition(valeurs(0), histo.Annee)
        pub.AjouterElementHistorique(histo)
        ' Imprimer then shows the history, including the reply just recorded.
        CType(pub, ISuiviReponse).EnregistreReponse(valeurs(2))
        Imprimer(pub, Array.Empty(Of String)())
    End Sub

    ''' <summary>
    ''' Runs an edition on the entity of a history entry: an archived letter of a herd, or an
    ''' edition of a billing object.
    ''' </summary>
    Private Sub Reediter(valeurs As List(Of String))
        Dim id As Integer = Integer.Parse(valeurs(1), CultureInfo.InvariantCulture)
        ' The breeding history is tried first, and the billing history is tried only when that
        ' gives Nothing. An id present in both therefore resolves to the breeding entry.
        Dim histo As Object = If(CObj(Lordaren.Elevage.Editions.EditHistoElevage.Load(id)), EditHistoFact.Load(id))
        If histo Is Nothing Then Throw New ArgumentException($"Historique inconnu : {valeurs(1)}")
        Dim pub As Object = Edition(valeurs(0), histo.Annee)
        pub.AjouterElementHistorique(histo)
        Imprimer(pub, pub.Editer(Mode(valeurs(2))))
    End Sub

    ''' <summary>
    ''' Runs the model of the order's form: recomputes its articles, validates it, saves it when
    ''' valid, and names the notice and receipt editions of its invoice.
    ''' </summary>
    Private Sub BonCommande(idCommande As Integer)
        Dim cde As Commande = Commande.Load(idCommande)
        If cde Is Nothing Then Throw New ArgumentException($"Commande inconnue : {idCommande}")
        ' The name is qualified because this Sub is also called BonCommande. A form missing from
        ' the database gives Nothing, and NewInstance then throws ArgumentNullException.
        Dim modele As ElevageQuareliaBonCommande = ElevageQuareliaBonCommande.NewInstance(Objets.ModeleCommande.BonCommande.Load(cde.IdBonCommande))
        ' The articles are recomputed before validation so that the checks see the computed lines.
        modele.MajArticles(cde)
        If modele.ValidateCommande(cde) Then
            cde.SaveToDatabase()
            Console.WriteLine($"Commande {cde.LibelleNumeroCommandeComplet} enregistrée : secteur CL {cde.SecteurCL}, {String.Join(", ", cde.Articles.Select(Function(a) $"{a.TarifArticle.CodeReference} x{a.NombreElement}"))}, total TTC {cde.MontantTtc}")
        Else
            Console.WriteLine($"Commande {cde.LibelleNumeroCommandeComplet} non valide : non enregistrée")
        End If
        ' The invoice is looked up whether or not the order was saved, and it is passed to the
        ' model as found.
        Dim fact As Facture = Facture.LoadParCommande(idCommande)
        For Each edition As Type In {modele.EditionAvisPrelevement(fact), modele.EditionRecu(fact)}
            ' An instance is created with the parameterless constructor only to read its title.
            Console.WriteLine($"Édition : {edition.Name} | {Activator.CreateInstance(edition).Titre}")
        Next
    End Sub

End Module
