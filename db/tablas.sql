-- Tables of the grade loads and of the internship listing. Grades and dates are text.
CREATE TABLE alumnos (
    clave_unica INT NOT NULL PRIMARY KEY,
    alumno VARCHAR(100) NOT NULL
);

CREATE TABLE materias (
    clave_materia INT NOT NULL PRIMARY KEY,
    materia VARCHAR(100) NOT NULL,
    area INT NOT NULL,
    parcialesxmateria INT NOT NULL,
    numero_examenes INT NOT NULL
);

CREATE TABLE inscripciones (
    clave_ciclo_escolar CHAR(9) NOT NULL,
    periodo CHAR(2) NOT NULL,
    clave_grupo CHAR(3) NOT NULL,
    clave_materia INT NOT NULL,
    clave_unica INT NOT NULL,
    cve_plan_estudios INT NOT NULL,
    cve_carrera CHAR(3) NOT NULL,
    generacion INT NOT NULL,
    faltas INT NOT NULL DEFAULT 0
);

-- publicada = 1: published partial grades; 0: captured and not yet published.
CREATE TABLE calificaciones_parciales (
    clave_ciclo_escolar CHAR(9) NOT NULL,
    periodo CHAR(2) NOT NULL,
    clave_grupo CHAR(3) NOT NULL,
    clave_materia INT NOT NULL,
    clave_unica INT NOT NULL,
    clave_tipo_examen INT NOT NULL,
    numero_parcial INT NOT NULL,
    calificacion VARCHAR(10) NULL,
    nombre_corto VARCHAR(10) NULL,
    publicada INT NOT NULL DEFAULT 1
);

CREATE TABLE kardex (
    clave_unica INT NOT NULL,
    cve_plan_estudios INT NOT NULL,
    cve_carrera CHAR(3) NOT NULL,
    generacion INT NOT NULL,
    clave_materia INT NOT NULL,
    clave_tipo_examen INT NOT NULL,
    calificacion VARCHAR(10) NULL,
    id_modalidad_sd INT NOT NULL DEFAULT 0,
    nombre_corto VARCHAR(10) NULL,
    fecha_acta VARCHAR(10) NULL,
    numero_acta VARCHAR(10) NULL,
    fecha_entrega_calificaciones VARCHAR(10) NULL,
    fecha_modificacion VARCHAR(10) NULL
);

CREATE TABLE cambios_sinodal (
    clave_ciclo_escolar CHAR(9) NOT NULL,
    periodo CHAR(2) NOT NULL,
    clave_grupo CHAR(3) NOT NULL,
    clave_materia INT NOT NULL,
    clave_unica INT NOT NULL,
    rpe_profesor_autorizado VARCHAR(10) NOT NULL
);

CREATE TABLE dias_sin_clases (
    clave_ciclo_escolar CHAR(9) NOT NULL,
    periodo CHAR(2) NOT NULL,
    fecha VARCHAR(10) NOT NULL
);

-- vigente = 1 marks the current plan of a career.
CREATE TABLE planes_estudio (
    cve_plan_estudios INT NOT NULL,
    cve_carrera CHAR(3) NOT NULL,
    vigente INT NOT NULL,
    creditos_optativos_cursar INT NOT NULL,
    id_modalidad_planestudios INT NOT NULL
);

-- clave_tipo: 1 mandatory, 2 optional.
CREATE TABLE plan_materias (
    cve_plan_estudios INT NOT NULL,
    cve_carrera CHAR(3) NOT NULL,
    clave_materia INT NOT NULL,
    clave_tipo INT NOT NULL,
    creditos INT NOT NULL,
    aplica_pasantia INT NOT NULL
);

CREATE TABLE requisitos (
    cve_plan_estudios INT NOT NULL,
    cve_carrera CHAR(3) NOT NULL,
    clave_materia INT NOT NULL,
    clave_materia_requisito INT NOT NULL
);

CREATE TABLE revalidaciones (
    clave_unica INT NOT NULL,
    clave_materia INT NOT NULL,
    clave_materia_revalidada INT NOT NULL
);
GO

-- A subject is passed by a kardex grade of 6 or more.
CREATE VIEW materias_aprobadas AS
SELECT DISTINCT clave_unica, cve_plan_estudios, cve_carrera, generacion, clave_materia
FROM kardex
WHERE CASE WHEN calificacion IS NULL OR calificacion IN ('', 'NP', 'SD') THEN 0
           WHEN CAST(calificacion AS DECIMAL(4, 2)) >= 6 THEN 1
           ELSE 0 END = 1;
GO
