-- Everything a capture screen loads for one group (Comunes.Consulta_Capturas_BD).
-- Parameters: @ciclo, @periodo, @grupo, @clave_materia, @captura, @ordinario (0 partial capture, 1 ordinary capture).
-- The screens read the result sets BY POSITION; keep this order and these column names.
-- ordinario is True for the stages 9 and 10 (captured in ordinary capture), False for the others.
-- Boolean columns (ordinario, pagos_*, prorroga_pago) arrive as the text True/False, which VB
-- compares with True and reads with CBool as it would a bit column.
--  0 participants (one row per enrolled student, by alumno):
--      clave_unica (column 0), alumno, cve_carrera, cve_plan_estudios, generacion, clave_materia, id_tipo_modalidad
--  1 published partial-stage grades of the group (alumnos_parciales, publicada = 1; both modes):
--      clave_unica, numero_parcial, clave_tipo_examen (8 partial, 9/10/11), calificacion, faltas, no_clases,
--      id_modalidad_sd, ordinario, fecha_aplicacion_examen, fecha_entrega_calificaciones, fecha_modificacion
--      (numero_parcial is the stage: 1..6 for type 8, 9/10/11 for those types)
--  2 grades captured but not published, of the stages of this capture kind (ordinario = @ordinario):
--      clave_unica, numero_parcial, clave_tipo_examen, calificacion, faltas, id_modalidad_sd, ordinario
--  3 kardex rows of the group's students in this cycle for the subject or their enrolment's subject:
--      clave_unica, clave_materia, clave_tipo_examen (1 ord, 2 extra, 3 titulo), calificacion, estado_materia,
--      numero_acta, fecha_acta, fecha_aplicacion_examen, fecha_entrega_calificaciones, mes,
--      cve_plan_estudios, cve_carrera, generacion
--  4 the subject's area (one row): area (column 0), clave_departamento
--  5 classes taught per partial: numero_parcial, numero_clases
--  6 enrolments: clave_unica, clave_materia_insertar, cve_carrera, cve_plan_estudios, id_tipo_modalidad, generacion
--  7 absences per partial: clave_unica, numero_parcial, faltas
--  8 social-service level, one row only when the subject is social service (else empty): nivel_servicio_social
--  9 partials of the subject (one row): parcialesxmateria
-- 10 the group: clave_grupo, rpe_profesor, profesor
-- 11 dates of the unpublished stages of this capture kind: numero_parcial, clave_tipo_examen, ordinario,
--      fecha_aplicacion_examen, fecha_entrega_calificaciones
-- 12 revalidations of the group's students: clave_unica, clave_materia
-- 13 the group's weightings: numero_parcial, ponderacion, es_fraccion
-- 14 single-exam subjects: clave_materia
-- 15 payment switches of the cycle (one row): pagos_captura_parciales, pagos_captura_finales (Boolean)
-- 16 payment state per student of the group: clave_unica, pagos_al_corriente, prorroga_pago (Boolean)
-- @captura (who captures) is accepted and not used.

SELECT a.clave_unica, a.nombre_alumno AS alumno, i.cve_carrera, i.cve_plan_estudios, i.generacion,
       i.clave_materia, i.id_tipo_modalidad
FROM inscripciones i JOIN alumnos a ON a.clave_unica = i.clave_unica
WHERE i.clave_materia = @clave_materia AND i.clave_grupo = @grupo
  AND i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo
ORDER BY a.nombre_alumno;

SELECT clave_unica, numero_parcial, clave_tipo_examen, calificacion, faltas, no_clases, id_modalidad_sd,
       CASE WHEN clave_tipo_examen IN (9, 10) THEN 'True' ELSE 'False' END AS ordinario,
       fecha_aplicacion_examen, fecha_entrega_calificaciones, fecha_modificacion
FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND publicada = 1
ORDER BY clave_unica, numero_parcial;

SELECT clave_unica, numero_parcial, clave_tipo_examen, calificacion, faltas, id_modalidad_sd,
       CASE WHEN @ordinario = 1 THEN 'True' ELSE 'False' END AS ordinario
FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND publicada = 0
  AND (CASE WHEN clave_tipo_examen IN (9, 10) THEN 1 ELSE 0 END) = @ordinario
ORDER BY numero_parcial, clave_unica;

SELECT clave_unica, clave_materia, clave_tipo_examen, calificacion, estado_materia, numero_acta, fecha_acta,
       fecha_aplicacion_examen, fecha_entrega_calificaciones, mes, cve_plan_estudios, cve_carrera, generacion
FROM kardex
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
ORDER BY clave_unica, clave_tipo_examen;

SELECT m.area, d.clave_departamento
FROM materias m JOIN materias_detalle d ON d.clave_materia = m.clave_materia
WHERE m.clave_materia = @clave_materia
LIMIT 1;

SELECT numero_parcial, MAX(no_clases) AS numero_clases
FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_tipo_examen = 8
GROUP BY numero_parcial
ORDER BY numero_parcial;

SELECT clave_unica, clave_materia AS clave_materia_insertar, cve_carrera, cve_plan_estudios, id_tipo_modalidad, generacion
FROM inscripciones
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
ORDER BY clave_unica;

SELECT clave_unica, numero_parcial, faltas
FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_tipo_examen = 8 AND publicada = 1
ORDER BY clave_unica, numero_parcial;

SELECT nivel_servicio_social
FROM materias_detalle
WHERE clave_materia = @clave_materia AND nivel_servicio_social IS NOT NULL;

SELECT numero_parciales AS parcialesxmateria
FROM materias_detalle
WHERE clave_materia = @clave_materia;

SELECT g.clave_grupo, g.rpe_profesor, p.nombre_profesor AS profesor
FROM grupos g LEFT JOIN profesores p ON p.rpe = g.rpe_profesor
WHERE g.clave_materia = @clave_materia AND g.clave_grupo = @grupo
  AND g.clave_ciclo_escolar = @ciclo AND g.periodo = @periodo;

SELECT numero_parcial, clave_tipo_examen, CASE WHEN @ordinario = 1 THEN 'True' ELSE 'False' END AS ordinario,
       MIN(fecha_aplicacion_examen) AS fecha_aplicacion_examen,
       MIN(fecha_entrega_calificaciones) AS fecha_entrega_calificaciones
FROM alumnos_parciales
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND publicada = 0
  AND (CASE WHEN clave_tipo_examen IN (9, 10) THEN 1 ELSE 0 END) = @ordinario
GROUP BY numero_parcial, clave_tipo_examen
ORDER BY numero_parcial;

SELECT r.clave_unica, r.clave_materia
FROM revalidaciones r JOIN inscripciones i ON i.clave_unica = r.clave_unica
WHERE i.clave_materia = @clave_materia AND i.clave_grupo = @grupo
  AND i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo
ORDER BY r.clave_unica;

SELECT numero_parcial, ponderacion, es_fraccion
FROM ponderaciones
WHERE clave_materia = @clave_materia AND clave_grupo = @grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
ORDER BY numero_parcial;

SELECT clave_materia FROM materias_detalle WHERE un_examen = 1;

SELECT CASE WHEN pagos_captura_parciales = 1 THEN 'True' ELSE 'False' END AS pagos_captura_parciales,
       CASE WHEN pagos_captura_finales = 1 THEN 'True' ELSE 'False' END AS pagos_captura_finales
FROM ciclo_escolar
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo;

SELECT p.clave_unica,
       CASE WHEN p.pagos_al_corriente = 1 THEN 'True' ELSE 'False' END AS pagos_al_corriente,
       CASE WHEN p.prorroga_pago = 1 THEN 'True' ELSE 'False' END AS prorroga_pago
FROM pagos p JOIN inscripciones i ON i.clave_unica = p.clave_unica
WHERE i.clave_materia = @clave_materia AND i.clave_grupo = @grupo
  AND i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo
  AND p.clave_ciclo_escolar = @ciclo AND p.periodo = @periodo
ORDER BY p.clave_unica;
