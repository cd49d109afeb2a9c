-- The weightings registered by the professor for the group (one row per partial); no rows when
-- there are none.

SELECT numero_parcial, ponderacion, es_fraccion, id_casosponderacion
FROM ponderaciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_materia = @clave_materia
  AND clave_grupo = @clave_grupo AND rpe_profesor = @rpe
ORDER BY numero_parcial;
