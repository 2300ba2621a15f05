-- 得意先 @p9 の全納品先の月別合計
SELECT * FROM NSPR5071_MONTHLY(@p2::date, @p3::date, @p4, @p5, @p6, @p7, @p8, 1)
 WHERE CD_CUSTOMER = @p9
