-- 月別製品売上高表（NSPR5071）のスキーマ（PostgreSQL）
CREATE TABLE IF NOT EXISTS M_CUSTOMER (
    CD_CUSTOMER   varchar(10) PRIMARY KEY,          -- 得意先コード
    NAME_CUSTOMER varchar(100) NOT NULL,            -- 得意先名
    CD_GRADE      char(1) NOT NULL                  -- 優先度 1:A 2:B 3:C
);

CREATE TABLE IF NOT EXISTS M_DERIVERY (
    CD_CUSTOMER   varchar(10) NOT NULL REFERENCES M_CUSTOMER,
    CD_DERIVERY   varchar(10) NOT NULL,             -- 納品先コード
    NAME_DERIVERY varchar(100) NOT NULL,            -- 納品先名
    PRIMARY KEY (CD_CUSTOMER, CD_DERIVERY)
);

CREATE TABLE IF NOT EXISTS M_PRODUCT (
    CD_PRODUCT   varchar(10) PRIMARY KEY,           -- 製品コード
    NAME_PRODUCT varchar(100) NOT NULL              -- 製品名
);

CREATE TABLE IF NOT EXISTS T_SALE (
    DT_SALE         date NOT NULL,                  -- 売上日
    CD_CUSTOMER     varchar(10) NOT NULL,
    CD_DERIVERY     varchar(10) NOT NULL,
    CD_PRODUCT      varchar(10) NOT NULL REFERENCES M_PRODUCT,
    WEIGHT_SALE     integer NOT NULL,               -- 数量
    UNIT_PRICE_SALE integer NOT NULL,               -- 単価
    MONEY_SALE      integer NOT NULL,               -- 金額
    TAX             integer NOT NULL,               -- 消費税
    FOREIGN KEY (CD_CUSTOMER, CD_DERIVERY) REFERENCES M_DERIVERY
);

CREATE TABLE IF NOT EXISTS T_DEPOSIT (
    DT_DEPOSIT           date NOT NULL,             -- 入金日
    CD_CUSTOMER          varchar(10) NOT NULL REFERENCES M_CUSTOMER,
    MONEY_DEPOSIT        integer NOT NULL,          -- 入金額
    MONEY_DEPOSIT_ADJUST integer NOT NULL           -- 調整
);

-- 期間・得意先範囲・納品先範囲・優先度で絞った売上（空の範囲・優先度は絞らない）
CREATE OR REPLACE FUNCTION NSPR5071_SALE(dt_fr date, dt_to date, cus_fr text, cus_to text, der_fr text, der_to text, grade text)
RETURNS TABLE (CD_CUSTOMER varchar, CD_DERIVERY varchar, CD_PRODUCT varchar, MM int, WEIGHT_SALE int, MONEY_SALE int, TAX int) AS $$
    SELECT s.CD_CUSTOMER, s.CD_DERIVERY, s.CD_PRODUCT, EXTRACT(MONTH FROM s.DT_SALE)::int, s.WEIGHT_SALE, s.MONEY_SALE, s.TAX
      FROM T_SALE s JOIN M_CUSTOMER c ON c.CD_CUSTOMER = s.CD_CUSTOMER
     WHERE s.DT_SALE BETWEEN dt_fr AND dt_to
       AND (cus_fr = '' OR s.CD_CUSTOMER >= cus_fr) AND (cus_to = '' OR s.CD_CUSTOMER <= cus_to)
       AND (der_fr = '' OR s.CD_DERIVERY >= der_fr) AND (der_to = '' OR s.CD_DERIVERY <= der_to)
       AND (grade = '' OR c.CD_GRADE = grade)
$$ LANGUAGE sql STABLE;

-- 期間・得意先範囲・優先度で絞った入金（入金は得意先単位）
CREATE OR REPLACE FUNCTION NSPR5071_DEPOSIT(dt_fr date, dt_to date, cus_fr text, cus_to text, grade text)
RETURNS TABLE (CD_CUSTOMER varchar, MM int, MONEY_DEPOSIT int, MONEY_DEPOSIT_ADJUST int) AS $$
    SELECT d.CD_CUSTOMER, EXTRACT(MONTH FROM d.DT_DEPOSIT)::int, d.MONEY_DEPOSIT, d.MONEY_DEPOSIT_ADJUST
      FROM T_DEPOSIT d JOIN M_CUSTOMER c ON c.CD_CUSTOMER = d.CD_CUSTOMER
     WHERE d.DT_DEPOSIT BETWEEN dt_fr AND dt_to
       AND (cus_fr = '' OR d.CD_CUSTOMER >= cus_fr) AND (cus_to = '' OR d.CD_CUSTOMER <= cus_to)
       AND (grade = '' OR c.CD_GRADE = grade)
$$ LANGUAGE sql STABLE;
