-- Capture dates of the school cycle @ciclo ('' = every cycle), for Comunes.Valida_Fecha:
-- clave_ciclo_escolar, periodo, fecha_inicio, fecha_fin. A cycle without both dates is left out.

SELECT clave_ciclo_escolar, periodo, fecha_inicio_captura AS fecha_inicio, fecha_fin_captura AS fecha_fin
FROM ciclo_escolar
WHERE (@ciclo = '' OR clave_ciclo_escolar = @ciclo)
  AND fecha_inicio_captura IS NOT NULL AND fecha_fin_captura IS NOT NULL
ORDER BY clave_ciclo_escolar, periodo;
