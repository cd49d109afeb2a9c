-- Saves one student's captured grade. @ordinario 0: the unpublished partial grade (type 8) of
-- partial @no_parcial, with its absences and the classes taught @no_clases, replaces any earlier
-- one. @ordinario 1: the ordinary grade (kardex type 1) with its acta @numero_acta replaces any
-- earlier one, passed from 6 up. An empty @calif only removes.
-- A published partial grade is final and stays. Answers 1 when the student's grade is now the
-- one sent (none for an empty @calif), 0 when a published grade kept it from being written.

DELETE FROM alumnos_parciales
WHERE @ordinario = 0 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND numero_parcial = @no_parcial AND clave_tipo_examen = 8 AND publicada = 0;

INSERT INTO alumnos_parciales (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo,
                               numero_parcial, clave_tipo_examen, calificacion, faltas, no_clases,
                               id_modalidad_sd, publicada, cve_plan_estudios, cve_carrera, generacion,
                               fecha_aplicacion_examen, fecha_entrega_calificaciones,
                               modifico, fecha_modificacion)
SELECT @clave_unica, @clave_materia, @clave_grupo, @ciclo, @periodo,
       @no_parcial, 8, @calif, @faltas, @no_clases, 0, 0, @plan, @carrera, @generacion,
       @fecha_aplicacion_examen, @fecha_entrega_calificaciones, @modifico, @fecha_modificacion
WHERE @ordinario = 0 AND trim(@calif) <> ''
  AND NOT EXISTS (SELECT 1 FROM alumnos_parciales
                  WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
                    AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
                    AND numero_parcial = @no_parcial AND clave_tipo_examen = 8 AND publicada = 1);

DELETE FROM kardex
WHERE @ordinario = 1 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND clave_tipo_examen = 1;

INSERT INTO kardex (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo, rpe_profesor,
                    clave_tipo_examen, calificacion, estado_materia, cve_plan_estudios, cve_carrera,
                    generacion, numero_acta, fecha_aplicacion_examen, fecha_entrega_calificaciones, mes,
                    modifico, fecha_modificacion)
SELECT @clave_unica, @clave_materia, @clave_grupo, @ciclo, @periodo, @rpe,
       1, @calif, CASE WHEN CAST(@calif AS REAL) >= 6 THEN 'A' ELSE 'R' END, @plan, @carrera,
       @generacion, nullif(@numero_acta, ''), @fecha_aplicacion_examen, @fecha_entrega_calificaciones,
       CAST(strftime('%m', @fecha_entrega_calificaciones) AS INTEGER), @modifico, @fecha_modificacion
WHERE @ordinario = 1 AND trim(@calif) <> '';

SELECT CASE WHEN coalesce((SELECT group_concat(trim(calificacion)) FROM (
           SELECT calificacion FROM alumnos_parciales
           WHERE @ordinario = 0 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
             AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
             AND numero_parcial = @no_parcial AND clave_tipo_examen = 8
           UNION ALL
           SELECT calificacion FROM kardex
           WHERE @ordinario = 1 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
             AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
             AND clave_tipo_examen = 1)), '') = trim(@calif)
       THEN 1 ELSE 0 END AS resultado;
