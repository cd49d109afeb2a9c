-- The weighting (numero_parcial, ponderacion, es_fraccion) of the group in which the student took
-- the subject in the period before the last one they are enrolled in; no rows when there is none.

SELECT p.numero_parcial, p.ponderacion, p.es_fraccion
FROM inscripciones i
JOIN ponderaciones p ON p.clave_materia = i.clave_materia AND p.clave_grupo = i.clave_grupo
                    AND p.clave_ciclo_escolar = i.clave_ciclo_escolar AND p.periodo = i.periodo
WHERE i.clave_unica = @clave_unica AND i.clave_materia = @clave_materia
  AND i.clave_ciclo_escolar || i.periodo = (
      SELECT MAX(clave_ciclo_escolar || periodo) FROM inscripciones
      WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
        AND clave_ciclo_escolar || periodo < (SELECT MAX(clave_ciclo_escolar || periodo) FROM inscripciones
                                              WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia))
ORDER BY p.numero_parcial;
