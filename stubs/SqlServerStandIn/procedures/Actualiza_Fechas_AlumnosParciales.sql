-- Sets the dates and the number of classes of one partial of the group.
-- Answers 1 if rows were updated, -1 if no row matched.

UPDATE alumnos_parciales
SET fecha_aplicacion_examen = @fecha_aplicacion_examen,
    fecha_entrega_calificaciones = @fecha_entrega_calificaciones,
    no_clases = @no_clases,
    modifico = @modifico,
    fecha_modificacion = @fecha_modificacion
WHERE clave_materia = @clave_materia AND clave_grupo = @clave_grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND numero_parcial = @no_parcial AND clave_tipo_examen = @clave_tipo_examen;

SELECT CASE WHEN changes() > 0 THEN 1 ELSE -1 END AS resultado;
