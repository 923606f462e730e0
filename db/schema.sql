-- 棚卸ＣＳＶ取込 (H0791QFA): the tables the program reads and writes, on PostgreSQL
-- (standing in for the Oracle server the code was written for), with the message rows
-- and a few master rows to try the program.

CREATE TABLE tenpo  (kaisya integer, cd integer, name varchar(40), PRIMARY KEY (kaisya, cd));
CREATE TABLE bumon  (kaisya integer, cd integer, name varchar(40), taxno integer DEFAULT 1, sirtax integer DEFAULT 0, PRIMARY KEY (kaisya, cd));
CREATE TABLE maker  (kaisya integer, cd integer, name varchar(40), PRIMARY KEY (kaisya, cd));
CREATE TABLE class  (kaisya integer, cd integer, name varchar(40), PRIMARY KEY (kaisya, cd));
CREATE TABLE siire  (kaisya integer, cd integer, name varchar(40), sougaku integer DEFAULT 0, PRIMARY KEY (kaisya, cd));
CREATE TABLE hinban (kaisya integer, maker integer, hinban varchar(15), name varchar(40), PRIMARY KEY (kaisya, maker, hinban));
CREATE TABLE tanto  (kaisya integer, cd bigint, name varchar(40), password integer DEFAULT 0, level integer DEFAULT 0, PRIMARY KEY (kaisya, cd));
CREATE TABLE sname  (kaisya integer, main integer, sub bigint, name varchar(40), value1 numeric DEFAULT 0, PRIMARY KEY (kaisya, main, sub));
CREATE TABLE systm  (kaisya integer PRIMARY KEY, hasu integer DEFAULT 0, tadengyo integer DEFAULT 0);
CREATE TABLE taxmf  (kaisya integer, cd integer, zdate integer DEFAULT 0, ritu1 numeric, ritu2 numeric, PRIMARY KEY (kaisya, cd));
CREATE TABLE syohn  (kaisya integer, tenpo integer, cd bigint, name varchar(40),
    siire integer DEFAULT 0, tanto bigint DEFAULT 0, maker integer DEFAULT 0, bumon integer DEFAULT 0, itak integer DEFAULT 0,
    hinban varchar(15) DEFAULT ' ', colono integer DEFAULT 0, sizeno integer DEFAULT 0, kisetu integer DEFAULT 0,
    color varchar(10) DEFAULT ' ', ssize varchar(10) DEFAULT ' ', uritax integer DEFAULT 0,
    dkin numeric DEFAULT 0, dkins numeric DEFAULT 0, ukin numeric DEFAULT 0, ukins numeric DEFAULT 0,
    PRIMARY KEY (kaisya, tenpo, cd));
CREATE TABLE msgmf  (no integer PRIMARY KEY, msg varchar(200));

CREATE TABLE tnatz (
    kaisya integer, tenpo integer, htno integer, denp integer, seq integer, kubn integer, mkubn integer, gyo integer, bgyo integer,
    sdate integer, stime integer, tana integer, tanto bigint, siire integer, maker integer, bumon integer, jan bigint,
    itak integer, taxkubn integer, kosu numeric, dkin numeric, dkins numeric, ukin numeric, ukins numeric,
    dkei numeric, dkeis numeric, ukei numeric, ukeis numeric, skubn integer, tnaerr integer,
    setdate integer, hendate integer, deldate integer, kosdate integer, kostime integer, tnmtno integer, pgmid varchar(10),
    hinban varchar(15), colono integer, sizeno integer, kisetu integer, color varchar(10), ssize varchar(10),
    class integer, hinban_n integer, color_n integer, pr_seq integer, pr_mode integer, pr_type integer,
    PRIMARY KEY (kaisya, tenpo, htno, denp, seq, kubn, mkubn, gyo, bgyo));
CREATE TABLE tnapr (
    kaisya integer, pr_seq integer, tenpo integer, denp integer, seq integer, kubn integer, sdate integer,
    pr_mode integer, pr_type integer, setdate integer, kosdate integer, kostime integer, tnmtno integer, pgmid varchar(10),
    PRIMARY KEY (kaisya, pr_seq));
CREATE SEQUENCE tnatz_seq_999;
CREATE SEQUENCE tnatz_seq_888;

INSERT INTO msgmf VALUES
 (20, 'ファイルの書出しでエラーが発生しました。'),
 (21, 'ファイルが選択されていないか、見つかりません。'),
 (22, '処理対象のファイル名ではありません。'),
 (23, 'ファイルの拡張子が違います。'),
 (24, '印刷中です。'),
 (25, '印刷を終了しました。'),
 (26, 'ＣＳＶ書出し中です。'),
 (27, 'ＣＳＶ書出しを終了しました。'),
 (28, 'ＰＤＦ書出し中です。'),
 (29, 'ＰＤＦを書き出しました。'),
 (90, '画面定義ファイルが読めません。終了します。');

-- 会社 1: 端数は四捨五入, 伝票あたり 10 行
INSERT INTO systm VALUES (1, 1, 10);
INSERT INTO sname (kaisya, main, sub, name, value1) VALUES (1, 999, 40, '商品店舗ロック', 0), (1, 8, 1, '黒', 0), (1, 6, 1, 'M', 0), (1, 3, 1, '春', 0);
INSERT INTO tenpo VALUES (1, 1, '本店'), (1, 2, '駅前店');
INSERT INTO tanto VALUES (1, 1, '山田太郎', 0, 1), (1, 2, '佐藤花子', 1234, 5);
-- 税番号 1: 2019/10/01 から 8% → 10%; 税番号 2: 8% のまま
INSERT INTO taxmf VALUES (1, 1, 20191001, 8, 10), (1, 2, 0, 8, 8);
INSERT INTO bumon VALUES (1, 10, '食品', 2, 1), (1, 20, '雑貨', 1, 0), (1, 30, '書籍', 1, 2);
INSERT INTO maker VALUES (1, 100, 'メーカーA');
INSERT INTO class VALUES (1, 1, 'クラス1');
INSERT INTO siire VALUES (1, 500, '問屋A', 0), (1, 600, '問屋B', 0);
INSERT INTO hinban VALUES (1, 100, 'H-001', '品番1');
INSERT INTO syohn (kaisya, tenpo, cd, name, siire, maker, bumon, uritax, dkin, dkins, ukin, ukins) VALUES
 (1, 0, 4900000000001, 'お茶', 500, 100, 10, 0, 100, 108, 150, 162),
 (1, 1, 4900000000001, 'お茶 (本店)', 500, 100, 10, 0, 90, 97.2, 140, 151.2),
 (1, 0, 4900000000002, 'ノート', 600, 100, 20, 0, 200, 220, 300, 330),
 (1, 0, 4900000000003, '雑誌', 600, 100, 30, 2, 500, 500, 700, 700);
