-- The stored procedures that FormCalif calls. Each result set is read by its position.
CREATE PROCEDURE Consulta_Capturas7
    @ciclo CHAR(9), @periodo CHAR(2), @clave_grupo CHAR(3), @clave_materia INT, @examen_regu INT, @ordinario INT
AS
BEGIN
    -- 0 INSCRIP: the group's enrolled students
    SELECT i.clave_unica, a.alumno, i.cve_plan_estudios, i.cve_carrera, i.generacion
    FROM inscripciones i JOIN alumnos a ON a.clave_unica = i.clave_unica
    WHERE i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo AND i.clave_grupo = @clave_grupo AND i.clave_materia = @clave_materia
    ORDER BY a.alumno;

    -- 1 PARCIAL_PUB: published partial grades
    SELECT clave_unica, clave_materia, clave_tipo_examen, numero_parcial, calificacion, nombre_corto
    FROM calificaciones_parciales
    WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @clave_grupo AND clave_materia = @clave_materia AND publicada = 1
    ORDER BY clave_unica, clave_tipo_examen, numero_parcial;

    -- 2 CALIF_NO_PUB: partial grades not yet published
    SELECT clave_unica, clave_materia, clave_tipo_examen, numero_parcial, calificacion, nombre_corto
    FROM calificaciones_parciales
    WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @clave_grupo AND clave_materia = @clave_materia AND publicada = 0
    ORDER BY clave_unica, clave_tipo_examen, numero_parcial;

    -- 3 KARDEX: final-exam records of the enrolled students in the subject
    SELECT k.clave_unica, k.cve_plan_estudios, k.cve_carrera, k.generacion, k.clave_materia, k.clave_tipo_examen, k.calificacion,
           k.id_modalidad_sd, k.nombre_corto, k.fecha_acta, k.numero_acta, k.fecha_entrega_calificaciones, k.fecha_modificacion
    FROM kardex k JOIN inscripciones i ON i.clave_unica = k.clave_unica AND i.clave_materia = k.clave_materia
    WHERE i.clave_ciclo_escolar = @ciclo AND i.periodo = @periodo AND i.clave_grupo = @clave_grupo AND i.clave_materia = @clave_materia
    ORDER BY k.clave_unica, k.clave_tipo_examen;

    -- 4 AREA
    SELECT area FROM materias WHERE clave_materia = @clave_materia;

    -- 5 NO_CLASES: days without classes in the period
    SELECT fecha FROM dias_sin_clases WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo;

    -- 6 INSCRIP_REVA: revalidations of the subject
    SELECT clave_unica, clave_materia_revalidada FROM revalidaciones WHERE clave_materia = @clave_materia;

    -- 7 FALTAS: absences of the enrolled students
    SELECT clave_unica, faltas
    FROM inscripciones
    WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @clave_grupo AND clave_materia = @clave_materia;

    -- 8 NUM_EXAMENES: partials of the subject
    SELECT parcialesxmateria FROM materias WHERE clave_materia = @clave_materia;

    -- 9 the subject
    SELECT clave_materia, materia FROM materias WHERE clave_materia = @clave_materia;

    -- 10 final exams of the subject
    SELECT clave_materia, numero_examenes FROM materias WHERE clave_materia = @clave_materia;

    -- 11 CAMB_SINOO: sinodal changes
    SELECT clave_unica, rpe_profesor_autorizado
    FROM cambios_sinodal
    WHERE clave_ciclo_escolar = @ciclo AND periodo = @periodo AND clave_grupo = @clave_grupo AND clave_materia = @clave_materia;
END
GO

CREATE PROCEDURE Consulta_Datos_Pasantia2
    @clave_unica INT, @plan INT, @carrera CHAR(3), @generacion INT
AS
BEGIN
    -- 0 MATERIAS_P: subjects the student passed
    SELECT clave_materia
    FROM materias_aprobadas
    WHERE clave_unica = @clave_unica AND cve_plan_estudios = @plan AND cve_carrera = @carrera AND generacion = @generacion;

    -- 1 MATERIAST_NP: subjects of the plan not yet passed
    SELECT pm.clave_materia, m.materia, pm.aplica_pasantia
    FROM plan_materias pm JOIN materias m ON m.clave_materia = pm.clave_materia
    WHERE pm.cve_plan_estudios = @plan AND pm.cve_carrera = @carrera
      AND pm.clave_materia NOT IN (SELECT clave_materia FROM materias_aprobadas
                                   WHERE clave_unica = @clave_unica AND cve_plan_estudios = @plan AND cve_carrera = @carrera AND generacion = @generacion)
    ORDER BY pm.clave_materia;

    -- 2 MATERIASOB_NP: the mandatory ones among them
    SELECT pm.clave_materia, pm.clave_tipo, pm.aplica_pasantia
    FROM plan_materias pm
    WHERE pm.cve_plan_estudios = @plan AND pm.cve_carrera = @carrera AND pm.clave_tipo = 1
      AND pm.clave_materia NOT IN (SELECT clave_materia FROM materias_aprobadas
                                   WHERE clave_unica = @clave_unica AND cve_plan_estudios = @plan AND cve_carrera = @carrera AND generacion = @generacion)
    ORDER BY pm.clave_materia;

    -- 3 DATFACULTAD: optional credits passed
    SELECT COALESCE(SUM(pm.creditos), 0) AS creditos_optativos_pasados
    FROM plan_materias pm JOIN materias_aprobadas a ON a.clave_materia = pm.clave_materia
    WHERE pm.cve_plan_estudios = @plan AND pm.cve_carrera = @carrera AND pm.clave_tipo = 2
      AND a.clave_unica = @clave_unica AND a.cve_plan_estudios = @plan AND a.cve_carrera = @carrera AND a.generacion = @generacion;

    -- 4 REQUISITOS
    SELECT clave_materia, clave_materia_requisito FROM requisitos WHERE cve_plan_estudios = @plan AND cve_carrera = @carrera;

    -- 5 REVALIDACIONES
    SELECT clave_materia, clave_materia_revalidada FROM revalidaciones WHERE clave_unica = @clave_unica;

    -- 6 PLANANTERIOR: 0 on the current plan
    SELECT CASE WHEN vigente = 1 THEN 0 ELSE 1 END AS plan_anterior
    FROM planes_estudio WHERE cve_plan_estudios = @plan AND cve_carrera = @carrera;

    -- 7 CREDMAT
    SELECT creditos_optativos_cursar AS CreditosOptativosCursar, id_modalidad_planestudios
    FROM planes_estudio WHERE cve_plan_estudios = @plan AND cve_carrera = @carrera;
END
GO
