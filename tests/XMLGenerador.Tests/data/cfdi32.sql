-- CFDI 3.2 (CFDi32Tests): the issuer of cfdi40.sql (CSD data/csd.cer + data/csd.key, password 12345678a)
-- and one cash sale A-15 with its print time, which the 3.2 jobs, the 4.0 job and Verificar share.
-- The tests set Certificado, CertificadoLlavePrivada and RutaFE.
INSERT INTO tbaSistema (RFC, Empresa, NombreComercial, RegimenFiscal, Calle, NoExt, Colonia, CP, Municipio, Estado, Pais, IVAxDefecto,
  eCalle, eNoExt, eCP, eMunicipio, eEstado, ePais, CertificadoSerie, CertificadoPassword, RutaFE, PACUsuario, PACPass, PACTimbrar)
VALUES ('EKU9003173C9', 'ESCUELA KEMPER URGATE', 'Kemper', '601', 'Av. Juarez', '10', 'Centro', '42501', 'Cuauhtemoc', 'CDMX', 'Mexico', 0.16,
  'Av. Juarez', '10', '42501', 'Cuauhtemoc', 'CDMX', 'Mexico', '30001000000500003416', '12345678a', 'RUTA_FE', 'pruebas', 'pruebas', 1);
INSERT INTO TbaPais (IDPais, Descripcion) VALUES (1, 'Mexico');
INSERT INTO TbaCliente (Codigo, Nombre, RFC, Calle, NoExt, Colonia, Poblacion, Municipio, Estado, CP, IDPais, EMail, RegimenFiscal, UsoCFDI)
VALUES ('C1', 'UNIVERSIDAD ROBOTICA ESPAÑOLA', 'URE180429TM6', 'Reforma', '1', 'Juarez', 'Mexico', 'Cuauhtemoc', 'CDMX', '86991', 1, 'cliente@example.com', '601', 'G03');
INSERT INTO TbaUMed (IDUMed, Descripcion, ClaveSAT) VALUES (1, 'PZA', 'H87');
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA, CodigoSAT) VALUES ('P1', 'Tornillo', 1, 100, 0.16, '31161500');
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA, CodigoSAT) VALUES ('P2', 'Tuerca', 1, 50.5, 0.16, '31161700');
INSERT INTO TbaMoneda (IDMoneda, Descripcion, ImporteCobrar) VALUES (1, 'Pesos', 1);
INSERT INTO TbaFormaPago (IDFormaPago, Codigo, Descripcion, IDMoneda) VALUES (1, '01', 'Efectivo', 1);
INSERT INTO TbaVenta (IDCliente, Serie, NoDoc, TipoDoc, Fecha, ImpresionHora, CondPago, FormaPago, SubTotal, DescImporte, Total, TIVA, ImporteConIVA, ImporteSinIVA, Observaciones, Cancelado, Afecto)
VALUES (1, 'A', 15, 'F', '2024-03-05 10:20:30', '1900-01-01 10:20:30', 'C', 'Efectivo', 201, 0, 233.16, 32.16, 201, 0, '', 0, -1);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 1, '', 1, 100, 0, 100, 16);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 2, 'con nota', 2, 50.5, 0, 101, 16.16);
INSERT INTO TbaVentaFPago (IDVenta, IDFormaPago, Importe, Cambio, Notas) VALUES (1, 1, 300, 66.84, NULL);
