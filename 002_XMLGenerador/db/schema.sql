-- Point-of-sale database that XMLGen reads and writes: the tables and columns its queries name
-- (Module1, q, CFDi32*, CFD22, INomina, RecargaSaldo), in their plainest form.
-- Loaded by the SQL Server stand-in (stubs/SqlServer) at start.

CREATE TABLE tbaSistema (
  IDSistema INT IDENTITY(1,1) PRIMARY KEY,
  RFC NVARCHAR(13), Empresa NVARCHAR(200), NombreComercial NVARCHAR(200), RegimenFiscal NVARCHAR(100),
  Calle NVARCHAR(100), NoExt NVARCHAR(20), NoInt NVARCHAR(20), Referencia NVARCHAR(100), Colonia NVARCHAR(100),
  CP NVARCHAR(10), Municipio NVARCHAR(100), Poblacion NVARCHAR(100), Estado NVARCHAR(100), Pais NVARCHAR(100),
  eCalle NVARCHAR(100), eNoExt NVARCHAR(20), eNoInt NVARCHAR(20), eReferencia NVARCHAR(100), eColonia NVARCHAR(100),
  eCP NVARCHAR(10), eMunicipio NVARCHAR(100), ePoblacion NVARCHAR(100), eEstado NVARCHAR(100), ePais NVARCHAR(100),
  IVAxDefecto DECIMAL(18,6),
  Imp2Nombre NVARCHAR(50), Imp3Nombre NVARCHAR(50), Imp4Nombre NVARCHAR(50), Imp5Nombre NVARCHAR(50), Imp6Nombre NVARCHAR(50),
  Imp7Nombre NVARCHAR(50), Imp8Nombre NVARCHAR(50), Imp9Nombre NVARCHAR(50), Imp10Nombre NVARCHAR(50),
  Impuesto6Nombre NVARCHAR(50), Impuesto7Nombre NVARCHAR(50), Impuesto8Nombre NVARCHAR(50), Impuesto9Nombre NVARCHAR(50), Impuesto10Nombre NVARCHAR(50),
  Imp2Porc DECIMAL(18,6), Imp3Porc DECIMAL(18,6), Imp4Porc DECIMAL(18,6), Imp5Porc DECIMAL(18,6), Imp6Porc DECIMAL(18,6),
  Imp7Porc DECIMAL(18,6), Imp8Porc DECIMAL(18,6), Imp9Porc DECIMAL(18,6), Imp10Porc DECIMAL(18,6),
  Certificado NVARCHAR(260), CertificadoLlavePrivada NVARCHAR(260), CertificadoPassword NVARCHAR(100),
  CertificadoSerie NVARCHAR(40), CertificadoNombre NVARCHAR(200),
  CertificadoVigenciaInicio DATETIME, CertificadoVigenciaFin DATETIME,
  RutaFE NVARCHAR(260), CodigoUsuario NVARCHAR(50), Sucursal NVARCHAR(100), Retardo INT, FormatoFactura INT,
  PACUsuario NVARCHAR(100), PACPass NVARCHAR(100), PACTimbrar INT,
  TaecelNIP NVARCHAR(100), TaecelKEY NVARCHAR(100)
);

CREATE TABLE tbaSis (
  IDSis INT PRIMARY KEY,
  ServidorSMTP NVARCHAR(100), ServidorSMTPPuerto INT, ServidorSMTPCuenta NVARCHAR(100),
  ServidorSMTPPassword NVARCHAR(100), ServidorSMTPSSL SMALLINT
);

CREATE TABLE TbaPais (IDPais INT PRIMARY KEY, Descripcion NVARCHAR(100));

CREATE TABLE TbaCliente (
  IDCliente INT IDENTITY(1,1) PRIMARY KEY,
  Codigo NVARCHAR(20), Nombre NVARCHAR(200), RFC NVARCHAR(13),
  Calle NVARCHAR(100), NoExt NVARCHAR(20), NoInt NVARCHAR(20), Referencia NVARCHAR(100), Colonia NVARCHAR(100),
  Poblacion NVARCHAR(100), Municipio NVARCHAR(100), Estado NVARCHAR(100), CP NVARCHAR(10), IDPais INT,
  EMail NVARCHAR(200), eMail2 NVARCHAR(MAX), RegimenFiscal NVARCHAR(10), UsoCFDI NVARCHAR(5)
);

CREATE TABLE TbaVenta (
  IDVenta INT IDENTITY(1,1) PRIMARY KEY,
  IDCliente INT, Serie NVARCHAR(10), NoDoc NVARCHAR(20), TipoDoc NVARCHAR(3), Fecha DATETIME, ImpresionHora DATETIME,
  CondPago NVARCHAR(1), FormaPago NVARCHAR(100), SubTotal DECIMAL(18,6), DescImporte DECIMAL(18,6), Total DECIMAL(18,6),
  TIVA DECIMAL(18,6), TImpuesto2 DECIMAL(18,6), TImpuesto3 DECIMAL(18,6), TImpuesto4 DECIMAL(18,6), TImpuesto5 DECIMAL(18,6),
  TImpuesto6 DECIMAL(18,6), TImpuesto7 DECIMAL(18,6), TImpuesto8 DECIMAL(18,6), TImpuesto9 DECIMAL(18,6), TImpuesto10 DECIMAL(18,6),
  RetencionIVAPorc DECIMAL(18,6), RetencionIVAImp DECIMAL(18,6), RetencionISRPorc DECIMAL(18,6), RetencionISRImp DECIMAL(18,6),
  RetencionOtrasImp DECIMAL(18,6), ImporteConIVA DECIMAL(18,6), ImporteSinIVA DECIMAL(18,6),
  IDVenta2 INT, PagoParcialidades NVARCHAR(100), Observaciones NVARCHAR(MAX), Cancelado SMALLINT, Afecto SMALLINT,
  EnviarRFC NVARCHAR(13), EnviarNombre NVARCHAR(200), EnviarContacto NVARCHAR(200), EnviarDom NVARCHAR(200),
  EnviarPob NVARCHAR(100), EnviarNotas NVARCHAR(MAX), EnviarTel NVARCHAR(50), EnviarCol NVARCHAR(100)
);

CREATE TABLE TbaVentaFE (
  IDVentaFE INT IDENTITY(1,1) PRIMARY KEY,
  IDVenta INT, Version NVARCHAR(5), Serie NVARCHAR(10), Folio NVARCHAR(20), CertificadoSerie NVARCHAR(40),
  NoAprobacion NVARCHAR(20), AnoAprobacion NVARCHAR(4),
  CadenaOriginal NVARCHAR(MAX), SelloDigital NVARCHAR(MAX), UUID NVARCHAR(40), selloCFD NVARCHAR(MAX),
  noCertificadoSAT NVARCHAR(40), selloSAT NVARCHAR(MAX), FechaTimbrado DATETIME, RfcProvCertif NVARCHAR(13),
  Cancelado SMALLINT, FechaCancelacion DATETIME, IDCobranza INT
);

CREATE TABLE TbaUMed (IDUMed INT PRIMARY KEY, Descripcion NVARCHAR(50), ClaveSAT NVARCHAR(5));

CREATE TABLE TbaProducto (
  IDProducto INT IDENTITY(1,1) PRIMARY KEY,
  Codigo NVARCHAR(50), Codigo2 NVARCHAR(50), Descripcion NVARCHAR(200), DescTicket NVARCHAR(100), IDUMed INT,
  Precio1 DECIMAL(18,6), IVA DECIMAL(18,6), Impuesto2 DECIMAL(18,6), Impuesto3 DECIMAL(18,6), Impuesto4 DECIMAL(18,6),
  Impuesto5 DECIMAL(18,6), Impuesto6 DECIMAL(18,6), Impuesto7 DECIMAL(18,6), Impuesto8 DECIMAL(18,6), Impuesto9 DECIMAL(18,6),
  Impuesto10 DECIMAL(18,6), Activo SMALLINT, Servicio SMALLINT, CodigoSAT NVARCHAR(20),
  IDCarrier INT, IDBolsa INT, IDCategoria INT, FechaAlta DATETIME, Peso DECIMAL(18,6),
  RFCTercero NVARCHAR(13), NombreTercero NVARCHAR(200)
);

CREATE TABLE TbaVentaDet (
  IDVentaDet INT IDENTITY(1,1) PRIMARY KEY,
  IDVenta INT, IDProducto INT, Descripcion2 NVARCHAR(MAX), Cantidad DECIMAL(18,6), PrecioU DECIMAL(18,6),
  DescImp DECIMAL(18,6), Importe DECIMAL(18,6), IVAImporte DECIMAL(18,6), ImporteNeto DECIMAL(18,6), Contrato NVARCHAR(100)
);

CREATE TABLE TbaImpuesto (
  IDImpuesto INT PRIMARY KEY, Descripcion NVARCHAR(50), SumaSN SMALLINT, Posicion INT, DatoMostrar NVARCHAR(1)
);

CREATE TABLE TbaVentaImp (
  IDVentaImp INT IDENTITY(1,1) PRIMARY KEY,
  IDVenta INT, IDImpuesto INT, Descripcion NVARCHAR(50),
  ImporteFederal DECIMAL(18,6), ImporteEstatal DECIMAL(18,6), ImporteTotal DECIMAL(18,6),
  AcumuladoFederal DECIMAL(18,6), AcumuladoEstatal DECIMAL(18,6), AcumuladoTotal DECIMAL(18,6),
  ImporteFederalMostrar DECIMAL(18,6), ImporteEstatalMostrar DECIMAL(18,6), ImporteTotalMostrar DECIMAL(18,6)
);

CREATE TABLE TbaMoneda (IDMoneda INT PRIMARY KEY, Descripcion NVARCHAR(50), ImporteCobrar DECIMAL(18,6));

CREATE TABLE TbaFormaPago (IDFormaPago INT PRIMARY KEY, Codigo NVARCHAR(5), Descripcion NVARCHAR(100), IDMoneda INT);

CREATE TABLE TbaVentaFPago (
  IDVentaFPago INT IDENTITY(1,1) PRIMARY KEY,
  IDVenta INT, IDFormaPago INT, Importe DECIMAL(18,6), Cambio DECIMAL(18,6), Notas NVARCHAR(200)
);

CREATE TABLE TbaCobranza (
  IDCobranza INT IDENTITY(1,1) PRIMARY KEY,
  Folio INT, IDVenta INT, FechaCobro DATETIME, Importe DECIMAL(18,6), IDFormaPago INT
);

CREATE TABLE TbaAlmacen (IDAlmacen INT IDENTITY(1,1) PRIMARY KEY, Codigo NVARCHAR(20), Descripcion NVARCHAR(100), Observaciones NVARCHAR(MAX));

CREATE TABLE TbaExistencia (
  IDExistencia INT IDENTITY(1,1) PRIMARY KEY, IDAlmacen INT, IDProducto INT, Existencia DECIMAL(18,6)
);

-- Taecel (airtime) catalogue
CREATE TABLE taecel_Bolsas (IDBolsa INT PRIMARY KEY, Descripcion NVARCHAR(100), Saldo DECIMAL(18,6));
CREATE TABLE taecel_categorias (IDCategoria INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE taecel_TipoComision (IDTipoComision INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE taecel_TipoCarriers (IDTipoCarrier INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE taecel_Carriers (
  IDCarrier INT PRIMARY KEY, Descripcion NVARCHAR(100), Promos NVARCHAR(MAX), IDTipoCarrier INT, IDCategoria INT, IDBolsa INT,
  CargoTrans DECIMAL(18,6), IDTipoCargo INT, AbonoTrans DECIMAL(18,6), IDTipoAbono INT, ComisionCliente DECIMAL(18,6), Status INT
);

-- Payroll
CREATE TABLE tSistema (
  IDSistema INT IDENTITY(1,1) PRIMARY KEY,
  RazonSocial NVARCHAR(200), NombreComercial NVARCHAR(200), Calle NVARCHAR(100), NoExt NVARCHAR(20), NoInt NVARCHAR(20),
  Colonia NVARCHAR(100), CP NVARCHAR(10), IDPoblacion INT, IDMunicipio INT, IDEstado INT, IDPais INT,
  eCalle NVARCHAR(100), eNoExt NVARCHAR(20), eNoInt NVARCHAR(20), eColonia NVARCHAR(100), eCP NVARCHAR(10),
  eIDPoblacion INT, eIDEstado INT, eIDMunicipio INT, eIDPais INT, varios NVARCHAR(MAX), RutaFE NVARCHAR(260)
);
CREATE TABLE tPais (IDPais INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tEstado (IDEstado INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tMunicipio (IDMunicipio INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tPoblacion (IDPoblacion INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tRegimen (IDRegimen INT PRIMARY KEY, Clave NVARCHAR(10));
CREATE TABLE tRiesgo (IDRiesgo INT PRIMARY KEY, Clave NVARCHAR(10));
CREATE TABLE tDepto (IDDepto INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tFormaPago (IDFPago INT PRIMARY KEY, Descripcion NVARCHAR(100));
CREATE TABLE tEmpleado (
  IDEmpleado INT IDENTITY(1,1) PRIMARY KEY,
  Codigo NVARCHAR(20), Fecha DATETIME, Nombre NVARCHAR(200), RFC NVARCHAR(13), CURP NVARCHAR(18), Seguro NVARCHAR(20),
  Calle NVARCHAR(100), NoInt NVARCHAR(20), NoExt NVARCHAR(20), Referencia NVARCHAR(100), Colonia NVARCHAR(100),
  CP NVARCHAR(10), Estado NVARCHAR(100), Telefono NVARCHAR(50), EMail NVARCHAR(200), PagoNota NVARCHAR(100),
  Observaciones NVARCHAR(MAX), IDRegimen INT, IDRiesgo INT, IDDepto INT, IDPais INT, IDEstado INT,
  IDPoblacion INT, IDMunicipio INT, IDFormaPago INT
);
CREATE TABLE tNomina (
  IDNomina INT IDENTITY(1,1) PRIMARY KEY,
  IDEmpleado INT, Fecha DATETIME, FInicio DATETIME, FFin DATETIME,
  SubTotal DECIMAL(18,6), DescImp DECIMAL(18,6), Total DECIMAL(18,6)
);
CREATE TABLE tTipoPercDeduc (
  IDTipoPercDeduc INT PRIMARY KEY, Clave NVARCHAR(10), Descripcion NVARCHAR(100), EsPercepcion SMALLINT, Comentario NVARCHAR(200)
);
CREATE TABLE tNominaDet (
  IDNominaDet INT IDENTITY(1,1) PRIMARY KEY,
  IDNomina INT, IDPercDeduc INT, Cantidad DECIMAL(18,6), ImporteU DECIMAL(18,6), ImporteTotal DECIMAL(18,6),
  IVAPorc DECIMAL(18,6), IVAImp DECIMAL(18,6)
);

-- Purchases (Compras: the withholding CFDI of a purchase)
CREATE TABLE TbaProveedor (IDProveedor INT IDENTITY(1,1) PRIMARY KEY, Nombre NVARCHAR(200), RFC NVARCHAR(13), CURP NVARCHAR(18));
CREATE TABLE TbaCompra (
  IDCompra INT IDENTITY(1,1) PRIMARY KEY,
  IDProveedor INT, Fecha DATETIME, SubTotal DECIMAL(18,6), RetencionISRImp DECIMAL(18,6), RetencionIVAImp DECIMAL(18,6)
);
