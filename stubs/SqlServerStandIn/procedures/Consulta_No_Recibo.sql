-- Receipt numbers of the students enrolled in the subject with the professor @rpe in the cycle:
-- clave_unica, no_recibo (NULL when the student has none). @mes and @tipo_examen (the exam the
-- receipt pays) are accepted; the stand-in keeps one receipt per student and cycle.

SELECT DISTINCT i.clave_unica, p.no_recibo
FROM inscripciones i
JOIN grupos g ON g.clave_materia = i.clave_materia AND g.clave_grupo = i.clave_grupo
             AND g.clave_ciclo_escolar = i.clave_ciclo_escolar AND g.periodo = i.periodo
LEFT JOIN pagos p ON p.clave_unica = i.clave_unica AND p.clave_ciclo_escolar = i.clave_ciclo_escolar
                 AND p.periodo = i.periodo
WHERE i.clave_materia = @clave_materia AND i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo
  AND g.rpe_profesor = @rpe
ORDER BY i.clave_unica;
