-- Sample data: a small stand-in for the sales database's contents (NSPR5071), for the README's start command.
TRUNCATE T_SALE, T_DEPOSIT, M_DERIVERY, M_PRODUCT, M_CUSTOMER;

INSERT INTO M_CUSTOMER VALUES
    ('C001', '東京青果株式会社', '1'),
    ('C002', '大阪食品販売', '2'),
    ('C003', '名古屋フーズ', '3');

INSERT INTO M_DERIVERY VALUES
    ('C001', 'D01', '東京本店'), ('C001', 'D02', '横浜倉庫'),
    ('C002', 'D01', '大阪本社'), ('C002', 'D02', '神戸支店'),
    ('C003', 'D01', '名古屋本店'), ('C003', 'D02', '岐阜工場');

INSERT INTO M_PRODUCT VALUES ('P01', '冷凍ほうれん草'), ('P02', 'カット野菜'), ('P03', '冷凍コーン');

-- 2023年4月〜2024年3月の毎月15日の売上（得意先・納品先・製品ごと）と、その前の2023年3月分
INSERT INTO T_SALE
SELECT m.dt, c.CD_CUSTOMER, d.CD_DERIVERY, p.CD_PRODUCT, q.weight, p.price, q.weight * p.price, q.weight * p.price / 10
  FROM generate_series(date '2023-03-15', date '2024-03-15', interval '1 month') AS m(dt)
 CROSS JOIN M_DERIVERY d
  JOIN M_CUSTOMER c ON c.CD_CUSTOMER = d.CD_CUSTOMER
 CROSS JOIN (VALUES ('P01', 300), ('P02', 150), ('P03', 200)) AS p(CD_PRODUCT, price)
 CROSS JOIN LATERAL (SELECT 10 + EXTRACT(MONTH FROM m.dt)::int + right(c.CD_CUSTOMER, 1)::int * 5 AS weight) q;

-- 毎月末の入金と、2023年3月末の入金
INSERT INTO T_DEPOSIT
SELECT (date_trunc('month', m.dt) + interval '1 month - 1 day')::date, c.CD_CUSTOMER, 20000 * right(c.CD_CUSTOMER, 1)::int, -100
  FROM generate_series(date '2023-03-01', date '2024-03-01', interval '1 month') AS m(dt)
 CROSS JOIN M_CUSTOMER c;
