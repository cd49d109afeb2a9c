-- Tables of the SQL Server stand-in (SQLite). Declared types decide what the client receives:
-- int -> Int32, varchar/char -> String, datetime -> DateTime, blob -> Byte().

CREATE TABLE facultad (
    id_dependencia int,
    nombre varchar(100),
    logotipo blob
);

CREATE TABLE ciclo_escolar (
    clave_ciclo_escolar char(9),
    periodo char(2),
    fecha_inicio_captura datetime,
    fecha_fin_captura datetime,
    pagos_captura_parciales int,
    pagos_captura_finales int
);

CREATE TABLE materias (
    clave_materia int,
    nombre_materia varchar(100),
    cve_plan_estudios int,
    cve_carrera char(3),
    area int
);

CREATE TABLE profesores (
    rpe int,
    nombre_profesor varchar(120)
);

CREATE TABLE grupos (
    clave_materia int,
    clave_grupo char(3),
    clave_ciclo_escolar char(9),
    periodo char(2),
    rpe_profesor int
);

CREATE TABLE alumnos (
    clave_unica int,
    nombre_alumno varchar(120),
    cve_plan_estudios int,
    cve_carrera char(3),
    generacion int
);

-- id_tipo_modalidad 5 and 6 are revalidated enrolments, which need a revalidaciones row.
CREATE TABLE inscripciones (
    clave_unica int,
    clave_materia int,
    clave_grupo char(3),
    clave_ciclo_escolar char(9),
    periodo char(2),
    cve_plan_estudios int,
    cve_carrera char(3),
    generacion int,
    id_tipo_modalidad int
);

CREATE TABLE revalidaciones (
    clave_unica int,
    clave_materia int
);

CREATE TABLE pagos (
    clave_unica int,
    clave_ciclo_escolar char(9),
    periodo char(2),
    no_recibo varchar(20),
    pagos_al_corriente int,
    prorroga_pago int
);

-- clave_tipo_examen: 1 ordinario, 2 extraordinario, 3 titulo.
-- estado_materia: 'A' passed, 'R' failed.
CREATE TABLE kardex (
    clave_unica int,
    clave_materia int,
    clave_grupo char(3),
    clave_ciclo_escolar char(9),
    periodo char(2),
    rpe_profesor int,
    clave_tipo_examen int,
    calificacion varchar(4),
    estado_materia char(1),
    cve_plan_estudios int,
    cve_carrera char(3),
    generacion int,
    numero_acta varchar(6),
    fecha_acta datetime,
    fecha_aplicacion_examen datetime,
    fecha_entrega_calificaciones datetime,
    mes int,
    modifico varchar(50),
    fecha_modificacion datetime
);

-- Partial grades and absences. clave_tipo_examen: 8 partial, 9, 10, 11.
-- publicada: 1 once the professor has published the grade, 0 before.
CREATE TABLE alumnos_parciales (
    clave_unica int,
    clave_materia int,
    clave_grupo char(3),
    clave_ciclo_escolar char(9),
    periodo char(2),
    numero_parcial int,
    clave_tipo_examen int,
    calificacion varchar(4),
    faltas int,
    no_clases int,
    id_modalidad_sd int,
    publicada int,
    cve_plan_estudios int,
    cve_carrera char(3),
    generacion int,
    fecha_aplicacion_examen datetime,
    fecha_entrega_calificaciones datetime,
    modifico varchar(50),
    fecha_modificacion datetime
);

CREATE TABLE ponderaciones (
    clave_ciclo_escolar char(9),
    periodo char(2),
    clave_grupo char(3),
    clave_materia int,
    rpe_profesor int,
    numero_parcial int,
    ponderacion int,
    es_fraccion int,
    id_casosponderacion int
);

-- Written by InsertaLogInscripciones5 and
-- Elimina_Calificaciones_CapturaCalificacionesParcialesXGrupo.
CREATE TABLE log_calificaciones (
    id_log integer PRIMARY KEY,
    clave_unica int,
    clave_materia int,
    clave_grupo char(3),
    clave_ciclo_escolar char(9),
    periodo char(2),
    id_estado_log int,
    id_proceso char(2),
    modifico varchar(80),
    error varchar(200),
    id_logaplicacion int,
    id_logtipoproceso int,
    id_logproceso int,
    id_logtramite int,
    clave_ciclo_escolar_tramite char(9),
    periodo_tramite char(2),
    id_logcalendario int,
    cve_plan_estudios int,
    cve_carrera char(3),
    generacion int,
    dir varchar(40),
    maquina varchar(120),
    otros varchar(180),
    fecha datetime
);

-- What the capture screens read of a subject besides materias: its department, partials,
-- social-service level (NULL for other subjects), whether it is English and whether it has a
-- single exam.
CREATE TABLE materias_detalle (
    clave_materia int,
    clave_departamento int,
    numero_parciales int,
    nivel_servicio_social int,
    es_ingles int,
    un_examen int
);

-- Names of the enrolment modalities (procedure Regresa_Lista_Materias_Revalidadas).
CREATE TABLE tipos_modalidad (
    id_tipo_modalidad int,
    modalidad varchar(30)
);

-- Laboratory of a subject in a degree's plan (procedure Consulta_MateriaLaboratorio).
CREATE TABLE materias_laboratorio (
    clave_materia int,
    cve_carrera char(3),
    cve_plan_estudios int,
    clave_laboratorio int
);
