-- Schema and data of the SQL Server stand-in (SQLite dialect): the tables that Historico ZS reads,
-- with two days of a restaurant's table history, 2026-12-10 and 2026-12-11.
CREATE TABLE centrosprod (codigo INTEGER PRIMARY KEY, descricao TEXT);
CREATE TABLE produtos (codigo INTEGER PRIMARY KEY, descricao TEXT);
CREATE TABLE empregados (codigo INTEGER PRIMARY KEY, nome TEXT);
CREATE TABLE postos (codigo INTEGER PRIMARY KEY, descricao TEXT, versao TEXT);
CREATE TABLE documentos (doc TEXT, serie TEXT, numero INTEGER, nome TEXT, total REAL);
CREATE TABLE historico_mesas (
    id INTEGER PRIMARY KEY, datahora DATETIME, pedido INTEGER, mesa INTEGER, lugar INTEGER,
    evento INTEGER, qtd INTEGER, codigo INTEGER, empregado INTEGER, posto INTEGER,
    centro_prod_origem INTEGER, centro_prod_destino INTEGER, mesadestino INTEGER,
    lugardestino INTEGER, id_linha INTEGER, doc TEXT, serie TEXT, numero INTEGER);

INSERT INTO centrosprod VALUES (1, 'Cozinha'), (2, 'Bar'), (3, 'Balcão');
INSERT INTO produtos VALUES (101, 'Bitoque'), (102, 'Imperial'), (103, 'Bacalhau à Brás'), (104, 'Café');
INSERT INTO empregados VALUES (1, 'Ana Silva'), (2, 'Rui Costa');
INSERT INTO postos VALUES (1, 'Caixa 1', 'ZSRest 2024.1'), (2, 'Tablet Sala', 'ZSRestApp Interface 3.2');
INSERT INTO documentos VALUES ('FR', 'A', 15, 'João Pereira', 42.5);

INSERT INTO historico_mesas VALUES
 (1, '2026-12-10 19:30:00', 901, 3, 1, 0, 0, 0, 2, 1, NULL, NULL, 3, 1, 0, NULL, NULL, NULL),
 (2, '2026-12-10 19:32:00', 901, 3, 1, 1, 1, 104, 2, 1, 2, 2, 3, 1, 1, NULL, NULL, NULL),
 (3, '2026-12-10 19:36:00', 901, 3, 1, 6, 1, 104, NULL, NULL, 2, 2, 3, 1, 1, NULL, NULL, NULL),
(24, '2026-12-10 19:40:00', 901, 3, 1, 1, 1, 101, 2, 1, 1, 1, 3, 1, 2, NULL, NULL, NULL),
 (4, '2026-12-11 12:00:10', 1001, 5, 1, 0, 0, 0, 1, 1, NULL, NULL, 5, 1, 0, NULL, NULL, NULL),
 (5, '2026-12-11 12:05:50', 1001, 5, 1, 1, 2, 101, 1, 1, 1, 1, 5, 1, 1, NULL, NULL, NULL),
 (6, '2026-12-11 12:06:20', 1002, 5, 2, 1, 1, 102, 1, 1, 2, 2, 5, 2, 2, NULL, NULL, NULL),
 (7, '2026-12-11 12:08:00', 1002, 5, 2, 4, 2, 102, 1, 1, 2, 2, 5, 2, 2, NULL, NULL, NULL),
 (8, '2026-12-11 12:10:00', 1003, 12, 1, 0, 0, 0, 2, 2, NULL, NULL, 12, 1, 0, NULL, NULL, NULL),
 (9, '2026-12-11 12:11:30', 1003, 12, 1, 1, 1, 103, 2, 2, 1, 1, 12, 1, 3, NULL, NULL, NULL),
 (10, '2026-12-11 12:12:00', 1003, 12, 1, 3, 1, 103, NULL, NULL, 1, 3, 12, 1, 3, NULL, NULL, NULL),
 (11, '2026-12-11 12:15:00', 1002, 5, 2, 5, 2, 102, 1, 1, 2, 2, 5, 2, 2, NULL, NULL, NULL),
 (12, '2026-12-11 12:23:10', 1001, 5, 1, 6, 2, 101, NULL, NULL, 1, 1, 5, 1, 1, NULL, NULL, NULL),
 (13, '2026-12-11 12:25:00', 1001, 5, 1, 9, 2, 101, NULL, NULL, 1, 1, 5, 1, 1, NULL, NULL, NULL),
 (14, '2026-12-11 12:30:00', 1003, 12, 1, 10, 1, 103, NULL, NULL, 3, 3, 12, 1, 3, NULL, NULL, NULL),
 (15, '2026-12-11 12:31:00', 1003, 12, 1, 11, 1, 103, NULL, NULL, 3, 3, 12, 1, 3, NULL, NULL, NULL),
 (16, '2026-12-11 12:40:00', 1003, 12, 1, 6, 1, 103, NULL, NULL, 3, 3, 12, 1, 3, NULL, NULL, NULL),
 (17, '2026-12-11 12:45:00', 1001, 5, 1, 2, 2, 101, 1, 1, 1, 1, 7, 1, 1, NULL, NULL, NULL),
 (18, '2026-12-11 13:00:00', 1001, 7, 1, 7, 0, 0, 1, 1, NULL, NULL, 7, 1, 0, NULL, NULL, NULL),
 (19, '2026-12-11 13:05:00', 1001, 7, 1, 8, 0, 0, 1, 1, NULL, NULL, 7, 1, 0, 'FR', 'A', 15),
 (20, '2026-12-11 13:10:00', 2001, -1, 0, 0, 0, 0, 2, 2, NULL, NULL, -1, 0, 0, NULL, NULL, NULL),
 (21, '2026-12-11 13:10:05', 2001, -1, 0, 1, 1, 104, 2, 2, 2, 2, -1, 0, 4, NULL, NULL, NULL),
 (22, '2026-12-11 13:20:00', 1002, 5, 2, 12, 0, 0, NULL, NULL, NULL, NULL, 5, 2, 0, NULL, NULL, NULL),
 (23, '2026-12-11 13:25:00', 1003, 12, 1, 13, 0, 0, NULL, NULL, NULL, NULL, 12, 1, 0, NULL, NULL, NULL);
