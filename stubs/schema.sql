-- Stand-in for the host's SQL Server database: the tables that the handlers read and write,
-- the host's books (Books: a book's header and detail tables; a document is the rows whose
-- NumDoc is its number) and the stored procedures (sys_procedures: SQLite bodies with the
-- call's arguments as @p1..@pn). No rows of data: tests and the example insert their own.
-- Amounts are DOUBLE: Mono's provider reads a column declared REAL in single precision.

CREATE TABLE sys_procedures (name TEXT PRIMARY KEY, body TEXT NOT NULL);
CREATE TABLE Books (BookCode TEXT PRIMARY KEY, HeaderTableName TEXT, DetailTableName TEXT);
CREATE TABLE AccountingSystem (Id INTEGER PRIMARY KEY, BookRelacionCuentaDepto INTEGER);

-- Parameter records (xBook.RfcYParametros)
CREATE TABLE [Book.tBookConfig] (IdConfig INTEGER PRIMARY KEY, Active INTEGER, InformationSource TEXT);
CREATE TABLE [Book.tBookVariableParameter] (idBookVariableParameter INTEGER PRIMARY KEY, IdConfig INTEGER, BSO_TYPEPARAMETER TEXT,
    BSO_IDTBVARIABLEUI TEXT, BSO_VALUESTARTDATE TEXT, BSO_VALUEENDDATE TEXT, BSO_VALUEENDTIME TEXT,
    BSO_VALUE01 TEXT, BSO_VALUE02 TEXT, BSO_VALUE03 TEXT, BSO_VALUE04 TEXT, Active INTEGER);

-- Materials and prices (xBook.Materiales)
CREATE TABLE SBOCONFIG (IDCONFIG INTEGER PRIMARY KEY, IDPreco INTEGER);
CREATE TABLE CADMAT_PRECOS (IDPreco INTEGER, IDMaterial TEXT, IDGrupo TEXT, IDSubGrupo TEXT, Descricao TEXT, UND TEXT,
    DescUnid TEXT, aliquota_ISSQN DOUBLE, Quant DOUBLE, Unitario DOUBLE);

-- Balances view that the report catalogue's SQL reads (xBook.CatalogoFunciones)
CREATE TABLE ST_Vw_Saldos_ (NO_CLASIFICADO INTEGER, CO_CLASE TEXT, NO_CONSECUTIVO TEXT, CO_EJE TEXT, CO_ProGasto TEXT, CO_PARTIDA TEXT,
    CO_AUXILIAR_1 TEXT, ND_CuentaContable TEXT, CO_BienInmueble TEXT, CO_Acreedor TEXT, Icpp_Pais TEXT, CO_SALDO TEXT,
    ND_AvanceIngresos DOUBLE, CO_RUBRO TEXT, ND_SUBCUENTA TEXT, ND_CargosOriginales DOUBLE, ND_AbonosOriginales DOUBLE);

-- Product keys (xBook.Hojas)
CREATE TABLE CPCopa (vwProductKey TEXT, ConceptClaveSAT TEXT);

-- Companies, customers, orders and estimates (xBook.Prefacturas)
CREATE TABLE SACEmpresa (ClaveEstado TEXT);
CREATE TABLE EMPR (PlaceMasterID INTEGER, ClasifEmpr INTEGER, AsentCxCxObten TEXT, AsentCxCxPagar TEXT, DatosAdicionales TEXT);
CREATE TABLE CLIE (IdClie INTEGER PRIMARY KEY, Pais TEXT, Estado TEXT);
CREATE TABLE ProyectOrden (IdOrden INTEGER, Tipo TEXT, ProyectID TEXT, Descripcion TEXT, ClaveProyecto TEXT);
CREATE TABLE DocConsec (Procedimiento TEXT, Tipo TEXT, Consecutivo TEXT);
CREATE TABLE PRD_EstimacionCC (NumDoc INTEGER, TipoSub INTEGER);
CREATE TABLE PRD_EstimacionC (NumDoc INTEGER, NumEst INTEGER, tiposub INTEGER);
CREATE TABLE PRD_EstimacionD (NumDoc INTEGER, A1 TEXT, A3 INTEGER, ProyectNum TEXT);
CREATE TABLE INVConcepto (ConceptoID INTEGER PRIMARY KEY, PrecioBase DOUBLE);

-- Titles (xBook.Titulos)
CREATE TABLE ct_logic (ct_logic TEXT, ct_short_name TEXT, ct_base TEXT, total_amount DOUBLE, base_amount DOUBLE, short_amount DOUBLE);
CREATE TABLE job_hours (ct_logic TEXT, id_imputate TEXT, entry_exit_number TEXT, total_amount DOUBLE);

-- Extra-charge book (xBook.Encargos)
CREATE TABLE ENCARGOS_ENC (NumDoc INTEGER, Valor TEXT, RegistroServico TEXT, TaxaPassagem TEXT);
CREATE TABLE ITENS_ENC (NumDoc INTEGER, CodigoItem TEXT);
CREATE TABLE DOCUMENTOS_ENC (NumDoc INTEGER, ItemExtra TEXT, CodigoAux TEXT, Valor2 DOUBLE);
CREATE TABLE DocumentTypeGrid (CodigoBook TEXT, CodigoProc TEXT, CodigoItemExc TEXT);
CREATE TABLE ItemExtraValor (CodigoItemExc TEXT, Quantidade INTEGER, Documento TEXT, Codigo TEXT, Valor2 DOUBLE);
CREATE TABLE ItemExtraGrupo (SBId TEXT, ItemExtra TEXT, QtdDocumentos INTEGER, Variacao DOUBLE, ModoChamada DOUBLE);

-- Service-entry sheets (xBook.HojaEntradaServicio): the eBook configuration and the eJBOOK book's header
CREATE TABLE eBookCfg (eBookCfgCodUsrLogin TEXT);
CREATE TABLE eJBOOK_ENC (NumDoc INTEGER, Cod_Usr_Act TEXT, Cod_Usr_Proc TEXT);

-- Purchase control book (xBook.Compras)
CREATE TABLE BoCtrl_ENC (NumDoc INTEGER, nproveedor_id TEXT, ningred_1 TEXT, ningred_2 TEXT, ningred_3 TEXT, ningred_4 TEXT, ningred_5 TEXT);

INSERT INTO Books VALUES ('ESTCC', 'PRD_EstimacionCC', NULL);
INSERT INTO Books VALUES ('ESTC', 'PRD_EstimacionC', 'PRD_EstimacionD');
INSERT INTO Books VALUES ('CONC', 'INVConcepto', NULL);
INSERT INTO Books VALUES ('ENCARGOS', 'ENCARGOS_ENC', NULL);
INSERT INTO Books VALUES ('ITENS', 'ITENS_ENC', NULL);
INSERT INTO Books VALUES ('DOCUMENTOS', 'DOCUMENTOS_ENC', NULL);
INSERT INTO Books VALUES ('BoCtrl', 'BoCtrl_ENC', NULL);
INSERT INTO Books VALUES ('eJBOOK', 'eJBOOK_ENC', NULL);

INSERT INTO sys_procedures VALUES ('spcCliD', 'SELECT Pais, COALESCE(Estado, @p3) AS Estado FROM CLIE WHERE IdClie = @p4');
INSERT INTO sys_procedures VALUES ('spPRDSI', 'SELECT ProyectID, Descripcion AS DescripcionCto, ClaveProyecto FROM ProyectOrden WHERE Tipo = ''PORD'' AND IdOrden = @p1');
INSERT INTO sys_procedures VALUES ('spPOCI', 'SELECT ProyectID, Descripcion AS ProyectTaskDesc, ClaveProyecto AS Proyecto FROM ProyectOrden WHERE Tipo = ''POCI'' AND IdOrden = @p1');
INSERT INTO sys_procedures VALUES ('spPOCIF', 'SELECT ProyectID, Descripcion AS ProyectTaskDesc, ClaveProyecto AS Proyecto FROM ProyectOrden WHERE Tipo = ''POCIF'' AND IdOrden = @p1');
INSERT INTO sys_procedures VALUES ('spPNTarea', 'SELECT ProyectID, Descripcion AS ProyectTaskDesc, ClaveProyecto AS Proyecto FROM ProyectOrden WHERE Tipo = ''POCIT'' AND IdOrden = @p1');
INSERT INTO sys_procedures VALUES ('spEstimaConsec', 'SELECT Consecutivo AS NumDoc FROM DocConsec WHERE Procedimiento = ''spEstimaConsec'' AND Tipo = @p2');
INSERT INTO sys_procedures VALUES ('spEstimaInfo', 'SELECT COUNT(*) AS Estimaciones FROM PRD_EstimacionC');
INSERT INTO sys_procedures VALUES ('SPDocConsecDet', 'UPDATE DocConsec SET Consecutivo = @p2 WHERE Procedimiento = @p1');
INSERT INTO sys_procedures VALUES ('spEstimaSAI', 'SELECT Procedimiento, Tipo, Consecutivo FROM DocConsec');
INSERT INTO sys_procedures VALUES ('sp_eBookCfg', 'SELECT eBookCfgCodUsrLogin FROM eBookCfg');
