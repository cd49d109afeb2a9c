-- Writes one student's grade of a stage (type 8 partial numero_parcial 1..6, 9 partial average,
-- 10 ordinary exam) into alumnos_parciales, unpublished, replacing the one it had.
-- Answers 1 if the row was written, -1 if not.

DELETE FROM alumnos_parciales
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia AND clave_grupo = @clave_grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND numero_parcial = @numero_parcial AND clave_tipo_examen = @clave_tipo_examen;

INSERT INTO alumnos_parciales (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo,
                               numero_parcial, clave_tipo_examen, calificacion, faltas, no_clases,
                               id_modalidad_sd, publicada, cve_plan_estudios, cve_carrera, generacion,
                               fecha_aplicacion_examen, fecha_entrega_calificaciones,
                               modifico, fecha_modificacion)
VALUES (@clave_unica, @clave_materia, @clave_grupo, @ciclo, @periodo,
        @numero_parcial, @clave_tipo_examen, @calificacion, @faltas, @no_clases,
        @id_modalidad_sd, 0, @cve_plan_estudios, @cve_carrera, @generacion,
        @fecha_aplicacion_examen, @fecha_entrega_calificaciones,
        @modifico, datetime('now'));

SELECT CASE WHEN changes() = 1 THEN 1 ELSE -1 END AS resultado;
