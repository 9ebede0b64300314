-- STAND-IN (sustituto): esquema de la base de datos que hay detrás del servicio web remoto
-- (Oracle: SIDECU1, HORARIOS por el enlace @HORARIOS y LIBRA) en PostgreSQL con orafce.
-- Solo las tablas y columnas que usa el SQL del programa. Las fechas de Oracle llevan hora:
-- aquí son timestamp(0).
DROP SCHEMA IF EXISTS sidecu1, horarios, libra CASCADE;
CREATE EXTENSION IF NOT EXISTS orafce;
CREATE SCHEMA sidecu1;
CREATE SCHEMA horarios;
CREATE SCHEMA libra;
SET search_path = sidecu1, horarios, libra, oracle, pg_catalog, public;

CREATE TABLE sidecu1.usuarios (
    codusuario integer PRIMARY KEY,
    usuario varchar(50) NOT NULL,
    password varchar(50),
    acceso integer,
    perfil integer
);
CREATE TABLE sidecu1.instalaciones (
    codinstalacion integer PRIMARY KEY,
    alias varchar(50),
    nombre varchar(100),
    idioma varchar(2),
    cpostal varchar(10),
    poblacion varchar(50),
    direccion varchar(100),
    fecha_cierre_eu timestamp(0)
);
-- Instalaciones con las que puede trabajar cada usuario.
CREATE TABLE sidecu1.usuarios_instalaciones (
    codusuario integer,
    codinstalacion integer,
    PRIMARY KEY (codusuario, codinstalacion)
);
CREATE TABLE sidecu1.usuario_eliminar_propuesta (codusuario integer PRIMARY KEY);
CREATE TABLE sidecu1.empresas (
    codempresa integer,
    codinstalacion integer,
    eu integer
);

CREATE TABLE horarios.departamento (
    departamento_id integer PRIMARY KEY,
    nombre varchar(50)
);
CREATE TABLE horarios.trabajador (
    trabajador_id integer PRIMARY KEY,
    codigo_productor varchar(20),
    codigo_productor_a3 varchar(20),
    nombre varchar(100),
    nif varchar(20),
    centro_id integer,
    departamento_id integer,
    activo integer,
    fecha_baja timestamp(0)
);
