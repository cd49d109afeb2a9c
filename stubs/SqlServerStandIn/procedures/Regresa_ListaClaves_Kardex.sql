-- Subject keys whose kardex rows belong to the group: the subject and the subjects its
-- enrolments write to (clave_materia).
SELECT @clave_materia AS clave_materia
UNION
SELECT clave_materia
FROM inscripciones
WHERE clave_grupo = @grupo AND clave_ciclo_escolar = @ciclo AND periodo = @periodo
  AND clave_materia = @clave_materia;
