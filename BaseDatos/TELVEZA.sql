/* Base de datos de las tiendas TELVEZA, que el código lee con nombres de tres partes
   (TELVEZA.dbo.DEVOLUCION) por la conexión de BD_Ventas. T-SQL para SQL Server.
   Solo las tablas y columnas que el código nombra. Sin filas: las escriben las tiendas. */

-- Notas de crédito (devoluciones) que se importan al libro de compras.
-- TOTALDESCUENTO se nombra sin alias: ninguna otra tabla del JOIN la tiene.
CREATE TABLE DEVOLUCION (
    CODEMPRESA      INT           NULL,
    CODSUCURSAL     INT           NULL,
    CODCOMPROBANTE  INT           NULL,
    CODCLIENTE      INT           NULL,
    CODVENTA        INT           NULL,
    CODUSUARIO      INT           NULL,
    NUMDEVOLUCION   VARCHAR(20)   NULL,
    FECHADEVOLUCION DATETIME      NULL,
    TOTALEXENTA     NUMERIC(18,2) NULL,
    TOTALDEVOLUCION NUMERIC(18,2) NULL,
    TOTALIVA        NUMERIC(18,2) NULL,
    TOTALGRAVADA    NUMERIC(18,2) NULL,
    TOTALDESCUENTO  NUMERIC(18,2) NULL,
    COTIZACION1     NUMERIC(18,4) NULL,
    COTIZACION2     NUMERIC(18,4) NULL,
    TIMBRADO        VARCHAR(20)   NULL,
    ESTADO          INT           NULL
);

CREATE TABLE SUCURSAL (
    CODSUCURSAL     INT          NOT NULL PRIMARY KEY,
    NUMSUCURSAL     CHAR(10)     NULL
);

CREATE TABLE TIPOCOMPROBANTE (
    CODCOMPROBANTE  INT          NOT NULL PRIMARY KEY,
    NUMTIPOCOMPRO   CHAR(10)     NULL
);

-- NUMCLIENTE pasa a PROVEEDOR.NUMPROVEEDOR con ' NC' detrás.
CREATE TABLE CLIENTES (
    CODCLIENTE      INT           NOT NULL PRIMARY KEY,
    NUMCLIENTE      CHAR(20)      NULL,
    NOMBRE          VARCHAR(100)  NULL,
    APELLIDO        VARCHAR(100)  NULL,
    NUMCEDULA       CHAR(20)      NULL,
    RUC             CHAR(20)      NULL,
    CODZONA         INT           NULL,
    DIRECCION       VARCHAR(150)  NULL,
    TELEFONO        VARCHAR(30)   NULL,
    CELULAR         VARCHAR(30)   NULL,
    FAX             VARCHAR(30)   NULL,
    EMAIL           VARCHAR(100)  NULL,
    WEB             VARCHAR(100)  NULL,
    OBSERVACION     VARCHAR(250)  NULL,
    CODUSUARIO      INT           NULL,
    CODEMPRESA      INT           NULL,
    CODPLANCUENTA   INT           NULL,
    CODCOBRADOR     INT           NULL,
    CODVENDEDOR     INT           NULL,
    CODTIPOCLIENTE  INT           NULL,
    LIMCREDITO      NUMERIC(18,2) NULL,
    FECHAINGRESO    DATETIME      NULL,
    FECGRA          DATETIME      NULL,
    PORCENTAJE      NUMERIC(5,2)  NULL
);

CREATE TABLE VENTAS (
    CODVENTA        INT          NOT NULL PRIMARY KEY,
    NUMVENTA        VARCHAR(20)  NULL,
    NROTIMBRADO     VARCHAR(20)  NULL,
    CODCLIENTE      INT          NULL,
    CODEMPRESA      INT          NULL,
    FECHAVENTA      DATETIME     NULL
);

CREATE TABLE USUARIO (
    CODUSUARIO      INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    DESUSUARIO      CHAR(30)     NULL,
    PASSUSUARIO     CHAR(30)     NULL,
    NIVELCUENTA     INT          NULL,
    USUGRA          INT          NULL,
    FECGRA          DATETIME     NULL
);
