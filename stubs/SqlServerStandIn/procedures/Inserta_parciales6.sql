-- Inserts one partial grade, not yet published.
-- Answers 1 if inserted, -1 if the student already has a grade for that partial and type.

INSERT INTO alumnos_parciales (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo,
                               numero_parcial, clave_tipo_examen, calificacion, faltas, no_clases,
                               id_modalidad_sd, publicada, cve_plan_estudios, cve_carrera, generacion,
                               fecha_aplicacion_examen, fecha_entrega_calificaciones,
                               modifico, fecha_modificacion)
SELECT @clave_unica, @clave_materia, @clave_grupo, @ciclo, @periodo,
       @no_parcial, @clave_tipo_examen, @calif, @faltas, @no_clases,
       @id_modalidad_sd, 0, @plan, @carrera, @generacion,
       @fecha_aplicacion_examen, @fecha_entrega_calificaciones,
       @modifico, @fecha_modificacion
WHERE NOT EXISTS (SELECT 1 FROM alumnos_parciales
                  WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
                    AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo
                    AND periodo = @periodo AND numero_parcial = @no_parcial
                    AND clave_tipo_examen = @clave_tipo_examen);

SELECT CASE WHEN changes() > 0 THEN 1 ELSE -1 END AS resultado;
