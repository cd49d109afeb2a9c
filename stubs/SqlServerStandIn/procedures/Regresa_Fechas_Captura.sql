-- Dates (and act) the group already saved for the exam @tipo_examen: first the partial stages
-- (numero_parcial = @tipo_examen, stages 9 and 10 belonging to ordinary capture), then, in
-- ordinary capture, its kardex rows of that exam type (of month @mes unless it is 0).
-- Columns: fecha_aplicacion_examen, fecha_entrega_calificaciones, numero_acta, fecha_acta.

SELECT fecha_aplicacion_examen, fecha_entrega_calificaciones, numero_acta, fecha_acta FROM (
    SELECT 1 AS orden, fecha_aplicacion_examen, fecha_entrega_calificaciones,
           NULL AS numero_acta, NULL AS fecha_acta
    FROM alumnos_parciales
    WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
      AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND numero_parcial = @tipo_examen
      AND (CASE WHEN clave_tipo_examen IN (9, 10) THEN 1 ELSE 0 END) = @ordinario
    UNION ALL
    SELECT 2, fecha_aplicacion_examen, fecha_entrega_calificaciones, numero_acta, fecha_acta
    FROM kardex
    WHERE @ordinario = 1 AND clave_materia = @clave_materia AND clave_grupo = @grupo
      AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND rpe_profesor = @rpe
      AND clave_tipo_examen = @tipo_examen AND (@mes = 0 OR mes = @mes)
)
ORDER BY orden
LIMIT 1;
