-- Subject keys whose kardex rows belong to the group: the subjects its enrolments write to
-- (clave_materia); no rows when the group has no enrolments.

SELECT DISTINCT clave_materia
FROM inscripciones
WHERE clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND clave_materia = @clave_materia;
