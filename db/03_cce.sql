-- 002 E047CCE (correction letters): CT-e documents with their authorized XML, the correctable
-- fields of the layout, and the procedures the part calls.
CREATE OR REPLACE TABLE CCE_DOCTO_CTE (
  CTE_ID INT PRIMARY KEY,
  DOCTO_TRANSPORTE_ID INT,
  PONTO_OPERACAO VARCHAR(60),
  CTAC VARCHAR(30),
  NAVIO_VIAGEM VARCHAR(60),
  PORTO_ORIGEM VARCHAR(60),
  PORTO_DESTINO VARCHAR(60),
  DACTE VARCHAR(260),
  XML_AUTORIZACAO LONGTEXT
);

CREATE OR REPLACE TABLE CCE_LEIAUTE (
  ID INT PRIMARY KEY,
  ID_PAI INT,
  ELEMENTO VARCHAR(60),
  ELE VARCHAR(3),
  OCORRENCIA VARCHAR(10),
  DESCRICAO VARCHAR(1000),
  CATEGORIA VARCHAR(60),
  XPATH VARCHAR(400),
  INF_MODAL VARCHAR(10),
  EXIBIR INT
);

INSERT INTO CCE_LEIAUTE VALUES
 (1, 0, 'xObs', 'E', '0-1', 'Observações Gerais', 'Complemento', '/cteProc/CTe/infCte/compl/xObs', NULL, 1),
 (2, 0, 'enderReme', 'G', '1-1', 'Endereço do Remetente', 'Remetente', '/cteProc/CTe/infCte/rem/enderReme', NULL, 1),
 (3, 2, 'xLgr', 'E', '1-1', 'Logradouro', 'Remetente', '/cteProc/CTe/infCte/rem/enderReme/xLgr', NULL, 0),
 (4, 2, 'nro', 'E', '1-1', 'Número', 'Remetente', '/cteProc/CTe/infCte/rem/enderReme/nro', NULL, 0),
 (5, 2, 'xBairro', 'E', '0-1', 'Bairro', 'Remetente', '/cteProc/CTe/infCte/rem/enderReme/xBairro', NULL, 0),
 (6, 2, 'xMun', 'E', '1-1', 'Município', 'Remetente', '/cteProc/CTe/infCte/rem/enderReme/xMun', NULL, 0),
 (7, 0, 'xNavio', 'E', '1-1', 'Identificação do Navio', 'Aquaviário', '/cteProc/CTe/infCte/infCTeNorm/infModal/aquav/xNavio', 'aquav', 1),
 (8, 0, 'detCont', 'G', '0-n', 'Contêineres', 'Aquaviário', '/cteProc/CTe/infCte/infCTeNorm/infModal/aquav/detCont', 'aquav', 1),
 (9, 8, 'nCont', 'E', '1-1', 'Número do Contêiner', 'Aquaviário', '/cteProc/CTe/infCte/infCTeNorm/infModal/aquav/detCont/nCont', 'aquav', 0),
 (10, 0, 'RNTRC', 'E', '1-1', 'RNTRC', 'Rodoviário', '/cteProc/CTe/infCte/infCTeNorm/infModal/rodo/RNTRC', 'rodo', 1);

-- Sample documents: 1 for the queries, 2 (a copy) for corrections.
INSERT INTO CCE_DOCTO_CTE VALUES (1, 501, 'SANTOS', 'CTAC-0001', 'Navio Atlantico / 123', 'Santos', 'Manaus',
 'D:\\DACTE\\35230512345678000190570010000012341000012345.pdf',
 '<cteProc xmlns="http://www.portalfiscal.inf.br/cte" versao="3.00"><CTe><infCte Id="CTe35230512345678000190570010000012341000012345" versao="3.00"><ide><cUF>35</cUF><mod>57</mod><serie>1</serie><nCT>1234</nCT><dhEmi>2023-05-10T10:00:00-03:00</dhEmi><tpAmb>2</tpAmb><modal>03</modal></ide><compl><xObs>Carga paletizada</xObs></compl><rem><xNome>Remetente Ltda</xNome><enderReme><xLgr>Rua das Flores</xLgr><nro>10</nro><xBairro></xBairro><xMun>Santos</xMun></enderReme></rem><exped><xNome>Expedidor SA</xNome></exped><receb><xNome>Recebedor SA</xNome></receb><dest><xNome>Destinatario Ltda</xNome></dest><infCTeNorm><infModal versaoModal="3.00"><aquav><xNavio>Navio Atlantico</xNavio><nViag>123</nViag><detCont><nCont>ABCU1234567</nCont></detCont><detCont><nCont>ABCU7654321</nCont></detCont></aquav></infModal></infCTeNorm></infCte></CTe><protCTe versao="3.00"><infProt><tpAmb>2</tpAmb><chCTe>35230512345678000190570010000012341000012345</chCTe><nProt>135230000012345</nProt><cStat>100</cStat></infProt></protCTe></cteProc>');
INSERT INTO CCE_DOCTO_CTE SELECT 2, DOCTO_TRANSPORTE_ID, PONTO_OPERACAO, CTAC, NAVIO_VIAGEM, PORTO_ORIGEM, PORTO_DESTINO, DACTE, XML_AUTORIZACAO
  FROM CCE_DOCTO_CTE WHERE CTE_ID = 1;

-- Base URL of the DACTE files.
REPLACE INTO TAB_PARAMETRO_SISTEMA (TAB_PARAMETRO_SISTEMA_ID, PARAMETRO) VALUES (2001059, 'http://127.0.0.1/dacte');

DELIMITER //
CREATE OR REPLACE PROCEDURE SP_047_CCE_CON_DOCTO(_Ide_RemetenteCTe INT)
BEGIN
  SELECT DOCTO_TRANSPORTE_ID,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/nCT') AS Numero,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/serie') AS Serie,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/protCTe/infProt/chCTe') AS ChaveCTE,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/@versao') AS Versao,
         CAST(ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/modal') AS INT) AS Modal,
         CAST(LEFT(ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/dhEmi'), 19) AS DATETIME) AS DataEmissao,
         ELT(ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/tpAmb'), 'P', 'H') AS Indic_Ambiente_Sefaz,
         CAST(ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/ide/modal') AS INT) AS Modal,
         DACTE, PONTO_OPERACAO AS Ponto_Operacao, CTAC, NAVIO_VIAGEM AS NavioViagem,
         PORTO_ORIGEM AS PortoOrigem, PORTO_DESTINO AS PortoDestino,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/rem/xNome') AS Remetente,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/dest/xNome') AS Destinatario,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/exped/xNome') AS Expedidor,
         ExtractValue(XML_AUTORIZACAO, '/cteProc/CTe/infCte/receb/xNome') AS Recebedor
    FROM CCE_DOCTO_CTE WHERE CTE_ID = _Ide_RemetenteCTe;
END //

CREATE OR REPLACE PROCEDURE SP_047_CCE_CON_XML_AUT(_Ide_RemetenteCTe INT)
BEGIN
  SELECT XML_AUTORIZACAO FROM CCE_DOCTO_CTE WHERE CTE_ID = _Ide_RemetenteCTe;
END //

CREATE OR REPLACE PROCEDURE SP_047_CCE_CON_XPATH_LEIAUTE(In_LayoutCarta_Id INT, OUT Out_xPath VARCHAR(400),
  OUT Out_Ele VARCHAR(3), OUT Out_Descricao VARCHAR(1000))
BEGIN
  SELECT XPATH, ELE, DESCRICAO INTO Out_xPath, Out_Ele, Out_Descricao FROM CCE_LEIAUTE WHERE ID = In_LayoutCarta_Id;
END //

CREATE OR REPLACE PROCEDURE SP_047_CCE_LISTA_ELE_ADJCT(In_LayoutCarta_Id INT)
BEGIN
  SELECT ELEMENTO AS Campo, DESCRICAO AS `Descrição` FROM CCE_LEIAUTE WHERE ID_PAI = In_LayoutCarta_Id ORDER BY ID;
END //

-- The index picks the occurrence of the field's parent group (1 when none is given).
CREATE OR REPLACE PROCEDURE SP_047_CCE_CONTEUDO_XML02(In_Ide_RemetenteCTe INT, In_xPath VARCHAR(400), In_NrIndice INT,
  OUT Out_Conteudo VARCHAR(2050))
BEGIN
  SELECT REPLACE(REPLACE(REPLACE(ExtractValue(XML_AUTORIZACAO, REGEXP_REPLACE(In_xPath, '/([^/]+)$', CONCAT('[', GREATEST(IFNULL(In_NrIndice, 1), 1), ']/\\1'))),
           '&lt;', '<'), '&gt;', '>'), '&amp;', '&')
    INTO Out_Conteudo FROM CCE_DOCTO_CTE WHERE CTE_ID = In_Ide_RemetenteCTe;
END //

CREATE OR REPLACE PROCEDURE SP_047_CCE_LISTA_CAMPOS(_infModal VARCHAR(10))
BEGIN
  SELECT ID, DESCRICAO, CATEGORIA, ID_PAI, ELEMENTO, EXIBIR, OCORRENCIA AS Ocorrencia FROM CCE_LEIAUTE
   WHERE INF_MODAL IS NULL OR INF_MODAL = _infModal ORDER BY ID;
END //

-- termoAlter is the correction as the CC-e states it:
-- {"grupoAlterado":"...","campoAlterado":"...","valorAlterado":"...","nroItemAlterado":n}
CREATE OR REPLACE PROCEDURE SP_050_ALT_NOVO_VALOR_DOCTO(Ide_RemetenteCTe INT, termoAlter TEXT, EndPessoaId INT,
  ContainerId INT, LacreId INT)
BEGIN
  DECLARE campo VARCHAR(60) DEFAULT JSON_VALUE(termoAlter, '$.campoAlterado');
  UPDATE CCE_DOCTO_CTE
     SET XML_AUTORIZACAO = IFNULL(UpdateXML(XML_AUTORIZACAO,
           CONCAT('//', JSON_VALUE(termoAlter, '$.grupoAlterado'), '[', IFNULL(JSON_VALUE(termoAlter, '$.nroItemAlterado'), 1), ']/', campo),
           CONCAT('<', campo, '>', REPLACE(REPLACE(REPLACE(JSON_VALUE(termoAlter, '$.valorAlterado'), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'),
             '</', campo, '>')), XML_AUTORIZACAO)
   WHERE CTE_ID = Ide_RemetenteCTe;
  SELECT XML_AUTORIZACAO FROM CCE_DOCTO_CTE WHERE CTE_ID = Ide_RemetenteCTe;
END //
DELIMITER ;
