-- The weightings of the group taught by @rpe, in six result sets:
-- 0 the weighting of the kardex subject @clave_materia_kardex by partial: numero_parcial,
--   ponderacion, es_fraccion, id_casosponderacion; one row of zeros when none is registered;
-- 1 the weighting case of the subject captured (@clave_materia): id_casosponderacion;
-- 2 the kardex subject's number of partials: parcialesxmateria;
-- 3 the weighting of the subject captured: numero_parcial, ponderacion, es_fraccion;
-- 4 the group's students: clave_unica;
-- 5 their published partial grades of the kardex subject: clave_unica, numero_parcial, calificacion.

SELECT numero_parcial, ponderacion, es_fraccion, id_casosponderacion
FROM ponderaciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
  AND clave_materia = @clave_materia_kardex AND rpe_profesor = @rpe
UNION ALL
SELECT 0, 0, 0, 0
WHERE NOT EXISTS (SELECT 1 FROM ponderaciones
                  WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
                    AND clave_materia = @clave_materia_kardex AND rpe_profesor = @rpe)
ORDER BY 1;

SELECT DISTINCT id_casosponderacion
FROM ponderaciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
  AND clave_materia = @clave_materia AND rpe_profesor = @rpe;

SELECT numero_parciales AS parcialesxmateria FROM materias_detalle WHERE clave_materia = @clave_materia_kardex;

SELECT numero_parcial, ponderacion, es_fraccion
FROM ponderaciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
  AND clave_materia = @clave_materia AND rpe_profesor = @rpe
ORDER BY numero_parcial;

SELECT clave_unica
FROM inscripciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
  AND clave_materia = @clave_materia
ORDER BY clave_unica;

SELECT clave_unica, numero_parcial, calificacion
FROM alumnos_parciales
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @grupo
  AND clave_materia = @clave_materia_kardex AND clave_tipo_examen = 8 AND publicada = 1
ORDER BY clave_unica, numero_parcial;
