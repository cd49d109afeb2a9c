-- The subjects of a degree's plan of studies: clave_materia, materia, cve_carrera,
-- cve_plan_estudios, numero_parciales; @clave_materia = '' gives them all.

SELECT m.clave_materia, m.nombre_materia AS materia, m.cve_carrera, m.cve_plan_estudios, d.numero_parciales
FROM materias m LEFT JOIN materias_detalle d ON d.clave_materia = m.clave_materia
WHERE m.cve_plan_estudios = @plan AND CAST(m.cve_carrera AS int) = CAST(@carrera AS int)
  AND (@clave_materia = '' OR m.clave_materia = CAST(@clave_materia AS int))
ORDER BY m.clave_materia;
