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

-- Actualizar: las horas del mes y sus seis pestañas.
CREATE TABLE sidecu1.trabajadores_envio_unico (
    fecha timestamp(0),
    codigo_trabajador varchar(20),
    codigo_trabajador_a3 varchar(20),
    fecha_inicio timestamp(0),
    horas_contrato numeric,
    horas_extra numeric,
    horas_propuesta numeric,
    porcentaje numeric,
    dni varchar(20),
    codinstalacion integer,
    horas_jc numeric,
    fecha_baja timestamp(0),
    porc_contrato numeric,
    porc_reducc_act numeric,
    porc_reducc_nuevo numeric,
    cambios_mes_anterior varchar(20),
    numpropuesta numeric,
    fechaenvio timestamp(0),
    PRIMARY KEY (codigo_trabajador, fecha)
);
CREATE TABLE sidecu1.trabajador_horas_extra (
    codigo_trabajador varchar(20),
    fecha timestamp(0),
    horas numeric,
    importe numeric,
    concepto_libra integer,
    centro_id integer,
    tipo_hora varchar(20)
);
CREATE TABLE sidecu1.trabajadores_precios_pactados (
    codigo_trabajador varchar(20),
    fecha timestamp(0),
    horas numeric,
    importe numeric,
    importe_calculado numeric,
    importe_nuevo numeric,
    concepto_libra varchar(10)
);
CREATE TABLE sidecu1.trabajadores_dias_efectivos (
    codigo_productor varchar(20),
    fecha timestamp(0),
    dia_seguido integer
);

ALTER TABLE horarios.trabajador
    ADD jornada_completa integer,
    ADD id_form_h_pactadas integer,
    ADD horas_pactadas_garantizadas numeric;
CREATE TABLE horarios.convenio_categoria (
    convenio_id integer,
    convenio_categoria_id integer,
    nombre varchar(50),
    minutos_jornada_completa numeric,
    PRIMARY KEY (convenio_id, convenio_categoria_id)
);
-- Contratos de cada trabajador (FECHA_FIN 31/12/2100 cuando no tiene baja).
CREATE TABLE horarios.trabajador_laboral (
    trabajador_laboral_id integer PRIMARY KEY,
    trabajador_id integer,
    codigo_productor varchar(20),
    centro_id integer,
    fecha_inicio timestamp(0),
    fecha_fin timestamp(0),
    horas_semanales numeric,
    convenio_id integer,
    categoria_id integer,
    alta_baja_variacion_id integer
);
CREATE TABLE horarios.trabajador_contrato_libra (
    codigo_trabajador varchar(20),
    fecha_alta timestamp(0),
    fecha_baja timestamp(0)
);
CREATE TABLE horarios.actividad (
    actividad_id integer PRIMARY KEY,
    nombre varchar(50),
    centro_id integer,
    clave_interna varchar(20),
    tipo varchar(20)  -- AADD, PADEL, CURSOS, PT o FORMADOR: la columna de Precios Pactados
);
CREATE TABLE horarios.trabajador_actividad (
    trabajador_id integer,
    actividad_id integer,
    precio_hora numeric
);
-- Planificación: cada fila es una sesión (DURACION en minutos) con hasta seis trabajadores:
-- 1 contrato, 2, 5 y 6 interinidades, 3 horas extra, 4 sin coste.
CREATE TABLE horarios.planificacion_sala (
    planificacion_id serial PRIMARY KEY,
    fecha timestamp(0),
    actividad_id integer,
    duracion numeric,
    trabajador1_id integer,
    trabajador2_id integer,
    trabajador3_id integer,
    trabajador4_id integer,
    trabajador5_id integer,
    trabajador6_id integer
);
CREATE TABLE horarios.trabajador_horas_semanales (
    codigo_productor numeric,
    centro_id integer,
    fecha_inicio timestamp(0),
    fecha_fin timestamp(0),
    dias integer,
    horas_contrato numeric,
    horas_int1 numeric,
    horas_int2 numeric,
    horas_int3 numeric,
    horas_extra numeric
);
CREATE TABLE horarios.trabajador_vacacion (
    trabajador_id integer,
    centro_id integer,
    fecha_inicio timestamp(0),
    fecha_fin timestamp(0)
);
CREATE TABLE horarios.promedio_vacaciones (
    codigo_productor varchar(20),
    trabajador_id integer,
    duracion numeric,
    fecha timestamp(0)
);
CREATE TABLE horarios.cuadro_promedios_detalle (
    centro_id integer,
    fecha timestamp(0),
    trabajador_id integer,
    codigo_productor varchar(20),
    actividad_id integer,
    actividad varchar(50),
    precio_hora numeric,
    horas numeric,
    total numeric
);
CREATE TABLE horarios.horas_nocturnidad_detalle (
    trabajador_id integer,
    codigo_productor varchar(20),
    fecha timestamp(0),
    horas numeric
);
CREATE TABLE libra.rh_trabajador_alta_baja (
    codigo_trabajador varchar(20),
    fecha_validez timestamp(0),
    tipo_fecha varchar(1)
);

-- Oracle convierte los tipos en NVL(CODIGO_PRODUCTOR, 0) y en NVL(fecha, TO_DATE(...)); orafce no.
CREATE FUNCTION sidecu1.nvl(character varying, integer) RETURNS character varying
    LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2::text) $$;
CREATE FUNCTION sidecu1.nvl(timestamp, timestamp) RETURNS timestamp
    LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2) $$;

-- Validar, Eliminar Propuesta y el detalle del Envío Único.
CREATE TABLE horarios.horarios_validados (
    codinstalacion integer,
    fecha_inicio timestamp(0),
    fecha_fin timestamp(0),
    codigo_productor varchar(20),
    codusuario integer,
    horas numeric,
    fecha_validacion timestamp(0) DEFAULT LOCALTIMESTAMP(0),
    anulacion_validacion timestamp(0)
);
-- Números de propuesta (WebService1.ObtenerIdPropuesta).
CREATE SEQUENCE sidecu1.seq_propuestas;
CREATE TABLE libra.rh_cnt_cab (
    codigo_proceso bigint,
    codigo_fecha timestamp(0),
    proceso_cnt varchar(2),
    codigo_empresa varchar(10),
    status varchar(2),
    delegacion varchar(10),
    dni varchar(20),
    fecha_validez timestamp(0),
    usuario_propuesta varchar(50),
    fecha_propuesta timestamp(0),
    subempresa varchar(10),
    codigo_trabajador varchar(20)
);
CREATE TABLE libra.rh_cnt_trab_contrat_horas (
    codigo_proceso bigint,
    codigo_fecha timestamp(0),
    codigo_empresa varchar(10),
    dni varchar(20),
    fecha_validez timestamp(0),
    horas_jornada_comple numeric,
    horas_contrato numeric,
    porc_horas numeric,
    devengo_horas varchar(1),
    lunes varchar(1), martes varchar(1), miercoles varchar(1), jueves varchar(1),
    viernes varchar(1), sabado varchar(1), domingo varchar(1),
    horas_lunes numeric, horas_martes numeric, horas_miercoles numeric, horas_jueves numeric,
    horas_viernes numeric, horas_sabado numeric, horas_domingo numeric,
    tiempo_parcial varchar(1),
    observaciones varchar(200),
    usu_propuesta varchar(50),
    fecha_propuesta timestamp(0),
    status varchar(2)
);

-- Ficheros de nóminas: las variables del mes que da la API «Horarios» (stubs/ApiHorarios) y los gastos
-- de desplazamiento.
CREATE TABLE horarios.variables_mes (
    mes varchar(6),
    empresa integer,
    centro_id integer,
    centro varchar(50),
    codigo_productor_a3 varchar(20),
    nombre varchar(100),
    plus_transporte integer NOT NULL DEFAULT 0,
    nocturnidad numeric NOT NULL DEFAULT 0,
    horas_extra_normales numeric NOT NULL DEFAULT 0,
    horas_extra_festivas numeric NOT NULL DEFAULT 0,
    aadd numeric NOT NULL DEFAULT 0,
    aadd_10 numeric NOT NULL DEFAULT 0,
    padel numeric NOT NULL DEFAULT 0,
    padel_10 numeric NOT NULL DEFAULT 0,
    pt numeric NOT NULL DEFAULT 0,
    cursos numeric NOT NULL DEFAULT 0,
    formador numeric NOT NULL DEFAULT 0,
    plus_festivo numeric NOT NULL DEFAULT 0,
    horas_extra_formador numeric NOT NULL DEFAULT 0
);
CREATE TABLE sidecu1.gastos_desplazamiento (
    fecha timestamp(0),
    codinstalacion integer,
    codigotrabajador varchar(20),
    dieta_completa numeric NOT NULL DEFAULT 0,
    media_dieta numeric NOT NULL DEFAULT 0,
    kilometros numeric NOT NULL DEFAULT 0,
    parking numeric NOT NULL DEFAULT 0,
    bustaxi numeric NOT NULL DEFAULT 0,
    combustible numeric NOT NULL DEFAULT 0,
    peaje numeric NOT NULL DEFAULT 0
);

-- Funciones del programa que ningún botón llama hoy: los días de vacaciones (AccesoBD.DesGloseVacaciones),
-- los ERTE de LIBRA (Trabajadores.AnadirERTE), los contratos de LIBRA (PreciosPactados) y los ERTE de
-- cada empleado que Funciones.ObtenerPorcentajeReduccionAct consulta con la sintaxis de SQL Server.
CREATE TABLE horarios.trabajador_vacacion_detalle (
    trabajador_id integer,
    fecha timestamp(0),
    PRIMARY KEY (trabajador_id, fecha)
);
CREATE TABLE libra.rh_incidencias_lg (
    trabajador varchar(20),
    f_inicio timestamp(0),
    f_fin timestamp(0),
    situacion varchar(3)
);
CREATE TABLE horarios.centro (centro_id integer PRIMARY KEY);
CREATE TABLE libra.rh_trabajador_contratos_horas (
    codigo_trabajador varchar(20),
    fecha_contrato timestamp(0),
    fecha_validez timestamp(0),
    horas_contrato numeric
);
CREATE TABLE horarios.employees (
    employeeid integer PRIMARY KEY,
    employeecode varchar(20)
);
CREATE TABLE horarios.unemployment (
    employeeid integer,
    percentageunemployment numeric,
    startdate timestamp(0),
    enddate timestamp(0)
);
CREATE DOMAIN sidecu1.datetime AS timestamp(0);
CREATE FUNCTION sidecu1.isnull(numeric, numeric) RETURNS numeric
    LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2) $$;
