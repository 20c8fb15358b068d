-- Test data. Partial codes: 10 partial, 11 average, 12 ordinary, 13 extraordinary.
-- Kardex codes: 1 ordinary, 2 extraordinary, 3 title.
INSERT INTO materias (clave_materia, materia, area, parcialesxmateria, numero_examenes) VALUES
 (101, 'Derecho Civil', 1, 3, 3), (102, 'Anatomia', 2, 2, 2),
 (201, 'Introduccion', 3, 2, 3), (202, 'Optativa A', 3, 2, 3), (203, 'Optativa B', 3, 2, 3), (204, 'Practica I', 3, 2, 3),
 (205, 'Practica II', 3, 2, 3), (206, 'Seminario', 3, 2, 3), (207, 'Practica III', 3, 2, 3),
 (301, 'Bases', 3, 2, 3), (302, 'Clinica I', 3, 2, 3), (303, 'Clinica II', 3, 2, 3);

INSERT INTO alumnos (clave_unica, alumno) VALUES
 (1001, 'Ana'), (1002, 'Beto'), (1003, 'Carla'), (1004, 'Dario'), (1005, 'Elena'), (1006, 'Fer'), (1007, 'Gabi'), (1008, 'Hugo');

INSERT INTO inscripciones (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, clave_unica, cve_plan_estudios, cve_carrera, generacion) VALUES
 ('2026-2027', '01', 'A01', 101, 1001, 2010, 'DER', 2024), ('2026-2027', '01', 'A01', 101, 1002, 2010, 'DER', 2024),
 ('2026-2027', '01', 'A01', 101, 1003, 2010, 'DER', 2024), ('2026-2027', '01', 'A01', 101, 1004, 2010, 'DER', 2024),
 ('2026-2027', '01', 'A01', 101, 1005, 2010, 'DER', 2024), ('2026-2027', '01', 'A02', 102, 1001, 2010, 'DER', 2024),
 ('2026-2027', '01', 'R01', 101, 1006, 2010, 'DER', 2024), ('2026-2027', '01', 'R01', 101, 1007, 2010, 'DER', 2024),
 ('2026-2027', '01', 'A04', 101, 1008, 2010, 'DER', 2024);

INSERT INTO calificaciones_parciales (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, clave_unica, clave_tipo_examen, numero_parcial, calificacion, nombre_corto) VALUES
 ('2026-2027', '01', 'A01', 101, 1001, 10, 1, '8', ''), ('2026-2027', '01', 'A01', 101, 1001, 10, 2, '7', ''),
 ('2026-2027', '01', 'A01', 101, 1001, 10, 3, '9', ''), ('2026-2027', '01', 'A01', 101, 1001, 11, 0, '8', ''),
 ('2026-2027', '01', 'A01', 101, 1001, 12, 0, '9', ''),
 ('2026-2027', '01', 'A01', 101, 1002, 10, 1, '5', ''), ('2026-2027', '01', 'A01', 101, 1002, 10, 2, 'NP', ''),
 ('2026-2027', '01', 'A01', 101, 1002, 10, 3, '6', ''), ('2026-2027', '01', 'A01', 101, 1002, 11, 0, '5', 'ET'),
 ('2026-2027', '01', 'A01', 101, 1003, 10, 1, '9', ''), ('2026-2027', '01', 'A01', 101, 1003, 10, 2, '9', ''),
 ('2026-2027', '01', 'A01', 101, 1003, 10, 3, '9', ''),
 ('2026-2027', '01', 'R01', 101, 1006, 10, 1, '8', ''), ('2026-2027', '01', 'R01', 101, 1006, 10, 2, '6', ''),
 ('2026-2027', '01', 'R01', 101, 1006, 11, 0, '7', 'OR'), ('2026-2027', '01', 'R01', 101, 1006, 12, 0, '9', 'OR'),
 ('2026-2027', '01', 'R01', 101, 1007, 10, 1, '5', ''), ('2026-2027', '01', 'R01', 101, 1007, 10, 2, 'NP', ''),
 ('2026-2027', '01', 'R01', 101, 1007, 11, 0, '5.5', 'ET'), ('2026-2027', '01', 'R01', 101, 1007, 12, 0, '5', 'ET'),
 ('2026-2027', '01', 'R01', 101, 1007, 13, 0, '8', 'EX'),
 ('2026-2027', '01', 'A04', 101, 1008, 10, 1, '8', ''), ('2026-2027', '01', 'A04', 101, 1008, 10, 2, '7', ''),
 ('2026-2027', '01', 'A04', 101, 1008, 10, 3, '9', '');

INSERT INTO kardex (clave_unica, cve_plan_estudios, cve_carrera, generacion, clave_materia, clave_tipo_examen, calificacion, nombre_corto, fecha_acta, numero_acta) VALUES
 (1001, 2010, 'DER', 2024, 101, 1, '8', 'OR', '2026-12-01', '501'), (1002, 2010, 'DER', 2024, 101, 1, '5.5', 'OR', NULL, NULL),
 (1002, 2010, 'DER', 2024, 101, 2, '7', 'EX', NULL, NULL), (1003, 2010, 'DER', 2024, 101, 1, 'SD', 'OR', NULL, NULL),
 (1004, 2010, 'DER', 2024, 101, 1, '4', 'OR', NULL, NULL), (1004, 2010, 'DER', 2024, 101, 2, 'NP', 'EX', NULL, NULL),
 (1005, 2010, 'DER', 2024, 101, 1, 'NP', 'OR', NULL, NULL), (1005, 2010, 'DER', 2024, 101, 3, '8', 'TI', '2027-01-10', '702'),
 (1006, 2010, 'DER', 2024, 101, 1, '9', 'OR', NULL, NULL), (1007, 2010, 'DER', 2024, 101, 1, '5', 'OR', NULL, NULL),
 (1008, 2010, 'DER', 2024, 101, 1, NULL, 'OR', NULL, NULL);

INSERT INTO cambios_sinodal (clave_ciclo_escolar, periodo, clave_grupo, clave_materia, clave_unica, rpe_profesor_autorizado) VALUES
 ('2026-2027', '01', 'A01', 101, 1004, '999'), ('2026-2027', '01', 'A01', 101, 1005, '123');

-- Internship: plan 2020 ABC (earlier plan, modality 1, 10 optional credits), plan 2021 ABC (current,
-- modality 2), plans 2022 and 2023 XYZ (earlier plans, modality 2).
INSERT INTO planes_estudio (cve_plan_estudios, cve_carrera, vigente, creditos_optativos_cursar, id_modalidad_planestudios) VALUES
 (2020, 'ABC', 0, 10, 1), (2021, 'ABC', 1, 0, 2), (2022, 'XYZ', 0, 0, 2), (2023, 'XYZ', 0, 0, 2);

INSERT INTO plan_materias (cve_plan_estudios, cve_carrera, clave_materia, clave_tipo, creditos, aplica_pasantia) VALUES
 (2020, 'ABC', 201, 1, 8, 0), (2020, 'ABC', 202, 2, 6, 0), (2020, 'ABC', 203, 2, 6, 0), (2020, 'ABC', 204, 1, 8, 1),
 (2020, 'ABC', 205, 1, 8, 1), (2020, 'ABC', 206, 2, 6, 1), (2020, 'ABC', 207, 1, 8, 1),
 (2021, 'ABC', 301, 1, 8, 0), (2021, 'ABC', 302, 1, 8, 1), (2021, 'ABC', 303, 1, 8, 1),
 (2022, 'XYZ', 301, 1, 8, 0), (2022, 'XYZ', 302, 1, 8, 1), (2022, 'XYZ', 303, 1, 8, 1),
 (2023, 'XYZ', 301, 1, 8, 0), (2023, 'XYZ', 302, 1, 8, 0), (2023, 'XYZ', 303, 1, 8, 1);

INSERT INTO requisitos (cve_plan_estudios, cve_carrera, clave_materia, clave_materia_requisito) VALUES
 (2020, 'ABC', 204, 201), (2020, 'ABC', 205, 202), (2020, 'ABC', 206, 201), (2020, 'ABC', 207, 201),
 (2021, 'ABC', 302, 301), (2021, 'ABC', 303, 301), (2022, 'XYZ', 302, 301), (2022, 'XYZ', 303, 301),
 (2023, 'XYZ', 303, 301), (2023, 'XYZ', 303, 302);

-- 2001 passed 201, 202, 207; 2002 201, 203, 207; 2003 201, 202, 203; 2004 201; 2005 none;
-- 2006 (plan 2022) 301; 2007, 2008, 2009, 2011 (plan 2021) 301, with revalidations of other subjects;
-- 2010 (plan 2023) 301, 302.
INSERT INTO kardex (clave_unica, cve_plan_estudios, cve_carrera, generacion, clave_materia, clave_tipo_examen, calificacion) VALUES
 (2001, 2020, 'ABC', 2020, 201, 1, '8'), (2001, 2020, 'ABC', 2020, 202, 1, '9'), (2001, 2020, 'ABC', 2020, 207, 1, '7'),
 (2002, 2020, 'ABC', 2020, 201, 1, '8'), (2002, 2020, 'ABC', 2020, 203, 1, '9'), (2002, 2020, 'ABC', 2020, 207, 1, '7'),
 (2003, 2020, 'ABC', 2020, 201, 1, '8'), (2003, 2020, 'ABC', 2020, 202, 1, '5'), (2003, 2020, 'ABC', 2020, 202, 2, '6'),
 (2003, 2020, 'ABC', 2020, 203, 1, '10'), (2004, 2020, 'ABC', 2020, 201, 1, '6'), (2005, 2020, 'ABC', 2020, 201, 1, 'NP'),
 (2006, 2022, 'XYZ', 2020, 301, 1, '8'), (2007, 2021, 'ABC', 2020, 301, 1, '8'), (2008, 2021, 'ABC', 2020, 301, 1, '8'),
 (2009, 2021, 'ABC', 2020, 301, 1, '8'), (2011, 2021, 'ABC', 2020, 301, 1, '8'),
 (2010, 2023, 'XYZ', 2020, 301, 1, '8'), (2010, 2023, 'XYZ', 2020, 302, 1, '9');

INSERT INTO revalidaciones (clave_unica, clave_materia, clave_materia_revalidada) VALUES
 (2008, 301, 901), (2009, 301, 302), (2011, 40000, 302);
