-- STAND-IN (sustituto): datos de muestra. Las fechas salen del día en que se cargan, para que el
-- mes en curso tenga datos.
SET search_path = sidecu1, horarios, libra, oracle, pg_catalog, public;

INSERT INTO usuarios (codusuario, usuario, password, acceso, perfil) VALUES
    (1, 'nominas', 'nominas2026', 24, 1);
INSERT INTO instalaciones (codinstalacion, alias, nombre, idioma, cpostal, poblacion, direccion) VALUES
    (5, 'OVIEDO', 'Centro Deportivo Oviedo', 'ES', '33001', 'Oviedo', 'Calle Uría 1'),
    (20, 'GIJON', 'Centro Deportivo Gijón', 'ES', '33201', 'Gijón', 'Calle Corrida 2'),
    (30, 'LISBOA', 'Centro Desportivo Lisboa', 'PT', '1100', 'Lisboa', 'Rua Augusta 3');
INSERT INTO usuarios_instalaciones VALUES (1, 5), (1, 20), (1, 30);
INSERT INTO usuario_eliminar_propuesta VALUES (1);
INSERT INTO empresas VALUES (11, 5, 1), (12, 20, 1);

INSERT INTO departamento VALUES (0, 'Sin departamento'), (1, 'Deportes'), (2, 'Recepción');
INSERT INTO trabajador (trabajador_id, codigo_productor, codigo_productor_a3, nombre, nif, centro_id, departamento_id, activo, jornada_completa) VALUES
    (101, '1001', '1001', 'GARCIA LOPEZ, MARIA', '11111111H', 5, 1, 1, 0),
    (102, '1002', '1002', 'FERNANDEZ DIAZ, JUAN', '22222222J', 5, 1, 1, 1),
    (103, '1003', '1003', 'MENENDEZ ALVAREZ, LUCIA', '33333333P', 5, 2, 1, 0),
    (201, '2001', '2001', 'SUAREZ PEREZ, PABLO', '44444444A', 20, 1, 1, 0),
    (202, '2002', '2002', 'RODRIGUEZ GONZALEZ, ELENA', '55555555K', 20, 2, 1, 1);

-- El mes en curso (M0), su primer lunes (L0) y el lunes anterior al 24 del mes anterior (L24).
CREATE TEMP TABLE mes AS
    SELECT date_trunc('month', LOCALTIMESTAMP(0))::timestamp(0) m0,
           date_trunc('week', date_trunc('month', LOCALTIMESTAMP(0)))::timestamp(0) l0;
ALTER TABLE mes ADD l24 timestamp(0);
UPDATE mes SET l24 = l0 - interval '7 days';

INSERT INTO convenio_categoria VALUES (1, 1, 'MONITOR', 2340);
-- 1001: 30 h de contrato y 35 planificadas; 1002: jornada completa con vacaciones y horas extra;
-- 1003: entra después del corte del mes anterior («Anterior») y todas sus horas son pactadas.
INSERT INTO trabajador_laboral
    SELECT t.trabajador_id, t.trabajador_id, t.codigo_productor, t.centro_id,
           CASE WHEN t.trabajador_id = 103 THEN mes.l24 + interval '2 days' ELSE mes.m0 - interval '2 years' END,
           TIMESTAMP '2100-12-31', h.horas, 1, 1, 1
    FROM trabajador t, mes, (VALUES (101, 30), (102, 39), (103, 20), (201, 25), (202, 39)) h(id, horas)
    WHERE h.id = t.trabajador_id;
INSERT INTO libra.rh_trabajador_alta_baja SELECT codigo_productor, fecha_inicio, 'A' FROM trabajador_laboral;

INSERT INTO actividad VALUES
    (1, 'SALA', 5, '100', NULL), (2, 'AADD', 5, '200', 'AADD'), (3, 'PADEL', 5, '300', 'PADEL'),
    (5, 'FORMACION', 5, '39091750', 'FORMADOR'), (6, 'SALA', 20, '100', NULL);
INSERT INTO trabajador_actividad VALUES (102, 2, 10), (101, 5, 15), (101, 2, 10), (103, 3, 12);

-- Planificación de lunes a viernes, desde la semana del mes anterior hasta la última del mes.
INSERT INTO planificacion_sala (fecha, actividad_id, duracion, trabajador1_id)
    SELECT d + interval '9 hours', p.actividad, p.minutos, p.id
    FROM mes, generate_series(date_trunc('week', mes.m0 - interval '1 month'),
                              date_trunc('week', mes.m0 + interval '1 month' - interval '1 day') + interval '6 days',
                              interval '1 day') d,
         (VALUES (101, 1, 420), (102, 1, 468), (103, 3, 240), (201, 6, 300), (202, 6, 468)) p(id, actividad, minutos),
         trabajador_laboral tl
    WHERE extract(isodow FROM d) <= 5 AND tl.trabajador_id = p.id AND d >= tl.fecha_inicio
      AND NOT (p.id = 102 AND d BETWEEN mes.l0 + interval '7 days' AND mes.l0 + interval '11 days');
INSERT INTO planificacion_sala (fecha, actividad_id, duracion, trabajador3_id)
    SELECT mes.l0 + d, a, m, id FROM mes,
        (VALUES (interval '16 days 18 hours', 2, 120, 102), (interval '17 days 18 hours', 2, 120, 102),
                (interval '15 days 18 hours', 5, 90, 101)) x(d, a, m, id);
INSERT INTO trabajador_vacacion
    SELECT 102, 5, mes.l0 + interval '7 days', mes.l0 + interval '11 days' FROM mes;

INSERT INTO horas_nocturnidad_detalle
    SELECT id, cod, mes.m0 + d, h FROM mes,
        (VALUES (101, '1001', interval '2 days', 1.5), (101, '1001', interval '3 days', 1.5),
                (101, '1001', interval '9 days', 1.5), (102, '1002', interval '4 days', 2),
                (102, '1002', interval '5 days', 2), (201, '2001', interval '5 days', 1)) x(id, cod, d, h);

-- Precios pactados del mes: 1001 AADD y una regularización (ACTIVIDAD_ID 0); 1003 todo PADEL.
INSERT INTO cuadro_promedios_detalle
    SELECT 5, mes.l0 + d, 101, '1001', 2, 'AADD', 10, 2, 20 FROM mes, (VALUES (interval '14 days'), (interval '15 days'), (interval '16 days')) x(d);
INSERT INTO cuadro_promedios_detalle SELECT 5, mes.m0, 101, '1001', 0, 'PROMEDIO VACACIONES', 1, 1, 14 FROM mes;
INSERT INTO cuadro_promedios_detalle
    SELECT 5, p.fecha::date, 103, '1003', 3, 'PADEL', 12, round(p.duracion / 60, 2), round(12 * p.duracion / 60, 2)
    FROM planificacion_sala p, mes WHERE p.trabajador1_id = 103 AND date_trunc('month', p.fecha) = mes.m0;

INSERT INTO trabajadores_dias_efectivos
    SELECT t.codigo_productor, d, extract(isodow FROM d)
    FROM mes, trabajador t, generate_series(mes.m0, mes.m0 + interval '1 month' - interval '1 day', interval '1 day') d
    WHERE t.trabajador_id IN (101, 102, 201) AND extract(isodow FROM d) <= 5;

-- Festivos: horas extra festivas (concepto 209) de 1002 y plus festivo (CH03) de 1001.
INSERT INTO trabajador_horas_extra (codigo_trabajador, fecha, horas, importe, concepto_libra, centro_id)
    SELECT '1002', mes.m0 + interval '7 days', 4, 60, 209, 5 FROM mes;
INSERT INTO trabajadores_precios_pactados (codigo_trabajador, fecha, horas, importe, concepto_libra)
    SELECT '1001', mes.m0 + d, 4, 20, 'CH03' FROM mes, (VALUES (interval '7 days'), (interval '8 days')) x(d);

-- El Envío Único del mes anterior, ya enviado.
INSERT INTO trabajadores_envio_unico (fecha, codigo_trabajador, fecha_inicio, horas_contrato, horas_extra,
        horas_propuesta, porcentaje, dni, codinstalacion, horas_jc, fecha_baja, porc_contrato,
        porc_reducc_act, porc_reducc_nuevo, cambios_mes_anterior, numpropuesta)
    SELECT mes.m0 - interval '1 month', t.codigo_productor, tl.fecha_inicio, tl.horas_semanales, 0,
           x.horas, x.porc, t.nif, t.centro_id, 39, TIMESTAMP '2100-12-31', x.porc, 0, 0, '', 1
    FROM mes, trabajador t, trabajador_laboral tl,
         (VALUES (101, 30, 76.92), (102, 39, 100), (201, 25, 64.1), (202, 39, 100)) x(id, horas, porc)
    WHERE t.trabajador_id = x.id AND tl.trabajador_id = x.id;

-- Variables del mes (API «Horarios») y gastos de desplazamiento; 1003 solo tiene gastos.
INSERT INTO variables_mes (mes, empresa, centro_id, centro, codigo_productor_a3, nombre, plus_transporte, nocturnidad, horas_extra_normales, horas_extra_festivas, aadd, padel, plus_festivo, horas_extra_formador)
    SELECT to_char(mes.m0, 'MMYYYY'), e.codempresa, t.centro_id, i.alias, t.codigo_productor_a3, t.nombre, x.transporte, x.noct, x.extra, x.festiva, x.aadd, x.padel, x.festivo, x.formador
    FROM mes, trabajador t, instalaciones i, empresas e,
         (VALUES (101, 20, 4.5, 0, 0, 6, 0, 8, 1.5), (102, 20, 4, 4, 4, 0, 0, 0, 0), (201, 15, 1, 0, 0, 0, 0, 0, 0))
         x(id, transporte, noct, extra, festiva, aadd, padel, festivo, formador)
    WHERE t.trabajador_id = x.id AND i.codinstalacion = t.centro_id AND e.codinstalacion = t.centro_id;
INSERT INTO gastos_desplazamiento (fecha, codinstalacion, codigotrabajador, dieta_completa, media_dieta, kilometros, parking, bustaxi, combustible, peaje)
    SELECT mes.m0 + d, c, cod, dc, md, km, pk, bt, co, pe FROM mes,
        (VALUES (interval '3 days', 5, '1001', 25, 0, 40, 0, 0, 0, 0), (interval '10 days', 5, '1001', 0, 12.5, 20, 0, 0, 0, 3.2),
                (interval '4 days', 5, '1003', 0, 0, 0, 6, 8.5, 0, 0), (interval '5 days', 20, '2002', 0, 0, 0, 5, 0, 30, 0))
        x(d, c, cod, dc, md, km, pk, bt, co, pe);
