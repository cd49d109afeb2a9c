-- Number of partials of the subject in the plan and degree (no row when it is not in the plan).
-- The degree is compared as a number, so "001" and "1" are the same.

SELECT d.numero_parciales
FROM materias m JOIN materias_detalle d ON d.clave_materia = m.clave_materia
WHERE m.clave_materia = @clave_materia AND m.cve_plan_estudios = @plan
  AND CAST(m.cve_carrera AS int) = CAST(@carrera AS int);
