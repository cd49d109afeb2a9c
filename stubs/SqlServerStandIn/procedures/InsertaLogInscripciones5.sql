-- Writes one log row. Answers 1 and the new row's id_log.

INSERT INTO log_calificaciones (clave_unica, clave_materia, clave_grupo, clave_ciclo_escolar, periodo,
                                id_estado_log, id_proceso, modifico, error, id_logaplicacion,
                                id_logtipoproceso, id_logproceso, id_logtramite,
                                clave_ciclo_escolar_tramite, periodo_tramite, id_logcalendario,
                                cve_plan_estudios, cve_carrera, generacion, dir, maquina, otros, fecha)
VALUES (@clave_unica, @clave_materia, @clave_grupo, @clave_ciclo_escolar, @periodo,
        @id_estado_log, @id_proceso, @modifico, @errror, @id_logaplicacion,
        @id_logtipoproceso, @id_logproceso, @id_logtramite,
        @clave_ciclo_escolar_tramite, @periodo_tramite, @id_logcalendario,
        @plan, @carrera, @generacion, @dir, @maquina, @otros, datetime('now', 'localtime'));

SELECT CASE WHEN changes() = 1 THEN 1 ELSE -1 END AS resultado, last_insert_rowid() AS id_log;
