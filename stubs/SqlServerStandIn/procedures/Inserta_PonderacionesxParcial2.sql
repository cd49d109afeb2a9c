-- Stores the weighting of one partial of the group, replacing an earlier one.
-- Answers 1 if the row was stored, -1 if not.

DELETE FROM ponderaciones
WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @clave_grupo
  AND clave_materia = @clave_materia AND rpe_profesor = @rpe_profesor
  AND numero_parcial = @numero_parcial;

INSERT INTO ponderaciones (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, rpe_profesor,
                           numero_parcial, ponderacion, es_fraccion, id_casosponderacion)
VALUES (@ciclo, @periodo, @clave_grupo, @clave_materia, @rpe_profesor,
        @numero_parcial, @ponderacion, @es_fraccion, @id_casosponderacion);

SELECT CASE WHEN changes() = 1 THEN 1 ELSE -1 END AS resultado;
