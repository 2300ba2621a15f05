-- 得意先別の月別数量・金額（一覧表）
SELECT c.NAME_CUSTOMER, m.*
  FROM NSPR5071_MONTHLY(@p2::date, @p3::date, @p4, @p5, @p6, @p7, @p8, 1) m
  JOIN M_CUSTOMER c ON c.CD_CUSTOMER = m.CD_CUSTOMER
 ORDER BY m.CD_CUSTOMER
