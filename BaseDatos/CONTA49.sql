/* Base de datos contable CONTA49: la que nombra Total.xml (Initial Catalog) y la que el código
   nombra una vez como CONTA49.DBO.CLIENTES. T-SQL para SQL Server.
   Cada tabla y columna que el código nombra, con los tipos que el código escribe y lee:
   códigos INT (el código calcula MAX + 1), importes NUMERIC(18,2), cotizaciones NUMERIC(18,4),
   fechas DATETIME (llegan como texto dd/MM/yyyy), indicadores INT (0/1).
   Al final, las filas que el programa necesita para arrancar. */

CREATE TABLE EMPRESA (
    CODEMPRESA      INT          NOT NULL PRIMARY KEY,
    NOMFANTASIA     VARCHAR(100) NULL
);

-- Sin columnas LOCALES, CODCOMPROBANTE ni CODCONCOMPRA: LibroCompra.REVERTIRIMPORT las nombra
-- sin alias en un JOIN de CONCOMPRAS con SUCURSAL.
CREATE TABLE SUCURSAL (
    CODSUCURSAL     INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMSUCURSAL     CHAR(10)     NULL,
    DESSUCURSAL     VARCHAR(50)  NULL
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

CREATE TABLE SISTEMAS (
    CODSISTEMAS     INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMSISTEMAS     CHAR(10)     NULL,
    DESSISTEMAS     VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE MODULOS (
    CODMODULO       INT          NOT NULL,
    CODSISTEMAS     INT          NOT NULL,
    CODEMPRESA      INT          NULL,
    DESMODULO       CHAR(40)     NULL,
    USUARIO         INT          NULL,
    FECGRA          DATETIME     NULL,
    [SELECT]        INT          NULL,
    [INSERT]        INT          NULL,
    [UPDATE]        INT          NULL,
    [DELETE]        INT          NULL,
    [PRINT]         INT          NULL,
    VENCIDAS        INT          NULL,
    LIMITECREDITO   INT          NULL,
    [DESC]          INT          NULL,
    ANULAR          INT          NULL,
    PRIMARY KEY (CODMODULO, CODSISTEMAS)
);

CREATE TABLE MODULOUSUARIO (
    CODMODULO       INT          NULL,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    [SELECT]        INT          NULL,
    [INSERT]        INT          NULL,
    [UPDATE]        INT          NULL,
    [DELETE]        INT          NULL,
    [PRINT]         INT          NULL,
    VENCIDAS        INT          NULL,
    LIMITECREDITO   INT          NULL,
    [DESC]          INT          NULL,
    ANULAR          INT          NULL
);

-- Principal.CargarConfiguraciones lee cada columna en un String: ninguna puede ser NULL.
-- COLOR1..10 son 'R,G,B'; TAMANO1..6 son tamaños de letra en texto ('8').
CREATE TABLE CONFIGURACION (
    CODEMPRESA           INT          NOT NULL PRIMARY KEY,
    MONEDA1              INT          NULL,
    MONEDA2              INT          NULL,
    CANDECIMALESIMPORTE  INT          NULL,
    CANDECIMALESCANTIDAD INT          NULL,
    PRODUCTO1            VARCHAR(50)  NULL,
    PRODUCTO2            VARCHAR(50)  NULL,
    PRODUCTO3            VARCHAR(50)  NULL,
    FORMATOFECHA         VARCHAR(20)  NULL,
    FORMATOCUENTA        VARCHAR(30)  NULL,
    CALCIVA              INT          NULL,
    CALCDESC             INT          NULL,
    COSTOPP              INT          NULL,
    COLOR1               VARCHAR(20)  NULL,
    COLOR2               VARCHAR(20)  NULL,
    COLOR3               VARCHAR(20)  NULL,
    COLOR4               VARCHAR(20)  NULL,
    COLOR5               VARCHAR(20)  NULL,
    COLOR6               VARCHAR(20)  NULL,
    COLOR7               VARCHAR(20)  NULL,
    COLOR8               VARCHAR(20)  NULL,
    COLOR9               VARCHAR(20)  NULL,
    COLOR10              VARCHAR(20)  NULL,
    TAMANO1              VARCHAR(10)  NULL,
    TAMANO2              VARCHAR(10)  NULL,
    TAMANO3              VARCHAR(10)  NULL,
    TAMANO4              VARCHAR(10)  NULL,
    TAMANO5              VARCHAR(10)  NULL,
    TAMANO6              VARCHAR(10)  NULL,
    CONCOMPRAS           INT          NULL,
    CONVENTAS            INT          NULL,
    CONCAJA              INT          NULL,
    CONCOBROS            INT          NULL,
    CONPAGOS             INT          NULL,
    CONBANCOS            INT          NULL,
    CONDEVO              INT          NULL,
    CONTRANSFER          INT          NULL,
    CONAJUSTE            INT          NULL,
    CONTARJE             INT          NULL,
    CONNDEBITO           INT          NULL,
    CONNCREDITO          INT          NULL,
    CONRETENPRO          INT          NULL,
    CONRETENCLI          INT          NULL,
    CUEDIFCAMPAGO        INT          NULL,
    CUEDIFCAMCOBRO       INT          NULL
);

-- Una fila por empresa: LibroVenta y LibroCompra leen INICIO y FIN con subconsultas que solo
-- filtran por CODEMPRESA.
CREATE TABLE CONPARAMETRO (
    CODEMPRESA       INT          NOT NULL PRIMARY KEY,
    CODSUCURSAL      INT          NULL,
    INICIO           DATETIME     NULL,
    FIN              DATETIME     NULL,
    CUENTAIVAHABER   INT          NULL,
    RUCCONTRIBUYENTE CHAR(20)     NULL,
    FORMULARIONRO    CHAR(20)     NULL,
    NROORDEN2        CHAR(20)     NULL
);

CREATE TABLE MONEDA (
    CODMONEDA       INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMMONEDA       CHAR(10)     NULL,
    DESMONEDA       VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL,
    PRIORIDAD       INT          NULL,
    SIMBOLO         CHAR(5)      NULL,
    DECIMALES       INT          NULL
);

CREATE TABLE COTIZACION (
    CODEMPRESA      INT           NULL,
    CODMONEDA       INT           NULL,
    FECHAMOVIMIENTO DATETIME      NULL,
    FACTORVENTA     NUMERIC(18,4) NULL,
    FACTORCOBRO     NUMERIC(18,4) NULL
);

CREATE TABLE PLANCUENTAS (
    CODPLANCUENTA   INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMPLANCUENTA   CHAR(20)     NULL,
    DESPLANCUENTA   VARCHAR(100) NULL,
    SUBCUENTA       CHAR(20)     NULL,
    DESSUBCUENTA    VARCHAR(100) NULL,
    ASENTABLE       INT          NULL
);

CREATE TABLE CENTROCOSTO (
    CODCENTRO       INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMCENTRO       CHAR(10)     NULL,
    DESCENTRO       VARCHAR(50)  NULL,
    PRIORIDAD       INT          NULL
);

CREATE TABLE IVA (
    CODIVA          INT           NOT NULL PRIMARY KEY,
    CODUSUARIO      INT           NULL,
    CODEMPRESA      INT           NULL,
    NUMIVA          CHAR(10)      NULL,
    DESIVA          VARCHAR(50)   NULL,
    FECGRA          DATETIME      NULL,
    PORCENTAJEIVA   NUMERIC(5,2)  NULL,
    COHEFICIENTE    NUMERIC(9,4)  NULL,
    PRIORIDAD       INT           NULL,
    CUENTADEBE      INT           NULL,
    CUENTAHABER     INT           NULL
);

-- Sin NUMCOMPROBANTE ni FECCOMPROBANTE: LibroVenta.Existe_Comprobante las nombra sin alias en un
-- JOIN con CONVENTAS.
CREATE TABLE TIPOCOMPROBANTE (
    CODCOMPROBANTE  INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMTIPOCOMPRO   CHAR(10)     NULL,
    DESCOMPROBANTE  VARCHAR(50)  NULL,
    CODPLANCUENTA   INT          NULL,
    CODUSUARIO      INT          NULL,
    COMPRAS         INT          NULL,
    VENTAS          INT          NULL,
    COBROS          INT          NULL,
    PAGOS           INT          NULL,
    INVENTARIO      INT          NULL,
    CONVENTAS       INT          NULL,
    CONCOMPRAS      INT          NULL,
    NCREDITO        INT          NULL,
    NDEBITO         INT          NULL,
    OTROS           INT          NULL
);

CREATE TABLE PAIS (
    CODPAIS         INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMPAIS         CHAR(10)     NULL,
    DESPAIS         VARCHAR(50)  NULL,
    PRIORIDAD       INT          NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE DEPARTAMENTO (
    CODDEPARTAMENTO INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    CODPAIS         INT          NULL,
    NUMDEPARTAMENTO CHAR(10)     NULL,
    DESDEPARTAMENTO VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE CIUDAD (
    CODCIUDAD       INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    CODDEPARTAMENTO INT          NULL,
    NUMCIUDAD       CHAR(10)     NULL,
    DESCIUDAD       VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE ZONA (
    CODZONA         INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMZONA         CHAR(10)     NULL,
    DESZONA         VARCHAR(50)  NULL,
    CODSUCURSAL     INT          NULL,
    CODUSUARIO      INT          NULL,
    CODCIUDAD       INT          NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE COBRADOR (
    CODCOBRADOR     INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMCOBRADOR     CHAR(10)     NULL,
    USUARIO         INT          NULL,
    DESCOBRADOR     VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE VENDEDOR (
    CODVENDEDOR     INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMVENDEDOR     CHAR(10)     NULL,
    USUARIO         INT          NULL,
    DESVENDEDOR     VARCHAR(50)  NULL,
    FECGRA          DATETIME     NULL
);

CREATE TABLE TIPOCLIENTE (
    CODTIPOCLIENTE  INT          NOT NULL PRIMARY KEY,
    CODEMPRESA      INT          NULL,
    NUMTIPOCLIENTE  CHAR(10)     NULL,
    DESTIPOCLIENTE  VARCHAR(50)  NULL
);

CREATE TABLE CLIENTES (
    CODCLIENTE      INT           NOT NULL PRIMARY KEY,
    NUMCLIENTE      CHAR(20)      NULL,
    NOMBRE          VARCHAR(100)  NULL,
    APELLIDO        VARCHAR(100)  NULL,
    CODUSUARIO      INT           NULL,
    CODEMPRESA      INT           NULL,
    CODPLANCUENTA   INT           NULL,
    CODZONA         INT           NULL,
    CODCOBRADOR     INT           NULL,
    CODVENDEDOR     INT           NULL,
    CODTIPOCLIENTE  INT           NULL,
    NUMCEDULA       CHAR(20)      NULL,
    RUC             CHAR(20)      NULL,
    DIRECCION       VARCHAR(150)  NULL,
    TELEFONO        VARCHAR(30)   NULL,
    CELULAR         VARCHAR(30)   NULL,
    FAX             VARCHAR(30)   NULL,
    EMAIL           VARCHAR(100)  NULL,
    WEB             VARCHAR(100)  NULL,
    LIMCREDITO      NUMERIC(18,2) NULL,
    FECHAINGRESO    DATETIME      NULL,
    FECGRA          DATETIME      NULL,
    PORCENTAJE      NUMERIC(5,2)  NULL,
    OBSERVACION     VARCHAR(250)  NULL,
    DIASVENCIMIENTO INT           NULL,
    CONDICIONVENTA  VARCHAR(20)   NULL
);

-- NUMPROVEEDOR recibe el NUMCLIENTE de la tienda seguido de ' NC'.
CREATE TABLE PROVEEDOR (
    CODPROVEEDOR    INT          NOT NULL PRIMARY KEY,
    CODUSUARIO      INT          NULL,
    CODEMPRESA      INT          NULL,
    NUMPROVEEDOR    CHAR(30)     NULL,
    NOMBRE          VARCHAR(100) NULL,
    FECGRA          DATETIME     NULL,
    APELLIDO        VARCHAR(100) NULL,
    NUMCEDULA       CHAR(20)     NULL,
    RUC             CHAR(20)     NULL,
    DIRECCION       VARCHAR(150) NULL,
    TELEFONO        VARCHAR(30)  NULL,
    CELULAR         VARCHAR(30)  NULL,
    FAX             VARCHAR(30)  NULL,
    EMAIL           VARCHAR(100) NULL,
    WEB             VARCHAR(100) NULL,
    CODZONA         INT          NULL,
    CODPLANCUENTA   INT          NULL,
    OBSERVACION     VARCHAR(250) NULL
);

-- Sin NUMTIPOCOMPRO: LibroVenta.Existe_Comprobante la nombra sin alias en un JOIN con
-- TIPOCOMPROBANTE.
CREATE TABLE CONVENTAS (
    CODCONVENTAS     INT           NOT NULL PRIMARY KEY,
    NUMVENTA         INT           NULL,
    CODUSUARIO       INT           NULL,
    CODEMPRESA       INT           NULL,
    CODCOMPROBANTE   INT           NULL,
    CODASIENTO       INT           NULL,
    CODSUCURSAL      INT           NULL,
    CODMONEDA        INT           NULL,
    CODCLIENTE       INT           NULL,
    CUENTAH          INT           NULL,
    CUENTAD          INT           NULL,
    CUENTAI          INT           NULL,
    NUMCOMPROBANTE   CHAR(20)      NULL,
    FECCOMPROBANTE   DATETIME      NULL,
    TIPOIVA          INT           NULL,
    IMPORTEEXENTA    NUMERIC(18,2) NULL,
    IMPORTERETENCION NUMERIC(18,2) NULL,
    IMPORTEGRABADA   NUMERIC(18,2) NULL,
    IMPORTEIVA       NUMERIC(18,2) NULL,
    COTIZACION1      NUMERIC(18,4) NULL,
    COTIZACION2      NUMERIC(18,4) NULL,
    FECGRA           DATETIME      NULL,
    IMPORTEBASEIMPO  NUMERIC(18,2) NULL,
    CODCENTRO        INT           NULL,
    DESDETICKET      VARCHAR(20)   NULL,
    HASTATICKET      VARCHAR(20)   NULL,
    CODIVA           INT           NULL,
    PORCENTAJEIVA    NUMERIC(5,2)  NULL,
    COHEFICIENTE     NUMERIC(9,4)  NULL,
    ANULADO          INT           NULL,
    COMENTARIOD      VARCHAR(100)  NULL,
    COMENTARIOH      VARCHAR(100)  NULL,
    ACCION           INT           NULL,
    LOCALES          INT           NULL,
    CANTCUOTAS       INT           NULL,
    NROTIMBRADO      CHAR(20)      NULL
);

CREATE TABLE CONVENTASDETALLE (
    CODCONVENTAS       INT           NOT NULL REFERENCES CONVENTAS (CODCONVENTAS) ON DELETE CASCADE,
    CONLINEA           INT           NOT NULL,
    CODPLANCUENTA      INT           NULL,
    IMPORTEEXENTO      NUMERIC(18,2) NULL,
    IMPORTENETOGRAVADO NUMERIC(18,2) NULL,
    TIPOMOVIMIENTO     INT           NULL,
    COMENTARIO         VARCHAR(100)  NULL,
    PRIMARY KEY (CODCONVENTAS, CONLINEA)
);

-- Las 49 columnas que LibroCompra.Insertar escribe, y CODASIENTO.
CREATE TABLE CONCOMPRAS (
    CODCONCOMPRA           INT           NOT NULL PRIMARY KEY,
    NUMCOMPRA              INT           NULL,
    CODUSUARIO             INT           NULL,
    CODEMPRESA             INT           NULL,
    CODCOMPROBANTE         INT           NULL,
    CODSUCURSAL            INT           NULL,
    CODMONEDA              INT           NULL,
    CODPROVEEDOR           INT           NULL,
    CUENTAH                INT           NULL,
    COMENTARIOH            VARCHAR(100)  NULL,
    CUENTAD                INT           NULL,
    COMENTARIOD            VARCHAR(100)  NULL,
    CUENTAI                INT           NULL,
    NUMCOMPROBANTE         CHAR(20)      NULL,
    FECCOMPROBANTE         DATETIME      NULL,
    TIPOIVA                INT           NULL,
    IMPORTEEXENTA          NUMERIC(18,2) NULL,
    IMPORTERETENCION       NUMERIC(18,2) NULL,
    IMPORTEGRABADA         NUMERIC(18,2) NULL,
    IMPORTEIVA             NUMERIC(18,2) NULL,
    COTIZACION1            NUMERIC(18,4) NULL,
    COTIZACION2            NUMERIC(18,4) NULL,
    FECGRA                 DATETIME      NULL,
    IMPORTEBASEIMPO        NUMERIC(18,2) NULL,
    CODCENTRO              INT           NULL,
    CODIVA                 INT           NULL,
    PORCENTAJEIVA          NUMERIC(5,2)  NULL,
    COHEFICIENTE           NUMERIC(9,4)  NULL,
    ACCION                 INT           NULL,
    CODTIPOGASTODET        INT           NULL,
    NROTIMBRADO            CHAR(20)      NULL,
    HECHAUKA               INT           NULL,
    LOCALES                INT           NULL,
    CANTCUOTAS             INT           NULL,
    NUMCOMPROBANTEASOC     CHAR(20)      NULL,
    NROTIMBRADOASOC        CHAR(20)      NULL,
    IMPUTAIVA              INT           NULL,
    IMPUTAIRE              INT           NULL,
    IMPUTAIRP_RSP          INT           NULL,
    NOIMPUTA               INT           NULL,
    IMPORTEGRAVADATIPO     NUMERIC(18,2) NULL,
    IMPORTEEXPORTACIONTIPO NUMERIC(18,2) NULL,
    IMPORTEAJUSTETIPO      NUMERIC(18,2) NULL,
    IMPORTECREDITOTIPO     NUMERIC(18,2) NULL,
    TIPODOCUMENTO          INT           NULL,
    MODALIDADPAGO          INT           NULL,
    TIPOOPERACION          INT           NULL,
    IMPORTERETENCIONRENTA  NUMERIC(18,2) NULL,
    ANULADO                INT           NULL,
    CODASIENTO             INT           NULL
);

CREATE TABLE CONCOMPRASDETALLE (
    CODCONCOMPRA       INT           NOT NULL,
    CONLINEA           INT           NOT NULL,
    CODPLANCUENTA      INT           NULL,
    IMPORTEEXENTO      NUMERIC(18,2) NULL,
    IMPORTENETOGRAVADO NUMERIC(18,2) NULL,
    TIPOMOVIMIENTO     INT           NULL,
    COMENTARIO         VARCHAR(100)  NULL,
    PRIMARY KEY (CODCONCOMPRA, CONLINEA)
);

-- CODMAGICIVA se lee pero nunca se inserta.
CREATE TABLE MAGICIVA (
    CODMAGICIVA     INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CODIVA          INT           NULL,
    IMPORTE         NUMERIC(18,2) NULL,
    IMPUESTO        NUMERIC(18,2) NULL,
    CODCONCOMPRA    INT           NULL,
    CODCONVENTAS    INT           NULL REFERENCES CONVENTAS (CODCONVENTAS) ON DELETE CASCADE,
    CODCOMPRA       INT           NULL,
    CODNCREDITO     INT           NULL
);

CREATE TABLE DETTIPOOPERACION (
    CODIVA          INT           NULL,
    TIPOOPERACION   INT           NULL,
    IMPORTE         NUMERIC(18,2) NULL,
    CODCONCOMPRA    INT           NULL,
    CODCONVENTAS    INT           NULL,
    IMPUESTO        NUMERIC(18,2) NULL
);

/* Filas para arrancar: la empresa 1, su sucursal 1, un usuario, sus monedas, su período y su
   configuración. Las fechas van como 'yyyymmdd', que SQL Server lee igual con cualquier idioma. */

INSERT INTO EMPRESA (CODEMPRESA, NOMFANTASIA) VALUES (1, 'EMPRESA PRINCIPAL');

INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (1, 1, '1', 'CASA CENTRAL');

INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA)
VALUES (1, 1, 'ADMIN', 'admin', 1, 1, GETDATE());

INSERT INTO MONEDA (CODMONEDA, CODUSUARIO, CODEMPRESA, NUMMONEDA, DESMONEDA, FECGRA, PRIORIDAD, SIMBOLO, DECIMALES)
VALUES (1, 1, 1, '1', 'GUARANIES', GETDATE(), 1, 'Gs', 0);
INSERT INTO MONEDA (CODMONEDA, CODUSUARIO, CODEMPRESA, NUMMONEDA, DESMONEDA, FECGRA, PRIORIDAD, SIMBOLO, DECIMALES)
VALUES (2, 1, 1, '2', 'DOLARES', GETDATE(), 0, 'US$', 2);

INSERT INTO CONPARAMETRO (CODEMPRESA, CODSUCURSAL, INICIO, FIN)
VALUES (1, 1, '20200101', '20391231 23:59:59');

INSERT INTO CONFIGURACION (CODEMPRESA, MONEDA1, MONEDA2, CANDECIMALESIMPORTE, CANDECIMALESCANTIDAD,
    PRODUCTO1, PRODUCTO2, PRODUCTO3, FORMATOFECHA, FORMATOCUENTA, CALCIVA, CALCDESC, COSTOPP,
    COLOR1, COLOR2, COLOR3, COLOR4, COLOR5, COLOR6, COLOR7, COLOR8, COLOR9, COLOR10,
    TAMANO1, TAMANO2, TAMANO3, TAMANO4, TAMANO5, TAMANO6,
    CONCOMPRAS, CONVENTAS, CONCAJA, CONCOBROS, CONPAGOS, CONBANCOS, CONDEVO, CONTRANSFER, CONAJUSTE,
    CONTARJE, CONNDEBITO, CONNCREDITO, CONRETENPRO, CONRETENCLI, CUEDIFCAMPAGO, CUEDIFCAMCOBRO)
VALUES (1, 1, 2, 0, 2,
    'PRODUCTO', 'PRODUCTO', 'PRODUCTO', 'dd/MM/yyyy', '##&##&##&##&###', 1, 0, 1,
    '0,0,0', '0,0,128', '128,0,0', '0,100,0', '0,0,0', '0,0,0', '0,0,0', '0,0,0', '0,0,0', '0,0,0',
    '8', '8', '9', '10', '8', '8',
    1, 1, 1, 1, 1, 1, 1, 1, 1,
    1, 1, 1, 1, 1, 0, 0);
