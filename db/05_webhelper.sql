-- 015 Mimenia.Common WebHelper.MontaDropDownList: a small lookup table to fill a list from.
CREATE OR REPLACE TABLE TAB_UF (TAB_UF_ID INT PRIMARY KEY, UF_NOME VARCHAR(50));
INSERT INTO TAB_UF VALUES (1, 'São Paulo'), (2, 'Bahia'), (3, 'Paraná'), (4, 'Amazonas');
