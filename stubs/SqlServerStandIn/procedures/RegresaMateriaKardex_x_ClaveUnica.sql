-- The student's kardex rows of the subject in any cycle, for the plan, degree and generation.

SELECT clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo, clave_tipo_examen,
       calificacion, estado_materia, numero_acta, fecha_acta
FROM kardex
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia AND cve_plan_estudios = @plan
  AND CAST(cve_carrera AS int) = CAST(@carrera AS int) AND generacion = @generacion
ORDER BY clave_ciclo_escolar, periodo, clave_tipo_examen;
