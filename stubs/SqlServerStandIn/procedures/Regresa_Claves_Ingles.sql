-- Keys of the English subjects (clave_materia); @clave_materia = '' gives them all.

SELECT clave_materia
FROM materias_detalle
WHERE es_ingles = 1 AND (@clave_materia = '' OR clave_materia = CAST(@clave_materia AS int))
ORDER BY clave_materia;
