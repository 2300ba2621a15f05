-- 期間開始前からの繰越（得意先 @p9、空なら選択範囲の全得意先）
SELECT MONEY_SALE, TAX, 0 AS MONEY_DEPOSIT, 0 AS MONEY_DEPOSIT_ADJUST
  FROM NSPR5071_SALE('-infinity', @p2::date - 1, @p4, @p5, @p6, @p7, @p8)
 WHERE @p9 = '' OR CD_CUSTOMER = @p9
UNION ALL
SELECT 0, 0, MONEY_DEPOSIT, MONEY_DEPOSIT_ADJUST
  FROM NSPR5071_DEPOSIT('-infinity', @p2::date - 1, @p4, @p5, @p8)
 WHERE @p9 = '' OR CD_CUSTOMER = @p9
