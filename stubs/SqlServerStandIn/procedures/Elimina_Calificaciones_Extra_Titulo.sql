-- Deletes a student's extraordinario (clave_tipo_examen 2) when @borrar_extra = 1 and titulo
-- (clave_tipo_examen 3) when @borrar_titulo = 1, from the kardex of the group.
-- First result set: with @borrar_extra = 1, 2 if the extraordinario is deleted, -2 if there is
-- none; otherwise the titulo status, 3 if deleted, -3 if there is none.
-- Second result set: the titulo status, with a row only when both flags are set.
-- The statuses count the very rows that the DELETE below removes in the same transaction.

SELECT CASE WHEN @borrar_extra = 1
            THEN CASE WHEN EXISTS (SELECT 1 FROM kardex
                                   WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
                                     AND clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo
                                     AND periodo = @periodo AND rpe_profesor = @rpe
                                     AND clave_tipo_examen = 2)
                      THEN 2 ELSE -2 END
            ELSE CASE WHEN EXISTS (SELECT 1 FROM kardex
                                   WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
                                     AND clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo
                                     AND periodo = @periodo AND rpe_profesor = @rpe
                                     AND clave_tipo_examen = 3)
                      THEN 3 ELSE -3 END
       END AS resultado;

SELECT CASE WHEN EXISTS (SELECT 1 FROM kardex
                         WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
                           AND clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo
                           AND periodo = @periodo AND rpe_profesor = @rpe
                           AND clave_tipo_examen = 3)
            THEN 3 ELSE -3 END AS resultado
WHERE @borrar_extra = 1 AND @borrar_titulo = 1;

DELETE FROM kardex
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia
  AND clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo
  AND periodo = @periodo AND rpe_profesor = @rpe
  AND ((@borrar_extra = 1 AND clave_tipo_examen = 2) OR (@borrar_titulo = 1 AND clave_tipo_examen = 3));
