-- One issuer, one customer and one invoice with two lines and a payment, for BaseDatosTests.
INSERT INTO tbaSistema (RFC, Empresa, NombreComercial, RegimenFiscal, Calle, NoExt, CP, Municipio, Estado, Pais, IVAxDefecto, RutaFE, PACTimbrar)
VALUES ('EKU9003173C9', N'Empresa de Prueba SA de CV', 'Prueba', '601', 'Av. Juarez', '10', '06000', 'Cuauhtemoc', 'CDMX', 'Mexico', 0.16, 'RUTA_FE', 4);
INSERT INTO TbaPais (IDPais, Descripcion) VALUES (1, 'Mexico');
INSERT INTO TbaCliente (Codigo, Nombre, RFC, Calle, CP, IDPais, EMail) VALUES ('C1', 'Cliente Uno', 'XAXX010101000', 'Reforma 1', '06600', 1, 'cliente@example.com');
INSERT INTO TbaUMed (IDUMed, Descripcion) VALUES (1, 'PZA');
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA) VALUES ('P1', 'Producto uno', 1, 100, 0.16);
INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA) VALUES ('P2', 'Producto dos', 1, 50.5, 0.16);
INSERT INTO TbaVenta (IDCliente, Serie, NoDoc, TipoDoc, Fecha, ImpresionHora, CondPago, FormaPago, SubTotal, DescImporte, Total, TIVA, Cancelado, Afecto)
VALUES (1, 'A', 15, 'F', '2024-03-05 00:00:00', '1900-01-01 10:20:30', 'C', 'Efectivo', 201, 0, 233.16, 32.16, 0, -1);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 1, NULL, 1, 100, 0, 100, 16);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, 2, 'con nota', 2, 50.5, 0, 101, 16.16);
INSERT INTO TbaMoneda (IDMoneda, Descripcion, ImporteCobrar) VALUES (1, 'Pesos', 1);
INSERT INTO TbaFormaPago (IDFormaPago, Codigo, Descripcion, IDMoneda) VALUES (1, '01', 'Efectivo', 1);
INSERT INTO TbaVentaFPago (IDVenta, IDFormaPago, Importe, Cambio, Notas) VALUES (1, 1, 300, 66.84, 'caja 1');
