-- The other exams of the group that were applied on the day of @fecha_aplicacion, one row each
-- (examen: its name). In partial capture (@ordinario 0) the partial @tipo_examen itself is not
-- another exam; in ordinary capture the kardex exam @tipo_examen is not.

SELECT examen FROM (
    SELECT DISTINCT 1 AS orden, numero_parcial AS numero,
           CASE clave_tipo_examen WHEN 8 THEN 'parcial ' || numero_parcial
                                  WHEN 9 THEN 'promedio parcial' WHEN 10 THEN 'parcial ordinario'
                                  ELSE 'parcial extraordinario' END AS examen
    FROM alumnos_parciales
    WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
      AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
      AND substr(fecha_aplicacion_examen, 1, 10) = substr(@fecha_aplicacion, 1, 10)
      AND NOT (@ordinario = 0 AND numero_parcial = @tipo_examen)
    UNION
    SELECT DISTINCT 2, clave_tipo_examen,
           CASE clave_tipo_examen WHEN 1 THEN 'ordinario' WHEN 2 THEN 'extraordinario' ELSE 'titulo' END
    FROM kardex
    WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
      AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND rpe_profesor = @rpe
      AND substr(fecha_aplicacion_examen, 1, 10) = substr(@fecha_aplicacion, 1, 10)
      AND NOT (@ordinario = 1 AND clave_tipo_examen = @tipo_examen)
)
ORDER BY orden, numero;
