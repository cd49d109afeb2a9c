-- A student's payment state for the cycle (table 0), then the grade already saved for the exam
-- being captured (table 1): the partial or stage @tipo_examen when @ordinario is 0, the ordinary
-- grade (kardex type 1) when it is 1. Table 1 has no rows when nothing was saved.

SELECT clave_unica, pagos_al_corriente, prorroga_pago
FROM pagos
WHERE clave_unica = @clave_unica AND clave_ciclo_escolar = @ciclo AND periodo = @periodo;

SELECT clave_unica, calificacion, fecha_modificacion
FROM alumnos_parciales
WHERE @ordinario = 0 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND numero_parcial = @tipo_examen
UNION ALL
SELECT clave_unica, calificacion, fecha_modificacion
FROM kardex
WHERE @ordinario = 1 AND clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND clave_tipo_examen = 1;
