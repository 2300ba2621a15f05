-- 選択範囲全体の月別合計（売上も入金も無ければ0行）
SELECT * FROM NSPR5071_MONTHLY(@p2::date, @p3::date, @p4, @p5, @p6, @p7, @p8, 0)
