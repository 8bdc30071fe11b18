-- Esquema de la base de datos de monitoreo ambiental (PostgreSQL)
CREATE TABLE IF NOT EXISTS lectura (
    id_laboratorio        varchar(20)  NOT NULL,
    tipo_monitoreo        varchar(20)  NOT NULL,
    no_log                varchar(20)  NOT NULL,
    fecha_hora            timestamp    NOT NULL,
    temperatura           double precision,
    temperatura_corregida double precision,
    humedad               double precision,
    humedad_corregida     double precision,
    presion               double precision
);

CREATE TABLE IF NOT EXISTS propiedad_area (
    id_laboratorio  varchar(20)  NOT NULL,
    id_propiedad    integer      NOT NULL, -- 1 temperatura, 2 humedad, 3 presion
    descripcion_es  varchar(100) NOT NULL,
    descripcion_en  varchar(100) NOT NULL,
    unidad          varchar(20)  NOT NULL,
    limite_inferior double precision NOT NULL,
    limite_superior double precision NOT NULL,
    PRIMARY KEY (id_laboratorio, id_propiedad)
);

CREATE TABLE IF NOT EXISTS notificacion (
    usuario    varchar(100) NOT NULL,
    fecha_hora timestamp    NOT NULL,
    mensaje_es text         NOT NULL,
    mensaje_en text         NOT NULL
);

CREATE TABLE IF NOT EXISTS sesion_usuario (
    id_sesion    serial       PRIMARY KEY,
    usuario      varchar(100) NOT NULL UNIQUE,
    direccion_ip varchar(50),
    nombre_host  varchar(100),
    idioma       varchar(10),
    estructura   varchar(100),
    accion       varchar(100),
    consecutivo  varchar(50),
    mensaje      text,
    fecha_hora   timestamp    NOT NULL
);
