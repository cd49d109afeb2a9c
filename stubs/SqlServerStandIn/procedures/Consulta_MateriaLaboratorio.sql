-- The laboratory of the subject in the degree's plan, when it has one: clave_laboratorio.

SELECT clave_laboratorio
FROM materias_laboratorio
WHERE clave_materia = @clave_materia AND cve_carrera = @cve_carrera AND cve_plan_estudios = @cve_plan_estudios;
