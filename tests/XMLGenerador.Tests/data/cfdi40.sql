-- CFDI 4.0 (CFDi40Tests): an issuer whose CSD is data/csd.cer + data/csd.key (password 12345678a),
-- a customer, a cash invoice (1), a credit invoice (2) and a payment of part of invoice 2 (1).
-- The tests set Certificado, CertificadoLlavePrivada, RutaFE and PACTimbrar.
INSERT INTO tbaSistema (RFC, Empresa, NombreComercial, RegimenFiscal, Calle, NoExt, Colonia, CP, Municipio, Estado, Pais, IVAxDefecto,
  CertificadoPassword, RutaFE, PACUsuario, PACPass, PACTimbrar)
VALUES ('EKU9003173C9', 'ESCUELA KEMPER URGATE', 'Kemper', '601', 'Av. Juarez', '10', 'Centro', '42501', 'Cuauhtemoc', 'CDMX', 'Mexico', 0.16,
  '12345678a', 'RUTA_FE', 'pruebas', 'pruebas', 1);
INSERT INTO TbaPais (IDPais, Descripcion) VALUES (1, 'Mexico');
INSERT INTO TbaCliente (Codigo, Nombre, RFC, Calle, NoExt, Colonia, Municipio, Estado, CP, IDPais, EMail, RegimenFiscal, UsoCFDI)
VALUES ('C1', 'UNIVERSIDAD ROBOTICA ESPAÑOLA', 'URE180429TM6', 'Reforma', '1', 'Juarez', 'Cuauhtemoc', 'CDMX', '86991', 1, 'cliente@example.com', '601', 'G03');
INSERT INTO TbaUMed (IDUMed, Descripcion, ClaveSAT) VALUES (1, 'PZA', 'H87');
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA, CodigoSAT, Peso) VALUES ('P1', 'Tornillo', 1, 100, 0.16, '31161500', 0.5);
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA, CodigoSAT, Peso) VALUES ('P2', 'Tuerca', 1, 50.5, 0.16, '31161700', 0.25);
INSERT INTO TbaMoneda (IDMoneda, Descripcion, ImporteCobrar) VALUES (1, 'Pesos', 1);
INSERT INTO TbaFormaPago (IDFormaPago, Codigo, Descripcion, IDMoneda) VALUES (1, '01', 'Efectivo', 1);
INSERT INTO TbaFormaPago (IDFormaPago, Codigo, Descripcion, IDMoneda) VALUES (3, '03', 'Transferencia', 1);
INSERT INTO TbaVenta (IDCliente, Serie, NoDoc, TipoDoc, Fecha, CondPago, SubTotal, DescImporte, Total, TIVA, Observaciones, Cancelado, Afecto)
VALUES (1, 'A', 15, 'F', '2024-03-05 10:20:30', 'C', 201, 0, 233.16, 32.16, '', 0, -1);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 1, '', 1, 100, 0, 100, 16);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 2, 'con nota', 2, 50.5, 0, 101, 16.16);
INSERT INTO TbaVentaFPago (IDVenta, IDFormaPago, Importe, Cambio, Notas) VALUES (1, 1, 300, 66.84, NULL);
INSERT INTO TbaVenta (IDCliente, Serie, NoDoc, TipoDoc, Fecha, CondPago, SubTotal, DescImporte, Total, TIVA, Observaciones, Cancelado, Afecto)
VALUES (1, 'B', 20, 'F', '2024-04-02 09:00:00', 'P', 1000, 0, 1160, 160, 'A credito', 0, -1);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (2, 1, '', 10, 100, 0, 1000, 160);
INSERT INTO TbaCobranza (Folio, IDVenta, FechaCobro, Importe, IDFormaPago) VALUES (1, 2, '2024-05-10 12:00:00', 580, 3);
