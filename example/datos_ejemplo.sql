-- Example data: group E01 of subject 501 with three students, and student 3001 of plan 2020 ABC
-- with internship subjects. Partial code 10 is a partial; kardex code 1 is the ordinary exam.
INSERT INTO materias (clave_materia, materia, area, parcialesxmateria, numero_examenes) VALUES
 (501, 'Derecho Romano', 1, 2, 3), (601, 'Introduccion', 3, 2, 3), (602, 'Practica I', 3, 2, 3), (603, 'Practica II', 3, 2, 3);

INSERT INTO alumnos (clave_unica, alumno) VALUES (3001, 'Irma Lopez'), (3002, 'Jorge Ruiz'), (3003, 'Karla Soto');

INSERT INTO inscripciones (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, clave_unica, cve_plan_estudios, cve_carrera, generacion) VALUES
 ('2026-2027', '01', 'E01', 501, 3001, 2020, 'ABC', 2020), ('2026-2027', '01', 'E01', 501, 3002, 2020, 'ABC', 2020),
 ('2026-2027', '01', 'E01', 501, 3003, 2020, 'ABC', 2020);

INSERT INTO calificaciones_parciales (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, clave_unica, clave_tipo_examen, numero_parcial, calificacion, nombre_corto) VALUES
 ('2026-2027', '01', 'E01', 501, 3001, 10, 1, '9', ''), ('2026-2027', '01', 'E01', 501, 3001, 10, 2, '8', ''),
 ('2026-2027', '01', 'E01', 501, 3002, 10, 1, '6', ''), ('2026-2027', '01', 'E01', 501, 3002, 10, 2, '7', ''),
 ('2026-2027', '01', 'E01', 501, 3003, 10, 1, 'NP', ''), ('2026-2027', '01', 'E01', 501, 3003, 10, 2, '5', '');

INSERT INTO kardex (clave_unica, cve_plan_estudios, cve_carrera, generacion, clave_materia, clave_tipo_examen, calificacion, nombre_corto, fecha_acta, numero_acta) VALUES
 (3001, 2020, 'ABC', 2020, 501, 1, '9', 'OR', '2026-12-10', '801'), (3002, 2020, 'ABC', 2020, 501, 1, '7', 'OR', '2026-12-10', '801'),
 (3003, 2020, 'ABC', 2020, 501, 1, '5', 'OR', '2026-12-10', '801'), (3001, 2020, 'ABC', 2020, 601, 1, '8', 'OR', NULL, NULL);

INSERT INTO planes_estudio (cve_plan_estudios, cve_carrera, vigente, creditos_optativos_cursar, id_modalidad_planestudios) VALUES
 (2020, 'ABC', 0, 0, 2);

INSERT INTO plan_materias (cve_plan_estudios, cve_carrera, clave_materia, clave_tipo, creditos, aplica_pasantia) VALUES
 (2020, 'ABC', 601, 1, 8, 0), (2020, 'ABC', 602, 1, 8, 1), (2020, 'ABC', 603, 1, 8, 1);

INSERT INTO requisitos (cve_plan_estudios, cve_carrera, clave_materia, clave_materia_requisito) VALUES
 (2020, 'ABC', 602, 601), (2020, 'ABC', 603, 601);
