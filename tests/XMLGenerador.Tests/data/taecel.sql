-- Taecel: the account's key and NIP (as TaecelTests start the stand-in), one store, the Telcel carrier with
-- its $20 airtime, and sale 1 selling that airtime for 5512345678 beside an ordinary product.
INSERT INTO tbaSistema (RFC, Empresa, TaecelKEY, TaecelNIP) VALUES ('EKU9003173C9', N'Empresa de Prueba SA de CV', 'KEYPRUEBA', '1234');
INSERT INTO TbaAlmacen (Codigo, Descripcion) VALUES ('A1', 'Matriz');
INSERT INTO taecel_Bolsas (IDBolsa, Descripcion, Saldo) VALUES (1, 'Tiempo Aire', 0);
INSERT INTO taecel_Carriers (IDCarrier, Descripcion, IDTipoCarrier, IDCategoria, IDBolsa, CargoTrans, IDTipoCargo, ComisionCliente) VALUES (1, 'Telcel', 1, 1, 1, 0, 0, 0);
INSERT INTO TbaProducto (Codigo, Codigo2, Descripcion, Precio1, IVA, IDCarrier, IDBolsa, IDCategoria) VALUES ('TEL020', 'TEL020', 'Telcel: Recarga $20', 20, 0.16, 1, 1, 1);
INSERT INTO TbaProducto (Codigo, Descripcion, Precio1, IVA) VALUES ('P1', 'Producto uno', 100, 0.16);
INSERT INTO TbaVenta (Serie, NoDoc, TipoDoc) VALUES ('A', 1, 'F');
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, ImporteNeto) VALUES (1, 1, '5512345678', 1, 20);
INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, ImporteNeto) VALUES (1, 2, NULL, 1, 116);
