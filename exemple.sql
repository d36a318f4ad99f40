-- Example data for the README: two herds in milk recording, their services, a C.P.B tariff.
INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1, Commune, NombreBovins) VALUES
    ('67000001', 1, '67000001', '2010-01-01', NULL, 'EARL DU TILLEUL', 'OBERNAI', 45),
    ('68000002', 1, '68000002', '2010-01-01', '2015-02-14', 'M. MARTIN', 'SOPPE', 80),
    ('68000002', 1, '68000099', '2015-02-15', NULL, 'GAEC DES PRES', 'SOPPE', 80);
INSERT INTO ADHESION_SERVICE (NumeroCheptel, CodeService, DateDebut, DateFin) VALUES
    ('67000001', 'ECB', '2000-01-01', NULL), ('67000001', 'CL', '2000-01-01', NULL),
    ('68000002', 'ECB', '2000-01-01', NULL), ('68000002', 'CPV', '2005-01-01', NULL);
INSERT INTO TYPE_PROTOCOLE_PESEE_CL (Code, Libelle, ResponsableMesure, CodeNombreTraiteObserve, FrequencePassage, PresenceRobot) VALUES
    (10, 'A4 officiel', 'E', '2', '4', 0), (2, 'Robot', 'E', 'R', '4', 1);
INSERT INTO TYPE_CONSEIL_CL (Code, Libelle, NombrePassages) VALUES (20, 'Conseil complet', 3), (1, 'Sans conseil', 0);
INSERT INTO CARTE_SERVICE_CL (Annee, Nature, Code) VALUES (2015, 'PROTOCOLE', 10), (2015, 'PROTOCOLE', 2), (2015, 'CONSEIL', 20), (2015, 'CONSEIL', 1);
INSERT INTO CL_UL (NumeroCheptel, TypeAdhesion, LibelleTypeAdhesion, NombrePassage, CodeNombreTraiteObserve, NumSecteur) VALUES
    ('67000001', 20, 'Conseil complet', 3, '2', 'S12'), ('68000002', 1, 'Sans conseil', 3, 'R', 'S07');
INSERT INTO CONTRAT_PESEE_CL (NumeroCheptel, DateDebutContrat, DateFinContrat, Secteur, ResponsableMesure, CodeNombreTraiteObserve, FrequencePassage, PresenceRobot) VALUES
    ('67000001', '2014-01-01', NULL, 'S12', 'E', '2', '4', 0), ('68000002', '2014-06-01', NULL, 'S07', 'E', 'R', '4', 1);
INSERT INTO REFLET_CL (NumeroCheptel, DateControle, NombreVachesPresentes) VALUES
    ('67000001', '2015-01-12', 40), ('67000001', '2015-02-10', 42), ('67000001', '2015-03-09', 45),
    ('68000002', '2015-01-20', 60), ('68000002', '2015-03-02', 0);
INSERT INTO CHEPTEL_COMPLEMENT (NumeroCheptel, Code, CodeOrganisme, DateDebut, DateFin) VALUES ('68000002', 'FACL_DPRLO', 'CRAEL', '2014-01-01', NULL);
INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie, LibellePrestationForPrint) VALUES
    (1, 'CRAEL', 'CL_FACT', 'CLAIT', 'Contrôle laitier'), (2, 'CRAEL', 'CPB_COT', 'CPB', 'Cotisation C.P.B');
INSERT INTO ADHESION_PREL_AUTO (Numero, TypeTiers, NumeroDetenteur, CodeOrganisme, CodeCategorie, DateDebut, DateFin) VALUES
    ('67000001', 1, '67000001', 'CRAEL', 'CLAIT', '2012-01-01', NULL), ('68000002', 1, '68000002', 'CRAEL', 'CLAIT', '2012-01-01', NULL);
INSERT INTO TARIF_ARTICLE (CodeOrganisme, CodeGroupe, CodeReference, Libelle, MontantUnitHT, TauxTva, DateDebut, DateFin) VALUES
    ('CRAEL', 'CPB', 'COTIS', 'Cotisation C.P.B', 25.50, 0.20, '2009-01-01', NULL);
