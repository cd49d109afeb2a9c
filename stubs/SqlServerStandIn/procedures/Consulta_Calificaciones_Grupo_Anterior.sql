-- The grades a student brings from the group of the subject
-- he attended before @ciclo/@periodo (the latest one), with that group's weighting of each partial.
-- Parameters: @clave_unica, @clave_materia, @ciclo, @periodo.
-- Columns: clave_unica, clave_materia, clave_grupo, numero_parcial, calificacion, ponderacion, es_fraccion.

SELECT ap.clave_unica, ap.clave_materia, ap.clave_grupo, ap.numero_parcial, ap.calificacion,
       p.ponderacion, p.es_fraccion
FROM alumnos_parciales ap
JOIN ponderaciones p ON p.clave_ciclo_escolar = ap.clave_ciclo_escolar AND p.periodo = ap.periodo
                    AND p.clave_grupo = ap.clave_grupo AND p.clave_materia = ap.clave_materia
                    AND p.numero_parcial = ap.numero_parcial
WHERE ap.clave_unica = @clave_unica AND ap.clave_materia = @clave_materia
  AND ap.clave_tipo_examen = 8 AND ap.publicada = 1
  AND ap.clave_ciclo_escolar || ap.periodo =
      (SELECT MAX(a2.clave_ciclo_escolar || a2.periodo) FROM alumnos_parciales a2
       WHERE a2.clave_unica = @clave_unica AND a2.clave_materia = @clave_materia
         AND a2.clave_tipo_examen = 8 AND a2.publicada = 1
         AND a2.clave_ciclo_escolar || a2.periodo < @ciclo || @periodo)
ORDER BY ap.numero_parcial;
