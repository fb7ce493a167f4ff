-- MT2421 店舗在庫詳細表: PostgreSQL schema standing in for the Oracle tables the program reads.
-- Movement tables share the company, date, the filter columns and the amounts.
CREATE TABLE zaiko (
    kaisya integer NOT NULL, ymd integer NOT NULL, tenpo integer NOT NULL,
    dbnri integer NOT NULL DEFAULT 0, bunri integer NOT NULL DEFAULT 0, bumon integer NOT NULL DEFAULT 0,
    siire integer NOT NULL DEFAULT 0, maker bigint NOT NULL DEFAULT 0, class integer NOT NULL DEFAULT 0,
    syohn bigint NOT NULL DEFAULT 0, tanto integer NOT NULL DEFAULT 0, tokui bigint NOT NULL DEFAULT 0,
    report integer NOT NULL DEFAULT 0, regno integer NOT NULL DEFAULT 0, hinban varchar(15) NOT NULL DEFAULT '',
    color integer NOT NULL DEFAULT 0, size integer NOT NULL DEFAULT 0, kisetu integer NOT NULL DEFAULT 0,
    kosu numeric(13) NOT NULL DEFAULT 0, dkei numeric(13) NOT NULL DEFAULT 0, ukei numeric(13) NOT NULL DEFAULT 0
);
CREATE TABLE sitzm (LIKE zaiko INCLUDING DEFAULTS);
CREATE TABLE urtzm (LIKE zaiko INCLUDING DEFAULTS, urkei numeric(13) NOT NULL DEFAULT 0);
-- IDO_KBN: 1 移動入, 2 移動出, 3 振替入, 4 振替出, 5 棚卸ロス（符号付き）, 6 納品入, 7 返品出
CREATE TABLE idotz (LIKE zaiko INCLUDING DEFAULTS, ido_kbn integer NOT NULL);
CREATE TABLE yosan (LIKE zaiko INCLUDING DEFAULTS, ym integer NOT NULL, zaiko numeric(13) NOT NULL DEFAULT 0);
ALTER TABLE yosan DROP COLUMN ymd, DROP COLUMN kosu, DROP COLUMN dkei, DROP COLUMN ukei;
CREATE INDEX urtzm_idx_3 ON urtzm (kaisya, ymd, tenpo);
CREATE INDEX sitzm_idx_3 ON sitzm (kaisya, ymd, tenpo);
CREATE INDEX idotz_idx_3 ON idotz (kaisya, ymd, tenpo);
CREATE INDEX zaiko_idx_1 ON zaiko (kaisya, tenpo, ymd);

-- Masters
CREATE TABLE tenpo (kaisya integer NOT NULL, tenpo integer NOT NULL, name varchar(40) NOT NULL, PRIMARY KEY (kaisya, tenpo));
CREATE TABLE bumon (kaisya integer NOT NULL, bumon integer NOT NULL, name varchar(40) NOT NULL,
                    zkubn2 integer NOT NULL DEFAULT 0, PRIMARY KEY (kaisya, bumon));
CREATE TABLE siire (kaisya integer NOT NULL, siire integer NOT NULL, name varchar(40) NOT NULL, PRIMARY KEY (kaisya, siire));
CREATE TABLE maker (kaisya integer NOT NULL, maker bigint NOT NULL, name varchar(40) NOT NULL, PRIMARY KEY (kaisya, maker));
CREATE TABLE kisetu (kaisya integer NOT NULL, kisetu integer NOT NULL, name varchar(40) NOT NULL, PRIMARY KEY (kaisya, kisetu));
CREATE TABLE sname (kaisya integer NOT NULL, main integer NOT NULL, sub bigint NOT NULL, name varchar(40) NOT NULL DEFAULT '',
                    value1 numeric(13, 2) NOT NULL DEFAULT 0, PRIMARY KEY (kaisya, main, sub));
-- HAJIME: 期首月, SIME: 締日（0 または 28 以上は月末）
CREATE TABLE systm (kaisya integer PRIMARY KEY, hajime integer NOT NULL, sime integer NOT NULL);
CREATE TABLE msg (msg_no integer PRIMARY KEY, msg_1 varchar(80) NOT NULL);

INSERT INTO systm VALUES (1, 4, 0);
INSERT INTO msg VALUES
    (15, '該当するデータがありません。'),
    (17, '入力内容に誤りがあります。'),
    (20, '書込み中にエラーが発生しました。'),
    (21, 'キャンセルしました。'),
    (22, 'ＣＳＶファイルを開けませんでした。'),
    (23, 'ＰＤＦファイルを開けませんでした。'),
    (26, 'ＣＳＶ書出しファイルを指定してください。'),
    (27, 'ＣＳＶ書出しが終了しました。'),
    (28, 'ＰＤＦ書出しファイルを指定してください。'),
    (29, 'ＰＤＦ書出し中です。'),
    (37, '集計中です。しばらくお待ちください。'),
    (90, '画面定義ファイルを読めませんでした。');
