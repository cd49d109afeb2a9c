-- The kardex rows of one student in one subject and group.
-- @generacion is accepted but not used.

SELECT clave_unica, clave_materia, clave_grupo, clave_tipo_examen, calificacion, estado_materia
FROM kardex
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND cve_plan_estudios = @plan AND cve_carrera = @carrera AND rpe_profesor = @rpe
ORDER BY clave_tipo_examen;
