-- Two result sets for the group taught by @rpe:
-- 1. its kardex rows: clave_unica, clave_tipo_examen, calificacion;
-- 2. its partial grades of type 11 (extraordinario partial): the same columns.

SELECT clave_unica, clave_tipo_examen, calificacion
FROM kardex
WHERE clave_materia = @clave_materia AND clave_grupo = @clave_grupo
  AND clave_ciclo_escolar = @ciclo AND periodo = @periodo AND rpe_profesor = @rpe
ORDER BY clave_unica, clave_tipo_examen;

SELECT p.clave_unica, p.clave_tipo_examen, p.calificacion
FROM alumnos_parciales p
WHERE p.clave_materia = @clave_materia AND p.clave_grupo = @clave_grupo
  AND p.clave_ciclo_escolar = @ciclo AND p.periodo = @periodo
  AND p.clave_tipo_examen = 11
  AND EXISTS (SELECT 1 FROM grupos g
              WHERE g.clave_materia = p.clave_materia AND g.clave_grupo = p.clave_grupo
                AND g.clave_ciclo_escolar = p.clave_ciclo_escolar AND g.periodo = p.periodo
                AND g.rpe_profesor = @rpe)
ORDER BY p.clave_unica;
