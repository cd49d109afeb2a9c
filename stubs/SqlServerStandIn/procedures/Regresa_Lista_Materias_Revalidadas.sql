-- The student's revalidated subjects for the subject captured (clave_materia) and the name of
-- the modality @id_tipo_modalidad (5 revalidation, 6 equivalence) as modalidad.

SELECT r.clave_materia, t.modalidad
FROM revalidaciones r JOIN tipos_modalidad t ON t.id_tipo_modalidad = @id_tipo_modalidad
WHERE r.clave_unica = @clave_unica AND r.clave_materia = @clave_materia;
