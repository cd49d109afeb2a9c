-- Writes (or rewrites) a student's kardex grade of one exam (1 ordinario, 2 extraordinario,
-- 3 titulo) for the subject and group. Answers 1 if the row was written, -1 if not.

DELETE FROM kardex
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia AND clave_grupo = @clave_grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_tipo_examen = @clave_tipo_examen;

INSERT INTO kardex (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo, rpe_profesor,
                    clave_tipo_examen, calificacion, estado_materia, cve_plan_estudios, cve_carrera,
                    generacion, numero_acta, fecha_acta, fecha_aplicacion_examen,
                    fecha_entrega_calificaciones, mes, modifico, fecha_modificacion)
VALUES (@clave_unica, @clave_materia, @clave_grupo, @ciclo, @periodo, @rpe,
        @clave_tipo_examen, @calificacion, @estado_materia, @cve_plan_estudios, @cve_carrera,
        @generacion, @numero_acta, @fecha_acta, @fecha_aplicacion_examen,
        @fecha_entrega_calificaciones, CAST(strftime('%m', @fecha_entrega_calificaciones) AS int),
        @modifico, datetime('now'));

SELECT CASE WHEN changes() = 1 THEN 1 ELSE -1 END AS resultado;
