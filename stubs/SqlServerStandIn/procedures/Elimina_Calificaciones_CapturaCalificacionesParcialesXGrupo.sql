-- Deletes the group's unpublished partial grades of partial @tipoExamen (all students when
-- @clave_unica = 0), then writes a log row.
-- Answers 1 if something was deleted, 0 if not.

DELETE FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @clave_grupo
  AND clave_ciclo_escolar = @clave_ciclo_escolar AND periodo = @periodo
  AND numero_parcial = @tipoExamen AND publicada = 0
  AND cve_plan_estudios = @plan AND cve_carrera = @carrera
  AND (@clave_unica = 0 OR clave_unica = @clave_unica);

SELECT CASE WHEN changes() > 0 THEN 1 ELSE 0 END AS resultado;

INSERT INTO log_calificaciones (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo,
                                id_estado_log, id_proceso, modifico, error, id_logaplicacion,
                                id_logtipoproceso, id_logproceso, id_logtramite, id_logcalendario,
                                cve_plan_estudios, cve_carrera, generacion, fecha)
VALUES (@clave_unica, @clave_materia, @clave_grupo, @clave_ciclo_escolar, @periodo,
        @id_estado_log, @id_proceso, @modifico, @errror, @id_logaplicacion,
        @id_logtipoproceso, @id_logproceso, @id_logtramite, @id_logcalendario,
        @plan, @carrera, @generacion, datetime('now', 'localtime'));
