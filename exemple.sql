-- Example data for the README: two herds in milk recording, their services, a C.P.B tariff,
-- invoices (a paid receipt, direct debits with and without discount, a bovine levy, an invoice with a title, a 2011
-- levy whose CVO debt went to the A.T.M) and orders.
INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, DateFinActivite, Destinataire1, AdresseSeule, CodePostal, Commune, CodeOctagri, NombreBovins) VALUES
    ('67000001', 1, '67000001', '2010-01-01', NULL, 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', '411067001', 45),
    ('68000002', 1, '68000002', '2010-01-01', '2015-02-14', 'M. MARTIN', '1 place de la Mairie', '68780', 'SOPPE', NULL, 80),
    ('68000002', 1, '68000099', '2015-02-15', NULL, 'GAEC DES PRES', '1 place de la Mairie', '68780', 'SOPPE', NULL, 80);
INSERT INTO ADRESSE (Numero, TypeTiers, TypeAdresse, Destinataire1, AdresseSeule, CodePostal, Commune) VALUES
    ('67000001', 1, 'COURRIER', 'EARL DU TILLEUL - M. HOFFMANN', 'Ferme du Tilleul
Lieu-dit Bruch', '67210', 'OBERNAI'),
    ('67000001', 1, 'FACTURATION', 'EARL DU TILLEUL (comptabilité)', 'BP 12', '67211', 'OBERNAI CEDEX'),
    ('68000002', 1, 'COURRIER', 'GAEC DES PRES', '1 place de la Mairie', '68780', 'SOPPE');
INSERT INTO SECTEUR_CL (NumeroSecteur, NomControleur) VALUES ('S12', 'M. DUPONT');
INSERT INTO CHEPTEL_PRODUCTION (NumeroCheptel, CodeEspece, DateDebut, DateFin) VALUES ('67000001', 'B', '2000-01-01', NULL);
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
INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie, LibellePrestationForPrint, TypeSpecial) VALUES
    (1, 'CRAEL', 'CL_FACT', 'CLAIT', 'Contrôle laitier', NULL), (2, 'CRAEL', 'CPB_COT', 'CPB', 'Cotisation C.P.B', NULL),
    (3, 'CRAEL', 'IPG_BOV', 'IPGBO', 'Identification bovine', NULL), (4, 'CRAEL', 'COT_BOV', 'IPGBO', 'Cotisation bovine', 'COBO');
INSERT INTO ADHESION_PREL_AUTO (Numero, TypeTiers, NumeroDetenteur, CodeOrganisme, CodeCategorie, DateDebut, DateFin, NomBanque, Rib) VALUES
    ('67000001', 1, '67000001', 'CRAEL', 'CLAIT', '2012-01-01', NULL, 'Crédit Exemple Obernai', '12345 67890 00011122233 44'),
    ('68000002', 1, '68000002', 'CRAEL', 'CLAIT', '2012-01-01', NULL, 'Banque Exemple', '99999 00000 11122233344 55'),
    ('67000001', 1, '67000001', 'CRAEL', 'IPGBO', '2010-01-01', '2014-12-31', 'Ancienne Banque', '11111 22222 33333333333 66');
INSERT INTO TIERS (Numero, TypeTiers, NumeroDetenteur, DateDebutActivite, Destinataire1, AdresseSeule, CodePostal, Commune) VALUES
    ('90000001', 2, NULL, '2000-01-01', 'FOURNITURES EXEMPLE', '5 rue du Commerce', '67000', 'STRASBOURG');
INSERT INTO CHEPTEL_ENTITE (NumeroCheptel, CodeEspece, PaysEntite, NumEntite, DateDebut, DateFin) VALUES ('67000001', 'P', 'FR', '67AKX', '2005-01-01', NULL);
INSERT INTO TVA_SECTEUR (IdSecteurTva, CodeTva, TauxTva) VALUES (1, '1', 0.055), (2, '2', 0.20);
INSERT INTO TARIF_ARTICLE (IdTarifArticle, CodeOrganisme, CodeGroupe, CodeReference, Libelle, MontantUnitHT, IdSecteurTva, RefTypeSpecial, DateDebut, DateFin) VALUES
    (1, 'CRAEL', 'CPB', 'COTIS', 'Cotisation C.P.B', 25.50, 2, NULL, '2009-01-01', NULL),
    (2, 'CRAEL', 'CL', 'PASSAGE', 'Passage du contrôleur', 12.50, 1, NULL, '2009-01-01', NULL),
    (3, 'CRAEL', 'CL', 'COTBASE', 'Cotisation de base', 80, 2, NULL, '2009-01-01', NULL),
    (4, 'CRAEL', 'BOV', 'BOUCLE', 'Boucle électronique', 3.20, 2, NULL, '2009-01-01', NULL),
    (5, 'CRAEL', 'CL', 'FORFAIT', 'Forfait contrôle', 40, 2, NULL, '2009-01-01', NULL),
    (6, 'CRAEL', 'CL', 'VISITE', 'Visite supplémentaire', 30, 2, NULL, '2009-01-01', NULL),
    (7, 'CRAEL', 'COT', 'CVO', 'C.V.O bovine', 12, 2, 'CVOV', '2009-01-01', NULL),
    (8, 'ALSVO', 'COT', 'CVOATM', 'C.V.O transférée à l''A.T.M', 12, 2, NULL, '2009-01-01', NULL),
    (9, 'CRAEL', 'POR', 'BOUCLE_100', 'Boucles porcines (100)', 18, 2, NULL, '2009-01-01', NULL),
    (10, 'CRAEL', 'POR', 'ENCRE_1L', 'Encre (1 l)', 9, 2, NULL, '2009-01-01', NULL);
INSERT INTO DEMANDE_FACTURATION (IdDemande, NumeroDemande, DateValidation, DateReglement) VALUES (1, 12, '2013-04-01', '2013-04-15');
INSERT INTO FACTURE (IdFacture, IdCommande, IdDemande, IdAdhesion, Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, NumeroOrdre, NumeroTitre, DateCreation,
                     Destinataire1, AdresseSeule, CodePostal, Commune, TauxRemiseFacture, SecteurCL, MoisCL) VALUES
    (1, NULL, NULL, NULL, 2013, '67000001', 1, 3, 'CRAEL', 'R', 15, 0, '2013-03-02', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0, NULL, NULL),
    (2, 1, 1, 1, 2013, '67000001', 1, 1, 'CRAEL', 'P', 16, 0, '2013-04-01', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0, 'S12', '03'),
    (3, NULL, 1, 1, 2013, '67000001', 1, 1, 'CRAEL', 'P', 17, 41, '2013-04-01', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0.03, 'S12', '03'),
    (4, NULL, 1, 1, 2013, '67000001', 1, 4, 'CRAEL', 'P', 18, 42, '2013-04-01', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0.02, NULL, NULL),
    (5, NULL, 1, NULL, 2013, '67000001', 1, 3, 'CRAEL', 'F', 19, 43, '2013-05-02', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0, NULL, NULL),
    (6, NULL, NULL, NULL, 2011, '67000001', 1, 4, 'CRAEL', 'F', 20, 0, '2011-02-01', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0, NULL, NULL),
    (7, NULL, NULL, NULL, 2011, '67000001', 1, 4, 'ALSVO', 'F', 21, 0, '2011-09-01', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0, NULL, NULL);
UPDATE FACTURE SET AnneeTitre = 2013, DateLimitePaiement = '2013-04-30' WHERE NumeroTitre <> 0;
UPDATE FACTURE SET DateLimitePaiement = '2011-10-01' WHERE IdFacture IN (6, 7);
INSERT INTO FACTURE_ARTICLE (IdFacture, Ligne, IdTarifArticle, NombreElement, MontantUnitBrutHT, Observations) VALUES
    (1, 1, 4, 10, 3.20, 'Lot de mars'), (2, 1, 2, 3, 12.50, 'Mars'), (2, 2, 3, 1, 80, NULL), (3, 1, 2, 2.5, 12.50, NULL), (4, 1, 3, 1, 80, NULL),
    (5, 1, 4, 20, 3.20, NULL), (6, 1, 3, 1, 80, NULL), (6, 2, 7, 1, 12, NULL), (7, 1, 8, 1, 12, NULL);
INSERT INTO PAIEMENT (IdFacture, DatePaiement, TypePaiement, Montant) VALUES (1, '2013-03-05', 'Chèque', 38.40);
INSERT INTO TYPE_COTISATION (IdTypeCotisation, CodeOrganisme, Campagne, CodeEspece, CodeSousTypeCotisation) VALUES
    (1, 'CRAEL', 2013, 'BO', NULL), (2, 'CRAEL', 2011, 'BO', 'FOIP');
INSERT INTO COTISATION (IdFacture, IdTypeCotisation, IdFactureTransfertAtm) VALUES (4, 1, NULL), (7, 2, NULL), (6, 2, 7);
INSERT INTO COTISATION_ARTICLE (IdFacture, CodeArticle, IdTarifArticle, NombreElement, MontantUnitBrutHT, Observations, Selectionne, Facultatif) VALUES
    (6, 'BASE', 3, 1, 80, NULL, 1, 0), (6, 'CVO', 7, 1, 12, NULL, 0, 0), (7, 'CVOATM', 8, 1, 12, 'Transfert 2011', 1, 0);
-- The 2011 levy call of invoice 6: first sent, then two reminders.
INSERT INTO EDIT_HISTO (IdEditHisto, TypeDocument, CodeModele, CodeOrganisme, Annee, TypeLien, IdLien, Numero, TypeTiers) VALUES (100, 3, 20101, 'CRAEL', 2011, 'Facture', '6', '67000001', 1);
INSERT INTO EDIT_HISTO_SUIVI (IdEditHisto, Rang, DateHeureEdition) VALUES (100, 0, '2011-02-15 10:00:00'), (100, 1, '2011-04-15 10:00:00'), (100, 2, '2011-06-15 10:00:00');
INSERT INTO BON_COMMANDE (IdBonCommande, UniqueId, NomClasse) VALUES
    (1, 'CL_2015', 'Lordaren.Facturation.Objets.ModeleCommande.Quarelia.BonControleLaitierQuarelia'),
    (2, 'CMAT_2015', 'Lordaren.Facturation.Objets.ModeleCommande.Quarelia.BonControleMachineATraireQuarelia');
INSERT INTO COMMANDE (IdCommande, Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, TypePaiement, DateValeur, DateCreation, MoisCL, SecteurCL, IdBonCommande) VALUES
    (1, 2013, '67000001', 1, 1, 'CRAEL', 'P', 'PRE', '2013-04-01', '2013-04-01', '03', NULL, 1),
    (2, 2013, '67000001', 1, 1, 'CRAEL', 'F', '', '2013-04-01', '2013-04-01', '05', NULL, 1),
    (3, 2013, '67000001', 1, 1, 'CRAEL', 'F', '', '2013-04-01', '2013-04-01', '00', NULL, 2),
    (4, 2013, '67000001', 1, 1, 'CRAEL', 'F', '', '2013-04-01', '2013-04-01', NULL, NULL, NULL),
    (5, 2013, '67000001', 1, 1, 'CRAEL', 'F', '', '2013-04-01', '2013-04-01', NULL, NULL, NULL);
UPDATE COMMANDE SET CodeFabricant = 'CHEV' WHERE IdCommande = 4;
INSERT INTO CDE_ARTICLE (IdCommande, IdTarifArticle, NombreElement, RangGroupe, RangArticle) VALUES
    (1, 2, 3, 1, 1), (1, 3, 1, 1, 2), (2, 2, 1, 1, 1), (3, 5, 0, 1, 1), (3, 6, 2, 1, 2), (4, 9, 5, 1, 1), (4, 10, 1, 1, 2), (5, 9, 2, 1, 1);
-- Annual levies of the breeding service: bovine 2013, sheep and goats 2011, flat-rate bovine 2010.
INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie, LibellePrestationForPrint, TypeSpecial) VALUES
    (5, 'CRAEL', 'COT_OC', 'IPGOC', 'Cotisation ovine et caprine', 'COOC');
INSERT INTO TYPE_COTISATION (IdTypeCotisation, CodeOrganisme, Campagne, CodeEspece, CodeSousTypeCotisation, NombreBovinsArrondi, FranchiseRemboursementN98, TauxMinRemiseNotifElectronique) VALUES
    (3, 'CRAEL', 2013, 'BO', NULL, 0, 5, 80), (4, 'CRAEL', 2011, 'OC', NULL, 0, 0, 0), (5, 'CRAEL', 2010, 'BO', 'FOIP', 1, 0, 0);
INSERT INTO FACTURE (IdFacture, IdDemande, IdAdhesion, Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, NumeroOrdre, NumeroTitre, DateCreation, DateLimitePaiement,
                     Destinataire1, AdresseSeule, CodePostal, Commune, TauxRemiseFacture) VALUES
    (8, NULL, NULL, 2013, '67000001', 1, 4, 'CRAEL', 'F', 30, 0, '2013-02-01', '2013-03-15', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0),
    (9, NULL, NULL, 2011, '67000001', 1, 5, 'CRAEL', 'F', 31, 0, '2011-02-01', '2011-03-15', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0),
    (10, NULL, NULL, 2010, '68000002', 1, 4, 'CRAEL', 'F', 32, 0, '2010-02-01', '2010-03-15', 'GAEC DES PRES', '1 place de la Mairie', '68780', 'SOPPE', 0);
INSERT INTO FACTURE_ARTICLE (IdFacture, Ligne, IdTarifArticle, NombreElement, MontantUnitBrutHT, Observations) VALUES
    (8, 1, 3, 1, 80, NULL), (8, 2, 7, 45.5, 12, NULL), (9, 1, 3, 1, 80, NULL), (10, 1, 3, 1, 80, NULL);
INSERT INTO COTISATION (IdFacture, IdTypeCotisation, CodeModeSelection, SequenceCodeBarre, NombreBovins, AvecNombreBovins, AvecRemboursementN98, NombreRemboursementN98, NombreTotalN98,
                        AdherantNotificationElectronique, NombreMouvementElectronique, NombreMouvementPapier, NombreMouvementIgnore, AvecFactBouclesN10, NombreBouclesN10, DateEditionLivreBovin,
                        AvecForfaitCvoOC, AnneeRecensementOC, NombreDocumentCirculationOC, OvinsLaitReproducteurs, OvinsViandeReproducteurs, OvinsEngraissesAnneePassee,
                        CaprinsLaitReproducteurs, CaprinsViandeReproducteurs, CaprinsEngraissesAnneePassee, UbeOvinsReproducteurs, UbeOvinsEngraissement, UbeCaprinsReproducteurs,
                        UbeCaprinsEngraissement, AvecForfaitBovins) VALUES
    (8, 3, 'LB', '2013000008', 45.5, 1, 1, 2, 10, 1, 30, 10, 1, 1, 3, '2013-01-10', 0, NULL, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0),
    (9, 4, 'DTOC', '2011000009', 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 1, 2010, 3, 40, 20, 35, 12, 0, 5, 9, 1.75, 1.8, 0.25, 0),
    (10, 5, 'LB', '2010000010', 80, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 0, NULL, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1);
INSERT INTO CALCUL_UBE (NumeroCheptel, Annee, NombreJoursVache, NombreJoursGenisse, NombreJoursMale, UbeVache, UbeAutresBovins) VALUES ('67000001', 2012, 14610, 5479, 1826, 40, 9.5);
INSERT INTO HISTO_ARSOE_EDIT (NumeroCheptel, TypeEdition, Annee, DateEdition, NombrePages, Complet) VALUES ('67000001', 'LIVRE_BOVIN', 2012, '2013-01-10', 12, 1);
INSERT INTO CHEPTEL_INDICATIF (NumeroCheptel, CodeEspece, NumIndicatif, DateDebut) VALUES ('67000001', 'OC', '067123', '2005-01-01');
INSERT INTO BOUCLE_ELEC (NumeroCheptel, NumeroBoucle, TypeBoucle, DateCommande) VALUES
    ('67000001', 'FR6700001234', 'N10', '2012-03-01'), ('67000001', 'FR6700001235', 'N10', '2012-03-01'), ('67000001', 'FR6700001236', 'R2ELEC', '2012-09-12');
INSERT INTO DELAI_PAIEMENT_RAPPEL (Rang, NombreJours) VALUES (1, 15), (2, 8);
-- Levies of the health-defence (GDSAL) and poultry (ALSVO) organisations.
INSERT INTO OPTIONS_COMPTABILITE (CodeOrganisme, DateDebut, Iban, Bic) VALUES
    ('GDSAL', '2014-01-01', 'FR76 1000 0000 0000 0000 0000 001', 'EXGDFRPP'), ('ALSVO', '2014-01-01', 'FR76 2000 0000 0000 0000 0000 002', 'EXAVFRPP');
INSERT INTO PRESTATION (IdPrestation, CodeOrganisme, CodePrestation, CodeCategorie, LibellePrestationForPrint) VALUES
    (6, 'GDSAL', 'GDS_BOV', 'GDSBO', 'Cotisation GDS bovine'), (7, 'GDSAL', 'GDS_OC', 'GDSOC', 'Cotisation GDS ovine et caprine'),
    (8, 'ALSVO', 'ATM_VOL', 'ATMVO', 'Cotisation ATM volailles');
INSERT INTO TARIF_ARTICLE (IdTarifArticle, CodeOrganisme, CodeGroupe, CodeReference, Libelle, MontantUnitHT, IdSecteurTva, RefTypeSpecial, DateDebut, DateFin) VALUES
    (11, 'GDSAL', 'COT', 'GDSBASE', 'Cotisation GDS par bovin', 1.10, 2, NULL, '2014-01-01', NULL),
    (12, 'GDSAL', 'COT', 'GDSFAC', 'Caisse coup dur (facultative)', 0.30, 2, NULL, '2014-01-01', NULL),
    (13, 'ALSVO', 'COT', 'ATMVOL', 'Cotisation ATM pour 1000 volailles', 2.50, 1, 'CDVO', '2009-01-01', NULL);
INSERT INTO TYPE_COTISATION (IdTypeCotisation, CodeOrganisme, Campagne, CodeEspece, CodeSousTypeCotisation, AvecArticleFacultatif, NombreBovinsArrondi, UtiliserDateMiseFacturation) VALUES
    (6, 'GDSAL', 2015, 'BO', NULL, 0, 1, 0), (7, 'GDSAL', 2015, 'BO', NULL, 1, 1, 0), (8, 'GDSAL', 2015, 'OC', NULL, 0, 0, 0),
    (9, 'ALSVO', 2015, 'VO', NULL, 0, 0, 1), (10, 'ALSVO', 2010, 'VO', NULL, 0, 0, 0);
INSERT INTO FACTURE (IdFacture, Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, NumeroOrdre, NumeroTitre, DateCreation, DateLimitePaiement, DateMiseFacturation,
                     Destinataire1, AdresseSeule, CodePostal, Commune, TauxRemiseFacture) VALUES
    (11, 2015, '67000001', 1, 6, 'GDSAL', 'F', 40, 0, '2015-02-01', '2015-03-31', NULL, 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0),
    (12, 2015, '68000002', 1, 6, 'GDSAL', 'F', 41, 0, '2015-02-01', '2015-03-31', NULL, 'GAEC DES PRES', '1 place de la Mairie', '68780', 'SOPPE', 0),
    (13, 2015, '67000001', 1, 7, 'GDSAL', 'F', 42, 0, '2015-02-01', '2015-03-31', NULL, 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0),
    (14, 2015, '67000001', 1, 8, 'ALSVO', 'F', 43, 0, '2015-06-01', '2015-07-15', '2015-05-20', 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0),
    (15, 2010, '67000001', 1, 8, 'ALSVO', 'F', 44, 0, '2010-06-01', '2010-07-15', NULL, 'EARL DU TILLEUL', '3 rue des Tilleuls', '67210', 'OBERNAI', 0);
INSERT INTO FACTURE_ARTICLE (IdFacture, Ligne, IdTarifArticle, NombreElement, MontantUnitBrutHT, Observations) VALUES
    (11, 1, 11, 45, 1.10, NULL), (12, 1, 11, 80, 1.10, NULL), (12, 2, 12, 80, 0.30, NULL), (13, 1, 11, 120, 1.10, NULL),
    (14, 1, 13, 12.5, 2.50, NULL), (15, 1, 13, 8, 2.50, NULL);
INSERT INTO COTISATION (IdFacture, IdTypeCotisation, CodeModeSelection, SequenceCodeBarre, NombreBovins, AvecNombreBovins) VALUES
    (11, 6, 'LB', '5010100011', 45, 1), (12, 7, 'SQ', '5010100012', 80, 1), (13, 8, 'DTOC', '5110100013', 0, 0), (14, 9, 'LB', '3010300014', 0, 0), (15, 10, 'LB', '3010100015', 0, 0);
INSERT INTO COTISATION_ARTICLE (IdFacture, CodeArticle, IdTarifArticle, NombreElement, MontantUnitBrutHT, Observations, Selectionne, Facultatif) VALUES
    (12, 'BASE', 11, 80, 1.10, NULL, 1, 0), (12, 'COUPDUR', 12, 80, 0.30, NULL, 1, 1);
-- Letters sent to herds: a sheep and goat order form, a bovine holder letter, a C.P.B letter.
INSERT INTO EDIT_HISTO (IdEditHisto, TypeDocument, CodeModele, CodeOrganisme, Annee, TypeLien, IdLien, Numero, TypeTiers) VALUES
    (200, 9, 21005, 'CRAEL', 2009, 'Cheptel', '67000001', '67000001', 1),
    (201, 12, 20001, 'CRAEL', 2009, 'Cheptel', '68000002', '68000002', 1),
    (202, 10, 20201, 'CRAEL', 2009, 'Cheptel', '67000001', '67000001', 1);
INSERT INTO EDIT_HISTO_SUIVI (IdEditHisto, Rang, DateHeureEdition) VALUES (200, 0, '2009-03-02 08:00:00'), (201, 0, '2009-05-04 08:00:00'), (202, 0, '2009-06-08 08:00:00');
