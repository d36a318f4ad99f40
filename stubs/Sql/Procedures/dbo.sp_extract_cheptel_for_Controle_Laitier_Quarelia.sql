-- One row per weighing contract in force during the billing period, for at most @MaxElev herds
-- (all when 0) whose number matches @Departement.
SELECT c.*
FROM V_CONTRAT_PESEE_CL c
WHERE c.DateDebutContrat <= @DtFinPeriode AND (c.DateFinContrat IS NULL OR c.DateFinContrat >= @DtDebPeriode)
  AND c.NumeroCheptel IN (
      SELECT DISTINCT NumeroCheptel FROM CONTRAT_PESEE_CL
      WHERE NumeroCheptel LIKE @Departement AND DateDebutContrat <= @DtFinPeriode AND (DateFinContrat IS NULL OR DateFinContrat >= @DtDebPeriode)
      ORDER BY NumeroCheptel
      LIMIT CASE WHEN @MaxElev > 0 THEN @MaxElev ELSE -1 END)
ORDER BY c.NumeroCheptel, c.DateDebutContrat;
