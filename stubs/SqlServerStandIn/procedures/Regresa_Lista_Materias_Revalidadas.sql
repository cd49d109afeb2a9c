-- The student's revalidated subjects for the subject captured (clave_materia) and the name of
-- the modality @id_tipo_modalidad (5 revalidation, 6 equivalence) as modalidad.
SELECT clave_materia,
       CASE WHEN @id_tipo_modalidad = 6 THEN 'EQUIVALENCIA' ELSE 'REVALIDACION' END AS modalidad
FROM revalidaciones
WHERE clave_unica = @clave_unica AND clave_materia = @clave_materia;
