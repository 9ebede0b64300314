-- STAND-IN (sustituto): datos de muestra. Las fechas salen del día en que se cargan, para que el
-- mes en curso tenga datos.
SET search_path = sidecu1, horarios, libra, oracle, pg_catalog, public;

INSERT INTO usuarios (codusuario, usuario, password, acceso, perfil) VALUES
    (1, 'nominas', 'nominas2026', 24, 1);
INSERT INTO instalaciones (codinstalacion, alias, nombre, idioma, cpostal, poblacion, direccion) VALUES
    (5, 'OVIEDO', 'Centro Deportivo Oviedo', 'ES', '33001', 'Oviedo', 'Calle Uría 1'),
    (20, 'GIJON', 'Centro Deportivo Gijón', 'ES', '33201', 'Gijón', 'Calle Corrida 2');
INSERT INTO usuarios_instalaciones VALUES (1, 5), (1, 20);
INSERT INTO usuario_eliminar_propuesta VALUES (1);
INSERT INTO empresas VALUES (11, 5, 1), (12, 20, 1);

INSERT INTO departamento VALUES (0, 'Sin departamento'), (1, 'Deportes'), (2, 'Recepción');
INSERT INTO trabajador (trabajador_id, codigo_productor, codigo_productor_a3, nombre, nif, centro_id, departamento_id, activo) VALUES
    (101, '1001', '1001', 'GARCIA LOPEZ, MARIA', '11111111H', 5, 1, 1),
    (102, '1002', '1002', 'FERNANDEZ DIAZ, JUAN', '22222222J', 5, 1, 1),
    (103, '1003', '1003', 'MENENDEZ ALVAREZ, LUCIA', '33333333P', 5, 2, 1),
    (201, '2001', '2001', 'SUAREZ PEREZ, PABLO', '44444444A', 20, 1, 1),
    (202, '2002', '2002', 'RODRIGUEZ GONZALEZ, ELENA', '55555555K', 20, 2, 1);
