-- One supplier and one purchase (IDCompra 1) with ISR and IVA withheld, for ComprasTests.
INSERT INTO TbaProveedor (Nombre, RFC, CURP) VALUES ('Proveedor  Uno', 'XAXX010101000', NULL);
INSERT INTO TbaCompra (IDProveedor, Fecha, SubTotal, RetencionISRImp, RetencionIVAImp) VALUES (1, '2026-11-20 09:30:00', 10000, 1000, 1066.67);
