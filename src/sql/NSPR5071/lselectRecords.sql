-- 期間内に売上か入金のある得意先
SELECT c.CD_CUSTOMER, c.NAME_CUSTOMER
  FROM M_CUSTOMER c
 WHERE c.CD_CUSTOMER IN (SELECT CD_CUSTOMER FROM NSPR5071_SALE(@p2::date, @p3::date, @p4, @p5, @p6, @p7, @p8)
                         UNION
                         SELECT CD_CUSTOMER FROM NSPR5071_DEPOSIT(@p2::date, @p3::date, @p4, @p5, @p8))
 ORDER BY c.CD_CUSTOMER
