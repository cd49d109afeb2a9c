-- Sets the acta number and the dates of one kardex row.
-- Answers 1 if a row was updated, -1 if no row matched. @generacion is accepted but not used.

UPDATE kardex
SET numero_acta = @numero_acta,
    fecha_acta = @fecha_acta,
    fecha_entrega_calificaciones = @fecha_entrega_calificaciones,
    mes = @mes,
    modifico = @modifico,
    fecha_modificacion = @fecha_modificacion
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND clave_tipo_examen = @tipo_examen
  AND cve_plan_estudios = @plan AND cve_carrera = @carrera;

SELECT CASE WHEN changes() > 0 THEN 1 ELSE -1 END AS resultado;
