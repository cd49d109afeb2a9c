-- Students of the group enrolled as revalidated (id_tipo_modalidad 5 or 6) whose subject has no
-- revalidaciones row. No rows when there are none.

SELECT i.clave_unica
FROM inscripciones i
WHERE i.clave_materia = @clave_materia AND i.clave_grupo = @grupo
  AND i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo
  AND i.cve_plan_estudios = @plan AND i.cve_carrera = @carrera
  AND i.id_tipo_modalidad IN (5, 6)
  AND NOT EXISTS (SELECT 1 FROM revalidaciones r
                  WHERE r.clave_unica = i.clave_unica AND r.clave_materia = i.clave_materia)
ORDER BY i.clave_unica;
