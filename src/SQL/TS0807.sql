-- TS0807 買掛管理表: テーブルとメッセージ（会社 KAISYA 単位）

-- システム: 期首月 (1-12)、締日 (1-28, 99 = 月末)
CREATE TABLE SYSTM (
    KAISYA  INTEGER NOT NULL,
    HAJIME  INTEGER NOT NULL,
    SIME    INTEGER NOT NULL,
    PRIMARY KEY (KAISYA)
);

-- 店舗
CREATE TABLE TENPO (
    KAISYA  INTEGER NOT NULL,
    TENPO   INTEGER NOT NULL,
    TENPONM VARCHAR(40) NOT NULL,
    PRIMARY KEY (KAISYA, TENPO)
);

-- 仕入先: SOUGAKU 0 外税 / 1 総額（税込）、SIME1-6 締日（昇順、0 未使用、99 月末）
CREATE TABLE SIIRE (
    KAISYA  INTEGER NOT NULL,
    SIIRE   INTEGER NOT NULL,
    SIIRENM VARCHAR(40) NOT NULL,
    SOUGAKU INTEGER NOT NULL DEFAULT 0,
    SIME1   INTEGER NOT NULL DEFAULT 0,
    SIME2   INTEGER NOT NULL DEFAULT 0,
    SIME3   INTEGER NOT NULL DEFAULT 0,
    SIME4   INTEGER NOT NULL DEFAULT 0,
    SIME5   INTEGER NOT NULL DEFAULT 0,
    SIME6   INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (KAISYA, SIIRE)
);

-- 担当者
CREATE TABLE TANTO (
    KAISYA  INTEGER NOT NULL,
    TANTO   INTEGER NOT NULL,
    TANTONM VARCHAR(40) NOT NULL,
    PRIMARY KEY (KAISYA, TANTO)
);

-- 仕入・支払伝票: 残高 = SIIREKIN + HENPINKIN + TAX - HARAI
CREATE TABLE SITZT (
    KAISYA    INTEGER NOT NULL,
    TENPO     INTEGER NOT NULL,
    SIIRE     INTEGER NOT NULL,
    HIZUKE    INTEGER NOT NULL,
    DENNO     INTEGER NOT NULL,
    SIIREKIN  NUMERIC(13) NOT NULL DEFAULT 0,
    HENPINKIN NUMERIC(13) NOT NULL DEFAULT 0,
    TAX       NUMERIC(13) NOT NULL DEFAULT 0,
    TKKEI     NUMERIC(13) NOT NULL DEFAULT 0,
    HARAI     NUMERIC(13) NOT NULL DEFAULT 0
);
CREATE INDEX SITZT_IDX_1 ON SITZT (KAISYA, SIIRE, HIZUKE);

-- メッセージ
CREATE TABLE MSG (
    MSGNO   INTEGER NOT NULL,
    MSG1    VARCHAR(200) NOT NULL,
    PRIMARY KEY (MSGNO)
);

INSERT INTO MSG (MSGNO, MSG1) VALUES
    (15, '該当するデータがありません。'),
    (17, '個別店舗か店舗合計のどちらかを選択してください。'),
    (20, 'ファイルに書き込めません。保存先を確認してください。'),
    (21, 'ファイルの出力を取り消しました。'),
    (22, 'ファイル名は「.csv」で終わるようにしてください。'),
    (23, 'ファイル名は「.pdf」で終わるようにしてください。'),
    (24, '印刷を開始します。しばらくお待ちください。'),
    (25, '印刷が終了しました。'),
    (26, 'ＣＳＶファイルを作成します。保存先を指定してください。'),
    (27, 'ＣＳＶファイルの作成が終了しました。'),
    (28, 'ＰＤＦファイルを作成します。保存先を指定してください。'),
    (29, 'ＰＤＦファイルを出力します。'),
    (37, 'データを検索しています。しばらくお待ちください。'),
    (90, '画面定義ファイルが正しくありません。処理を終了します。'),
    (91, '担当者コードが登録されていません。');
