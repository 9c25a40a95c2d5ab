-- One company, one employee and one payroll (IDNomina 1) with a perception and a deduction, for NominaTests.
INSERT INTO tSistema (RazonSocial, NombreComercial, Calle, NoExt, Colonia, CP, IDPoblacion, IDMunicipio, IDEstado, IDPais, eIDPoblacion, eIDEstado, RutaFE)
VALUES ('ESCUELA KEMPER URGATE', 'Kemper', 'Av. Juarez', '10', 'Centro', '42501', 1, 1, 1, 1, 2, 1, 'RUTA_FE');
INSERT INTO tPais (IDPais, Descripcion) VALUES (1, 'Mexico');
INSERT INTO tEstado (IDEstado, Descripcion) VALUES (1, 'CDMX');
INSERT INTO tMunicipio (IDMunicipio, Descripcion) VALUES (1, 'Cuauhtemoc');
INSERT INTO tPoblacion (IDPoblacion, Descripcion) VALUES (1, 'Ciudad de Mexico');
INSERT INTO tPoblacion (IDPoblacion, Descripcion) VALUES (2, 'Tlalpan');
INSERT INTO tRegimen (IDRegimen, Clave) VALUES (1, '2');
INSERT INTO tRiesgo (IDRiesgo, Clave) VALUES (1, '1');
INSERT INTO tDepto (IDDepto, Descripcion) VALUES (1, 'Administracion');
INSERT INTO tFormaPago (IDFPago, Descripcion) VALUES (1, 'Transferencia');
INSERT INTO tEmpleado (Codigo, Fecha, Nombre, RFC, CURP, Seguro, Calle, CP, PagoNota, IDRegimen, IDRiesgo, IDDepto, IDPais, IDEstado, IDPoblacion, IDMunicipio, IDFormaPago)
VALUES ('E01', '2020-01-15', 'Juan Perez', 'XEXX010101000', 'XEXX010101HDFXXX01', '12345678901', 'Reforma 1', '06600', '002', 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO tNomina (IDEmpleado, Fecha, FInicio, FFin, SubTotal, DescImp, Total) VALUES (1, '2026-11-30', '2026-11-16', '2026-11-30', 10000, 2400, 7600);
INSERT INTO tTipoPercDeduc (IDTipoPercDeduc, Clave, Descripcion, EsPercepcion) VALUES (1, '001', 'Sueldo', 1);
INSERT INTO tTipoPercDeduc (IDTipoPercDeduc, Clave, Descripcion, EsPercepcion) VALUES (2, '001', 'IMSS', 0);
INSERT INTO tNominaDet (IDNomina, IDPercDeduc, Cantidad, ImporteU, ImporteTotal) VALUES (1, 1, 15, 666.666667, 10000);
INSERT INTO tNominaDet (IDNomina, IDPercDeduc, Cantidad, ImporteU, ImporteTotal) VALUES (1, 2, 1, 2400, 2400);
