' Builds a twelve-month sales report from database queries, writing CSV data lines and layout
' commands through z0report and then printing or previewing it. Main runs linit to connect and
' read the command-line parameters, then lprintReport, then lterm to disconnect. lprintReport
' first opens one group per row of the index 1 query, holding an overall monthly block, customer
' quantity and amount lists, and a ten-line block per customer. It then opens one group per row of
' the index 3 query, with delivery lists and seven-line blocks per delivery and per product. All
' queries go through lselectRecords into module-level resultsets, and several read another
' resultset's current row, so the order of opens and moveNext calls matters.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.Collection
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The procedures share the database, the report writer and the resultsets through module fields,
''' and share counters and layout ranges through the LU_RPTINFO that Main passes ByRef to every
''' helper. Because of this, a helper's effect depends on which query last filled a given resultset
''' and on how far that resultset has been advanced.
''' </summary>
Module NSPR5071Main

    '-----------------------------------------------------------------------------
    'プロジェクト名     : 流通向けシステム
    'サブプロジェクト名 : 定型帳票
    'パッケージ名       : 月別製品売上高表
    'ファイル名         : NSPR5071Main.vb
    '機能               : ====================================================
    '                     月別製品売上高表の帳票処理を行う。
    '                     ====================================================
    '-----------------------------------------------------------------------------

    '-------------------------------
    '   定数宣言
    '-------------------------------
    Private Const MC_PID As String = "NSPR5071"
    ''' <summary>
    ''' Passed only to initReport in lprintReport. MC_PID, by contrast, names the query set opened
    ''' by openResultsetFile and appears in the title of every error box shown by lsetError.
    ''' </summary>
    Private Const MC_PID_NAME As String = "NSPR5070"

    ''' <summary>
    ''' Used as a number through implicit conversion under Option Strict Off. It sizes the line
    ''' arrays of the four list writers at bounds 0 to 25, which gives 26 slots, and it caps those
    ''' lists at 25 data lines below the month-number line.
    ''' </summary>
    Private Const LINE_CNT_ROW As String = "25"
    ''' <summary>
    ''' Twelve, the number of month columns in every row. It is the upper bound of the month loops,
    ''' the end month chosen when the start month is 1 in lselectRecords, and, through Val, part of
    ''' the total-column offset 15 - 12 - 2 = 1, which produces the formula =RC[-1].
    ''' </summary>
    Private Const LINE_CNT_COL As String = "12"

    '-------------------------------
    '   構造体宣言
    '-------------------------------
    '帳票情報構造体
    Private Structure LU_RPTINFO
        ''' <summary>
        ''' Set to -1 by linit and left there on every failure path. lsetStateNoData sets it to 0
        ''' when the index 1 query is empty, and lsetStateSuccess sets it to 1 once print or preview
        ''' has been issued.
        ''' </summary>
        Dim lngRet As Integer                            'リターン値
        ''' <summary>
        ''' Filled by z0repUtils.getParams from the command-line string. linit reads elements 0 to
        ''' 10, so a shorter array raises an index error, which linit's handler reports and turns
        ''' into a False return.
        ''' </summary>
        Dim strParams() As String                       'パラメタ配列
        ''' <summary>
        ''' Created by Initialize and configured by initReport. lrptTerm releases it on both the
        ''' normal and the failure exits of lprintReport.
        ''' </summary>
        Dim udtRpt As z0repInfo                      'レポート
        ''' <summary>
        ''' The page definition name that lrptInit reads from the 'blank2' define entry. Each group
        ''' passes it to putCmdNewPage.
        ''' </summary>
        Dim strPage As String                           'カレントページ名
        ''' <summary>
        ''' Counts the lines written in the current group. lrptOpenGroup resets it to 0, the writers
        ''' add to it, and lprintReport adds lngMeiStartRow to it for the Mod 144 tests.
        ''' </summary>
        Dim lngRecCnt As Integer                         '処理レコード件数
        ''' <summary>
        ''' Line offset below lngMei2StartRow where the next per-customer, per-delivery or
        ''' per-product block puts its name cell. It is reset per group and advanced by 10 or 7 per
        ''' block.
        ''' </summary>
        Dim lngRec2Cnt As Integer                        '処理レコード件数（合計）
        Dim lngRecCntPerPage As Integer                  '1ページあたりの処理レコード件数
        '印刷起点
        Dim lngHedStartRow As Integer                    'ヘッダ開始行
        Dim lngHedStartCol As Integer                    'ヘッダ開始列
        Dim lngHedEndRow As Integer                      'ヘッダ終了行
        Dim lngHedEndCol As Integer                      'ヘッダ終了列
        ''' <summary>
        ''' Anchor row for most fixed offsets in this module: the borders, the '納品先合計' cell, and the
        ''' source rows +15, +22, +31 and others passed to the format commands.
        ''' </summary>
        Dim lngMeiStartRow As Integer                    '明細開始行
        Dim lngMeiStartCol As Integer                    '明細開始列
        Dim lngMeiEndRow As Integer                      '明細終了行
        Dim lngMeiEndCol As Integer                      '明細終了列
        ''' <summary>
        ''' Start of the mei3 range. The Meisai writers and the per-block format ranges in
        ''' lprintReport place their rows relative to this value.
        ''' </summary>
        Dim lngMei2StartRow As Integer                    '明細開始行
        Dim lngMei2StartCol As Integer                    '明細開始列
        Dim lngMei2EndRow As Integer                      '明細終了行
        Dim lngMei2EndCol As Integer                      '明細終了列
        Dim lngMeiRowSize As Integer                     '明細行サイズ
        Dim lngMeiLineSize As Integer                    '明細一回の行サイズ
        '引数情報
        Dim strPrintMode As String                      '処理モード
        Dim stryearfr As String                             '開始対象年度
        Dim strmonthfr As String                            '開始月
        ''' <summary>
        ''' linit sets this, but every lselectRecords call then overwrites it, together with
        ''' strmonthto, from the start year and month. The page title therefore shows the computed
        ''' twelve-month window.
        ''' </summary>
        Dim stryearto As String                             '終了対象年度
        Dim strmonthto As String                            '終了月
        ''' <summary>
        ''' linit copies whichever customer bound is given into the empty one, so passing only one
        ''' code makes both bounds equal. Both are appended to every query in from/to order.
        ''' </summary>
        Dim strcdcustomerfr As String                       '開始得意先コード
        Dim strcdcustomerto As String                       '終了得意先コード
        Dim strcdderiveryfr As String                       '開始納品先コード
        Dim strcdderiveryto As String                       '終了納品先コード 
        ''' <summary>
        ''' Appended as the last common query parameter. lrptDatHeader also maps "1", "2" and "3" to
        ''' the letters used in the page name.
        ''' </summary>
        Dim strcdgrade As String                            '優先度
        Dim strsyutumode As String
        Dim strtyouhyoumode As String

        '規定値取得関数
        Public Sub Initialize()
            ' Main must call this before anything else: a Structure field of class type starts as
            ' Nothing, and udtRpt is handed to every report call.
            udtRpt = New z0repInfo
        End Sub
    End Structure
     
    '---------------------------------------------------------------------------------------------------------------------------
    'ワーク
    '---------------------------------------------------------------------------------------------------------------------------
    Private MclsStr As New z0string
    ''' <summary>
    ''' The single report writer behind every data line and command. Each call passes
    ''' rPudtInf.udtRpt, so all output accumulates in that one report.
    ''' </summary>
    Private MclsRpt As New z0report
    ''' <summary>
    ''' Connected in linit and disconnected in lterm, which Main calls after linit and lprintReport
    ''' have returned, whatever their result.
    ''' </summary>
    Private MclsDb As New z0database
    Private lvcls_disp As New z0dispMessage
    Private lvcls_msg As New z0message

    Private MclsRs As New z0dbResultset
    ''' <summary>
    ''' First holds the index 1 rows that drive the first group loop. After lprintReport closes it
    ''' at the end of that loop, it is reused for the index 6 product rows inside each delivery.
    ''' </summary>
    Private MclsRs1 As New z0dbResultset
    ''' <summary>
    ''' Reused for index 8, which is opened twice per group, once for the quantity list and once for
    ''' the amount list, and for index 2, the per-customer blocks. Index 10 reads CD_CUSTOMER from
    ''' its current row.
    ''' </summary>
    Private MclsRs2 As New z0dbResultset
    ''' <summary>
    ''' Holds the index 3 customers that drive KOBETU_LOOP. Indices 4, 5, 7 and 9 and lrptDatHeader
    ''' read its current row, so it must not move until that customer's group is finished.
    ''' </summary>
    Private MclsRs3 As New z0dbResultset
    Private MclsRs4 As New z0dbResultset
    ''' <summary>
    ''' Holds index 9 for the delivery lists and index 5 for the delivery blocks. Index 6 reads
    ''' CD_CUSTOMER and CD_DERIVERY from its current row.
    ''' </summary>
    Private MclsRs5 As New z0dbResultset
    ''' <summary>
    ''' Opened by indices 7 and 10 and read to the end once, to accumulate the cumulative totals
    ''' used in the first balance cell.
    ''' </summary>
    Private MclsRs7 As New z0dbResultset

    ''' <summary>
    ''' Used only to measure names before they are padded to a width of 40 in the list writers.
    ''' </summary>
    Private lvcls_string As New z0string

    '表示状態
    Private TotalFlg As Integer

    '前残入金金額・消費税
    Private Structure ZenZankin
        Dim plCus As Integer    '得意先コード
        Dim plKin As Integer
        Dim plTax As Integer
        Dim plNyukin As Integer
        Dim plTyosei As Integer
    End Structure
    Private Zandaka() As ZenZankin

    '累計
    Private lZenZaiKazu As Integer
    Private lZenZaiGaku As Integer
    Private lukeKazu As Integer
    Private lukeGaku As Integer
    Private lHaraiKazu As Integer
    Private lharaiGaku As Integer
    Private ltanaKazu As Integer
    Private ltanaGaku As Integer

    '-----------------------------------------------------------------------------
    '関数名         : lsetError
    '機能           : エラーメッセージ設定
    '引数           : vpstr_value - （I ) エラーメッセージ
    '               : vpstr_function - （I ) エラーの生じた関数/プロシージャ名
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As Object, ByVal vpstr_function As String)

        ' Shows the value in a modal exclamation box titled with MC_PID and the function name, for
        ' example NSPR5071(linit), and returns once the user dismisses it. Callers continue with
        ' their own failure handling afterwards.
        MsgBox(vpstr_value, vbExclamation, MC_PID & "(" & vpstr_function & ")")

    End Sub

    Private Sub ldispErrorMessage(ByRef P_cErr As ErrObject, ByVal P_sFuncName As String)
        ' Reads the global Err object's description rather than P_cErr. Every caller passes Err
        ' itself, so the two are the same object.
        lsetError(Err.Description, P_sFuncName)
    End Sub

    '-----------------------------------------------------------------------------
    '関数名         : lsetStateSuccess
    '機能           : リターン値を成功にする
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Private Sub lsetStateSuccess(ByRef rPudtInf As LU_RPTINFO)

        ' lprintReport sets 1 only after the print or preview branch. If a print or preview call
        ' fails, the value stays at -1.
        rPudtInf.lngRet = 1

    End Sub

    '-----------------------------------------------------------------------------
    '関数名         : lsetStateNoData
    '機能           : リターン値を該当なしにする
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Private Sub lsetStateNoData(ByRef rPudtInf As LU_RPTINFO)

        ' Shows the common 'info.nodata' message as a warning before recording 0. lprintReport
        ' then skips straight to lrptTerm and still returns True.
        lvcls_disp.dispWarning(lvcls_msg.getMessage("common", "info.nodata"))
        rPudtInf.lngRet = 0
    End Sub

    '-----------------------------------------------------------------------------
    '関数名         : linit
    '機能           : 初期処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function linit(ByRef rPudtInf As LU_RPTINFO, ByRef vPstrParams As String) As Boolean

        ' Returns True only when the database connects and every parameter read succeeds. Any
        ' runtime error, such as too few parameters, goes to ERR_BRANCH, which shows the message
        ' and resumes at INIT_END with the return value still False.
        Dim LclsRepUtils As New z0repUtils

        On Error GoTo ERR_BRANCH

        ' Set first so that an early exit leaves a value marking an unfinished run. lprintReport
        ' later replaces it with 0 or 1.
        rPudtInf.lngRet = -1

        'DBオープン
        If (MclsDb.connect() = False) Then
            lsetError(MclsDb.getLastError, "linit")

            GoTo INIT_END
        End If

        'パラメタ解析
        Call LclsRepUtils.getParams(vPstrParams, rPudtInf.strParams)

        '処理モード
        rPudtInf.strPrintMode = rPudtInf.strParams(0)

        '開始対象年度
        If (rPudtInf.strParams(1) = "") Then
            ' Each from/to pair fills an empty side from the other. Parameters 1 to 4 of '', '',
            ' '2024' and '3' give 2024 and 3 for both start and end; if both sides are empty, both
            ' stay empty.
            rPudtInf.stryearfr = rPudtInf.strParams(3)
        Else
            rPudtInf.stryearfr = rPudtInf.strParams(1)
        End If
        '開始月
        If (rPudtInf.strParams(2) = "") Then
            ' strmonthfr is later converted with CDbl and CInt in lselectRecords and assigned to a
            ' Short in the writers. A non-numeric value therefore raises an error there, which
            ' lselectRecords reports before returning False.
            rPudtInf.strmonthfr = rPudtInf.strParams(4)
        Else
            rPudtInf.strmonthfr = rPudtInf.strParams(2)
        End If
        '終了対象年度
        If (rPudtInf.strParams(3) = "") Then
            rPudtInf.stryearto = rPudtInf.strParams(1)
        Else
            rPudtInf.stryearto = rPudtInf.strParams(3)
        End If
        '終了月
        If (rPudtInf.strParams(4) = "") Then
            rPudtInf.strmonthto = rPudtInf.strParams(2)
        Else
            rPudtInf.strmonthto = rPudtInf.strParams(4)
        End If
        '開始得意先コード
        If (rPudtInf.strParams(5) = "") Then
            rPudtInf.strcdcustomerfr = rPudtInf.strParams(6)
        Else
            rPudtInf.strcdcustomerfr = rPudtInf.strParams(5)
        End If
        '終了得意先コード
        If (rPudtInf.strParams(6) = "") Then
            rPudtInf.strcdcustomerto = rPudtInf.strParams(5)
        Else
            rPudtInf.strcdcustomerto = rPudtInf.strParams(6)
        End If
        '開始納品先コード
        If (rPudtInf.strParams(7) = "") Then
            rPudtInf.strcdderiveryfr = rPudtInf.strParams(8)
        Else
            rPudtInf.strcdderiveryfr = rPudtInf.strParams(7)
        End If
        '終了納品先コード
        If (rPudtInf.strParams(8) = "") Then
            rPudtInf.strcdderiveryto = rPudtInf.strParams(7)
        Else
            rPudtInf.strcdderiveryto = rPudtInf.strParams(8)
        End If

        '優先度
        rPudtInf.strcdgrade = rPudtInf.strParams(9)
        '出力対象選択
        rPudtInf.strtyouhyoumode = rPudtInf.strParams(10)

        linit = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
INIT_END:
        On Error GoTo 0
        Exit Function

ERR_BRANCH:
        Call ldispErrorMessage(Err, "linit")
        ' Resume clears the error and continues at INIT_END, so linit returns False instead of
        ' passing the error up to Main.
        Resume INIT_END
    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lterm
    '機能           : 終了処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Private Sub lterm(ByRef rPudtInf As LU_RPTINFO)

        On Error GoTo ERR_BRANCH

        ' Runs even when linit failed before connecting, because Main calls lterm after linit
        ' returns False. Any error raised by disconnect is shown and swallowed.
        MclsDb.disconnect()

TERM_END:
        On Error GoTo 0
        Exit Sub

ERR_BRANCH:
        Call ldispErrorMessage(Err, "lterm")
        Resume TERM_END

    End Sub

    '-----------------------------------------------------------------------------
    '関数名         : lselectRecords
    '機能           : レコード抽出
    '引数           : rPudtInf - （I/O) 帳票情報
    '               : index - (I)   呼ばれ元
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lselectRecords(ByRef rPudtInf As LU_RPTINFO, ByRef index As Short) _
                                    As Boolean

        ' Each call rebuilds the common parameter list from scratch and opens one named statement
        ' from the MC_PID set into the resultset that belongs to index. If the open fails, it
        ' shows getLastError and returns False.
        On Error GoTo ERR_BRANCH

        Dim month As String

        ' The window ends one month before the start month. Formatting strmonthfr - 1 as two
        ' digits gives '03' for a start month of 4 and '00' for a start month of 1.
        month = VB6.Format(CDbl(rPudtInf.strmonthfr) - 1, "00")
        ' Start month 1 ends at month 12 of the same year. Any other start month ends one month
        ' earlier in the next year, so 2023/4 gives 2024/03 and 2023/1 gives 2023/12.
        If month = "00" Then
            rPudtInf.strmonthto = LINE_CNT_COL
            rPudtInf.stryearto = rPudtInf.stryearfr
        Else
            rPudtInf.strmonthto = month
            ' Under Option Strict Off the string year is converted and added numerically, so
            ' '2023' + 1 stores '2024' rather than joining the text.
            rPudtInf.stryearto = rPudtInf.stryearfr + 1
        End If

        Dim strParameters As String = ""

        ' Parameter order is fixed: mode, start date, end date, customer from/to, delivery
        ' from/to, grade, then the row-specific codes that some indices append.
        strParameters = MclsStr.addParam(rPudtInf.strPrintMode, "")

        'SQL文編集（対象期間）
        strParameters = MclsStr.addParam(strParameters, DateSerial(CInt(rPudtInf.stryearfr), CInt(rPudtInf.strmonthfr), 1))
        ' Gives the last day of the end month. DateSerial rolls month 13 into January of the next
        ' year, so an end of 2023/12 gives 2024/1/1 minus one day, 2023-12-31, and an end of
        ' 2024/03 gives 2024-03-31.
        strParameters = MclsStr.addParam(strParameters, DateSerial(CInt(rPudtInf.stryearto), CInt(rPudtInf.strmonthto) + 1, 1).AddDays(-1))

        strParameters = MclsStr.addParam(strParameters, rPudtInf.strcdcustomerfr) 'FROM得意先コード
        strParameters = MclsStr.addParam(strParameters, rPudtInf.strcdcustomerto) 'TO得意先コード

        strParameters = MclsStr.addParam(strParameters, rPudtInf.strcdderiveryfr) 'FROM納品先コード
        strParameters = MclsStr.addParam(strParameters, rPudtInf.strcdderiveryto) 'TO納品先コード

        strParameters = MclsStr.addParam(strParameters, rPudtInf.strcdgrade) '出力優先度

        'SQL実行
        '得意先別
        If index = 1 Then
            ' index selects both the statement and the resultset it fills: 1 and 6 fill MclsRs1, 2
            ' and 8 fill MclsRs2, 3 fills MclsRs3, 4 fills MclsRs4, 5 and 9 fill MclsRs5, and 7
            ' and 10 fill MclsRs7.
            If (MclsDb.openResultsetFile(MclsRs1, MC_PID, "lselectRecords_TotalCustomer", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_TotalCustomer")
                GoTo SELECT_END
            End If
        ElseIf index = 2 Then
            If (MclsDb.openResultsetFile(MclsRs2, MC_PID, "lselectRecords_customer_saledata", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_customer_saledata")
                GoTo SELECT_END
            End If
        ElseIf index = 3 Then
            If (MclsDb.openResultsetFile(MclsRs3, MC_PID, "lselectRecords", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords")
                GoTo SELECT_END
            End If
        ElseIf index = 4 Then
            ' Indexes 4, 5, 7 and 9 take CD_CUSTOMER from the current row of MclsRs3 (index 10
            ' from MclsRs2's), so the result depends on where that resultset is positioned at the
            ' time of the call.
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(MclsRs3, "CD_CUSTOMER"))
            If (MclsDb.openResultsetFile(MclsRs4, MC_PID, "lselectRecords_TotalDerivery", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_TotalDerivery")
                GoTo SELECT_END
            End If
        ElseIf index = 5 Then
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(MclsRs3, "CD_CUSTOMER"))
            If (MclsDb.openResultsetFile(MclsRs5, MC_PID, "lselectRecords_derivery_saledata", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_derivery_saledata")
                GoTo SELECT_END
            End If
        ElseIf index = 6 Then
            ' Index 6 appends both codes from the current MclsRs5 row, so lprintReport must open
            ' it before advancing MclsRs5. Its rows replace whatever MclsRs1 held.
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(MclsRs5, "CD_CUSTOMER"))
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(MclsRs5, "CD_DERIVERY"))
            If (MclsDb.openResultsetFile(MclsRs1, MC_PID, "lselectRecords_derivery_product_data", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_derivery_product_data")
                GoTo SELECT_END
            End If
        ElseIf index = 7 Or index = 10 Then
            ' Both 7 and 10 run the same zenzan statement into MclsRs7 and differ only in which
            ' resultset supplies CD_CUSTOMER: MclsRs3 for 7, MclsRs2 for 10.
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(If(index = 7, MclsRs3, MclsRs2), "CD_CUSTOMER"))
            If (MclsDb.openResultsetFile(MclsRs7, MC_PID, "lselectRecords_zenzan", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_zenzan")
                GoTo SELECT_END
            End If
        ElseIf index = 8 Then
            ' Index 8 adds no row-specific code, so it lists every row the common filters allow.
            If (MclsDb.openResultsetFile(MclsRs2, MC_PID, "lselectRecords_customer_data", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_customer_data")
                GoTo SELECT_END
            End If
        ElseIf index = 9 Then
            strParameters = MclsStr.addParam(strParameters, MclsDb.getStringValue(MclsRs3, "CD_CUSTOMER"))
            If (MclsDb.openResultsetFile(MclsRs5, MC_PID, "lselectRecords_derivery_data", strParameters) = False) Then
                lsetError(MclsDb.getLastError, "lselectRecords_derivery_data")
                GoTo SELECT_END
            End If
        End If

        ' Also reached when index is outside 1 to 10, in which case no query is opened.
        lselectRecords = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
SELECT_END:
        On Error GoTo 0
        Exit Function

ERR_BRANCH:
        ' Runtime errors, for example a non-numeric month passed to CDbl, are shown with the
        ' function name, and the function returns False.
        Call ldispErrorMessage(Err, "lselectRecords")
        Resume SELECT_END
    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptInit
    '機能           : 帳票データ部初期処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptInit(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Returns True only when the 'blank2' define string and the hed2, mei2 and mei3 ranges are
        ' all read. A failed getDefString falls through the empty If branch to the end and returns
        ' False.
        Dim strCsv As String = "blank2"

        If (MclsRpt.getDefString(rPudtInf.udtRpt, "define", strCsv, rPudtInf.strPage) = False) Then

        Else

            If (MclsRpt.getDefRange(rPudtInf.udtRpt, "name", "hed2", rPudtInf.lngHedStartRow, rPudtInf.lngHedStartCol, rPudtInf.lngHedEndRow, rPudtInf.lngHedEndCol) = False) Then
                GoTo RPT_INIT_END
            End If
            ' The mei2 range anchors the overall and per-customer-group blocks, and its row count
            ' becomes lngMeiRowSize.
            If (MclsRpt.getDefRange(rPudtInf.udtRpt, "name", "mei2", rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartCol, rPudtInf.lngMeiEndRow, rPudtInf.lngMeiEndCol) = False) Then
                GoTo RPT_INIT_END
            End If

            ' The mei3 range supplies lngMei2StartRow, below which the ten-line and seven-line
            ' blocks are stacked.
            If (MclsRpt.getDefRange(rPudtInf.udtRpt, "name", "mei3", rPudtInf.lngMei2StartRow, rPudtInf.lngMei2StartCol, rPudtInf.lngMei2EndRow, rPudtInf.lngMei2EndCol) = False) Then
                GoTo RPT_INIT_END
            End If

            '明細行数
            rPudtInf.lngMeiRowSize = rPudtInf.lngMeiEndRow - rPudtInf.lngMeiStartRow + 1
            '明細一回の行サイズ
            rPudtInf.lngMeiLineSize = 1

            ' lngMeiLineSize is fixed at 1, so each data line counts as one row of the mei2 range.
            lrptInit = True

            Exit Function

        End If

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_INIT_END:

    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptTerm
    '機能           : 帳票データ部終了処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Private Sub lrptTerm(ByRef rPudtInf As LU_RPTINFO)

        ' lprintReport calls this on the no-data path as well, where initReport never ran, and
        ' after any failure.
        MclsRpt.termReport(rPudtInf.udtRpt)
    End Sub

    '-----------------------------------------------------------------------------
    '関数名         : lrptDatNormalTotal
    '機能           : 帳票データ部標準データ部処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatNormalTotal(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Writes the overall block from the current MclsRs1 row: a month label line and ten data
        ' lines, followed by borders on the rows below lngMeiStartRow. Returns False if the index
        ' 7 query or any report call fails.
        Dim i As Integer
        Dim index As Integer
        Dim ZenzanTaxTotal As Double
        Dim ZenzanKinTotal As Integer
        Dim nyukinTotal As Double
        Dim chouseiTotal As Double
        Dim taxTotal As Double
        Dim kinTotal As Double
        Dim kinGaku As Integer
        Dim taxGaku As Integer
        Dim nyukinGaku As Integer
        Dim tyoseiGaku As Integer


        '表題
        Dim strCsv(10) As String


        index = 0
        i = 1

        nyukinTotal = 0
        chouseiTotal = 0
        taxTotal = 0
        kinTotal = 0

        '累計計
        If (lselectRecords(rPudtInf, 7) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        ' Sums MONEY_SALE, TAX, MONEY_DEPOSIT and MONEY_DEPOSIT_ADJUST over every index 7 row. Val
        ' reads leading numeric text, so an empty value counts as 0.
        Do Until (MclsDb.isEOF(MclsRs7) = True)
            kinTotal = kinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_SALE"))
            taxTotal = taxTotal + Val(MclsDb.getStringValue(MclsRs7, "TAX"))
            nyukinTotal = nyukinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT"))
            chouseiTotal = chouseiTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT_ADJUST"))
            MclsDb.moveNext(MclsRs7)
            i = i + 1
        Loop
        MclsDb.closeResultset(MclsRs7)

        Dim rowcnt As String
        Dim syuukei As String
        ' rowcnt and syuukei are both twelve, so the padding loops from rowcnt + 1 to syuukei
        ' never run, and each total column follows the twelfth month directly.
        rowcnt = LINE_CNT_COL
        syuukei = LINE_CNT_COL
        Dim intTouki As Short
        ' The start month is converted to a Short. Every row lists months intTouki to 12 and then
        ' 1 to intTouki - 1, so a start of 4 gives 4 to 12, then 1, 2 and 3.
        intTouki = rPudtInf.strmonthfr

        'ヘッダー作成 
        strCsv(0) = MclsStr.getCsvString("月", "")
        ' The month labels follow the same rotation as the value columns, and the '月次合計' heading
        ' comes last, above the total column.
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
        Next
        ' Skipped for start month 1, where the first loop already covers all twelve months.
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
            Next
        End If
        MclsStr.addCsv(strCsv(0), MclsStr.getCsvString("月次合計", ""))

        strCsv(1) = MclsStr.getCsvString("単価", "")
        For index = intTouki To rowcnt
            ' Column names are the field name followed by the month number, for example
            ' UNIT_PRICE_SALE4 for month 4. The unit-price row gets no total column.
            MclsStr.addCsv(strCsv(1), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "UNIT_PRICE_SALE" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(1), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "UNIT_PRICE_SALE" & index), ""))
            Next
        End If

        strCsv(2) = MclsStr.getCsvString("数量", "")

        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "WEIGHT_SALE" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "WEIGHT_SALE" & index), ""))
            Next
        End If
        ' The total column adds the twelve month cells to its left, RC[-12] to RC[-1].
        MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
        strCsv(3) = MclsStr.getCsvString("累計", "")

        ' Running total of the row above. The first month copies the cell above, and each later
        ' month adds the cell above to its own left neighbour, so quantities 5, 3 and 2 give 5, 8
        ' and 10.
        MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            ' Because both bounds are twelve, this loop does not run and no empty cells are
            ' inserted before the total column.
            MclsStr.addCsv(strCsv(3), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        '計の列に数式の代入  
        MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))
        kinGaku = 0

        '金額
        strCsv(4) = MclsStr.getCsvString("金額", "")
        ' kinGaku and the other *Gaku values take only the start month's figure. They are used
        ' just once, to seed the first balance cell.
        kinGaku = Val(MclsDb.getStringValue(MclsRs1, "MONEY_SALE" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "MONEY_SALE" & index), ""))
        Next
        If intTouki <> 1 Then

            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "MONEY_SALE" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))


        strCsv(5) = MclsStr.getCsvString("累計", "")

        MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(5), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

        taxGaku = 0
        '消費税集計
        strCsv(6) = MclsStr.getCsvString("消費税", "")

        taxGaku = Val(MclsDb.getStringValue(MclsRs1, "TAX" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "TAX" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "TAX" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        strCsv(7) = MclsStr.getCsvString("総合計", "")

        ' In row 7, R[-3] is the amount row and R[-1] is the tax row, so the first month shows
        ' that month's amount plus its tax.
        MclsStr.addCsv(strCsv(7), MclsStr.getCsvNumber("=R[-3]C+R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            ' Later months add the running amount two rows up to the tax summed from the first
            ' month through this column. For index 3 the formula is
            ' =(R[-2]C)+SUM(R[-1]C[-2]:R[-1]C). This row has no total column.
            MclsStr.addCsv(strCsv(7), MclsStr.getCsvNumber("=(R[-2]C)+SUM(R[-1]C[-" & index - 1 & "]:R[-1]C)", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(7), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        nyukinGaku = 0

        '入金額
        strCsv(8) = MclsStr.getCsvString("入金額", "")

        nyukinGaku = Val(MclsDb.getStringValue(MclsRs1, "MONEY_DEPOSIT" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "MONEY_DEPOSIT" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "MONEY_DEPOSIT" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        tyoseiGaku = 0

        strCsv(9) = MclsStr.getCsvString("調整", "")

        tyoseiGaku = Val(MclsDb.getStringValue(MclsRs1, "ADJUST" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "ADJUST" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs1, "ADJUST" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        '差引残高（当月、当月累計）
        ZenzanKinTotal = kinGaku + taxGaku + tyoseiGaku - nyukinGaku
        ' ZenzanKinTotal combines the start month's amount, tax and adjustment minus its deposit.
        ' ZenzanTaxTotal is the same combination taken over all index 7 rows.
        ZenzanTaxTotal = kinTotal + taxTotal + chouseiTotal - nyukinTotal

        strCsv(10) = MclsStr.getCsvString("差引残高", "")


        ' Division binds before addition, so only ZenzanTaxTotal is divided by 1000 before the
        ' start-month figure is added, and Truncate then drops the fraction toward zero. For
        ' example, 5000 plus 123456 / 1000 gives 5123.456, written as 5123.
        MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber(Truncate(ZenzanKinTotal + ZenzanTaxTotal / 1000), ""))

        For index = 2 To rowcnt
            ' Each later month carries the balance forward: the amount (R[-6]), tax (R[-4]) and
            ' adjustment (R[-1]) are added to the previous balance (RC[-1]), and the deposit
            ' (R[-2]) is subtracted.
            MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber("=R[-6]C+R[-4]C+RC[-1]+R[-1]C-R[-2]C", ""))

        Next
        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(10), MclsStr.getCsvString(DBNull.Value, ""))
        Next

        ' The balance row's total column is =RC[-1], the balance at the twelfth month.
        MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        '線を引く
        If (MclsRpt.putCmdSetBorder(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow + 1, 1, rPudtInf.lngMeiStartRow + 10, 2, "111100", _
            -4142, -4138, -4105) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        ' The block adds 10 to lngRecCnt. That count later feeds the Mod 144 tests in
        ' lprintReport.
        rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 10


        lrptDatNormalTotal = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


    End Function
    '-----------------------------------------------------------------------------
    '関数名         : lrptDatNormalTotal_Meisai
    '機能           : 帳票データ部標準データ部処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatNormalTotal_Meisai(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Writes one ten-line block for the current MclsRs2 customer, with cumulative figures from
        ' query 10 for that customer. It has the same rows as lrptDatNormalTotal but no month
        ' line, and because the row order is unchanged, the relative formulas still point at the
        ' same kinds of rows.
        Dim i As Integer
        Dim index As Integer
        Dim ZenzanTaxTotal As Double
        Dim ZenzanKinTotal As Integer
        Dim kinGaku As Integer
        Dim taxGaku As Integer
        Dim nyukinGaku As Integer
        Dim tyoseiGaku As Integer
        Dim range_cnt As Integer

        Dim nokori As Integer

        Dim kinTotal As Double
        Dim taxTotal As Double
        Dim chouseiTotal As Double
        Dim nyukinTotal As Double

        '表題
        Dim strCsv(9) As String

        index = 0
        i = 1

        nyukinTotal = 0
        taxTotal = 0
        chouseiTotal = 0
        kinTotal = 0

        '累計計
        If (lselectRecords(rPudtInf, 10) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        Do Until (MclsDb.isEOF(MclsRs7) = True)
            kinTotal = kinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_SALE"))
            taxTotal = taxTotal + Val(MclsDb.getStringValue(MclsRs7, "TAX"))
            nyukinTotal = nyukinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT"))
            chouseiTotal = chouseiTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT_ADJUST"))
            MclsDb.moveNext(MclsRs7)
            i = i + 1
        Loop
        MclsDb.closeResultset(MclsRs7)
        Dim rowcnt As String
        Dim syuukei As String
        rowcnt = LINE_CNT_COL
        syuukei = LINE_CNT_COL

        Dim intTouki As Short

        If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, _
                                   rPudtInf.lngMei2StartRow + 1 + rPudtInf.lngRec2Cnt, _
                                   1, _
                                   MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER")) = False) Then
            GoTo RPT_DAT_BRANCH
        Else
            intTouki = rPudtInf.strmonthfr

            ' range_cnt walks from 0 (unit price) to 9 (balance), which fills exactly the ten
            ' slots of strCsv(9).
            range_cnt = 0
            strCsv(range_cnt) = MclsStr.getCsvString("単価", "")
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "UNIT_PRICE_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "UNIT_PRICE_SALE" & index), ""))
                Next
            End If

            range_cnt = range_cnt + 1
            strCsv(range_cnt) = MclsStr.getCsvString("数量", "")
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "WEIGHT_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "WEIGHT_SALE" & index), ""))
                Next
            End If
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
            range_cnt = range_cnt + 1
            strCsv(range_cnt) = MclsStr.getCsvString("累計", "")

            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C", ""))
            For index = 2 To CInt(rowcnt)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
            Next

            For index = CInt(rowcnt) + 1 To CInt(syuukei)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
            Next
            '計の列に数式の代入  
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))
            range_cnt = range_cnt + 1
            kinGaku = 0
            '金額
            strCsv(range_cnt) = MclsStr.getCsvString("金額", "")
            kinGaku = Val(MclsDb.getStringValue(MclsRs2, "MONEY_SALE" & intTouki))
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_SALE" & index), ""))
            Next
            If intTouki <> 1 Then

                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_SALE" & index), ""))
                Next
            End If
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

            range_cnt = range_cnt + 1
            strCsv(range_cnt) = MclsStr.getCsvString("累計", "")

            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C", ""))
            For index = 2 To CInt(rowcnt)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
            Next

            For index = CInt(rowcnt) + 1 To CInt(syuukei)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
            Next
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

            range_cnt = range_cnt + 1
            taxGaku = 0
            '消費税集計
            strCsv(range_cnt) = MclsStr.getCsvString("消費税", "")

            taxGaku = Val(MclsDb.getStringValue(MclsRs2, "TAX" & intTouki))
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "TAX" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "TAX" & index), ""))
                Next
            End If
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
            range_cnt = range_cnt + 1
            strCsv(range_cnt) = MclsStr.getCsvString("総合計", "")

            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-3]C+R[-1]C", ""))
            For index = 2 To CInt(rowcnt)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=(R[-2]C)+SUM(R[-1]C[-" & index - 1 & "]:R[-1]C)", ""))
            Next

            For index = CInt(rowcnt) + 1 To CInt(syuukei)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
            Next
            ' Unlike the overall block, this grand-total row gets a total column, =R[-1]C, which
            ' shows the tax row's sum directly above.
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C", ""))
            range_cnt = range_cnt + 1
            nyukinGaku = 0
            '入金額
            strCsv(range_cnt) = MclsStr.getCsvString("入金額", "")

            nyukinGaku = Val(MclsDb.getStringValue(MclsRs2, "MONEY_DEPOSIT" & intTouki))
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_DEPOSIT" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_DEPOSIT" & index), ""))
                Next
            End If
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
            range_cnt = range_cnt + 1
            tyoseiGaku = 0
            strCsv(range_cnt) = MclsStr.getCsvString("調整", "")

            tyoseiGaku = Val(MclsDb.getStringValue(MclsRs2, "ADJUST" & intTouki))
            For index = intTouki To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "ADJUST" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "ADJUST" & index), ""))
                Next
            End If
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

            '差引残高（当月、当月累計）
            ZenzanKinTotal = kinGaku + taxGaku + tyoseiGaku - nyukinGaku
            ZenzanTaxTotal = kinTotal + taxTotal + chouseiTotal - nyukinTotal
            range_cnt = range_cnt + 1
            strCsv(range_cnt) = MclsStr.getCsvString("差引残高", "")

            ' Same truncated start balance as the overall block, here with cumulative figures for
            ' this one customer.
            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(Truncate(ZenzanKinTotal + ZenzanTaxTotal / 1000), ""))

            For index = 2 To rowcnt
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-6]C+R[-4]C+RC[-1]+R[-1]C-R[-2]C", ""))

            Next
            For index = CInt(rowcnt) + 1 To CInt(syuukei)
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
            Next

            MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

            '明細行
            If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
                GoTo RPT_DAT_BRANCH
            End If
            '線を引く
            If (MclsRpt.putCmdSetBorder(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow, 1, rPudtInf.lngMei2StartRow + 9, 2, "001100", _
                -4142, 2, -4105) = False) Then
                GoTo RPT_DAT_BRANCH
            End If

            ' Advances both the group line count and the offset for the next customer name by 10,
            ' which matches the 10-row step lprintReport uses when formatting each block.
            rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 10
            rPudtInf.lngRec2Cnt = rPudtInf.lngRec2Cnt + 10


            lrptDatNormalTotal_Meisai = True
        End If

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:

    End Function
    '納品先合計データ処理()
    Private Function lrptDatNormal_DeliveryTotal_Meisai(ByRef rPudtInf As LU_RPTINFO, _
                                                        ByRef clsRs As z0dbResultset) As Boolean

        ' Writes a seven-line block from the current row of clsRs, which is MclsRs5 for a delivery
        ' total or MclsRs1 for a product of that delivery. Names go in columns 1 and 2, followed
        ' by unit price, quantity, running quantity, amount, running amount, tax and grand total.
        ' There are no deposit, adjustment or balance lines.
        Dim i As Integer
        Dim index As Integer
        Dim ZenzanTaxTotal As Integer
        Dim ZenzanKinTotal As Integer
        Dim range_cnt As Integer

        Dim nokori As Integer

        Dim chouseiTotal As Integer
        Dim nyukinTotal As Integer

        Dim kinTotal As Integer
        Dim taxTotal As Integer

        Dim kinGaku As Integer
        Dim taxGaku As Integer

        '表題
        Dim strCsv(6) As String

        index = 0
        i = 1

        chouseiTotal = 0
        nyukinTotal = 0
        taxTotal = 0
        kinTotal = 0

        Dim rowcnt As String
        Dim syuukei As String
        rowcnt = LINE_CNT_COL
        syuukei = LINE_CNT_COL

        Dim intTouki As Short


        ' The delivery and product names both go on the block's first row, at lngMei2StartRow + 1
        ' + lngRec2Cnt.
        If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, _
                                   rPudtInf.lngMei2StartRow + 1 + rPudtInf.lngRec2Cnt, _
                                   1, _
                                   MclsDb.getStringValue(clsRs, "NAME_DERIVERY")) = False) Then
            GoTo RPT_DAT_BRANCH
        Else
            If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, _
                                   rPudtInf.lngMei2StartRow + 1 + rPudtInf.lngRec2Cnt, _
                                   2, _
                                   MclsDb.getStringValue(clsRs, "NAME_PRODUCT")) = False) Then
                GoTo RPT_DAT_BRANCH
            Else
                intTouki = rPudtInf.strmonthfr

                range_cnt = 0
                strCsv(range_cnt) = MclsStr.getCsvString("単価", "")
                For index = intTouki To rowcnt
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "UNIT_PRICE_SALE" & index), ""))
                Next
                If intTouki <> 1 Then
                    For index = 1 To intTouki - 1
                        MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "UNIT_PRICE_SALE" & index), ""))
                    Next
                End If

                range_cnt = range_cnt + 1
                strCsv(range_cnt) = MclsStr.getCsvString("数量", "")
                For index = intTouki To rowcnt
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "WEIGHT_SALE" & index), ""))
                Next
                If intTouki <> 1 Then
                    For index = 1 To intTouki - 1
                        MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "WEIGHT_SALE" & index), ""))
                    Next
                End If
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
                range_cnt = range_cnt + 1
                strCsv(range_cnt) = MclsStr.getCsvString("累計", "")

                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C", ""))
                For index = 2 To CInt(rowcnt)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
                Next

                For index = CInt(rowcnt) + 1 To CInt(syuukei)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
                Next
                '計の列に数式の代入  
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

                '金額
                range_cnt = range_cnt + 1
                kinGaku = 0
                strCsv(range_cnt) = MclsStr.getCsvString("金額", "")
                kinGaku = Val(MclsDb.getStringValue(clsRs, "MONEY_SALE" & intTouki))
                For index = intTouki To rowcnt
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "MONEY_SALE" & index), ""))
                Next
                If intTouki <> 1 Then

                    For index = 1 To intTouki - 1
                        MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "MONEY_SALE" & index), ""))
                    Next
                End If
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

                range_cnt = range_cnt + 1
                strCsv(range_cnt) = MclsStr.getCsvString("累計", "")

                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C", ""))
                For index = 2 To CInt(rowcnt)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
                Next

                For index = CInt(rowcnt) + 1 To CInt(syuukei)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
                Next
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

                range_cnt = range_cnt + 1
                taxGaku = 0
                '消費税集計
                strCsv(range_cnt) = MclsStr.getCsvString("消費税", "")

                taxGaku = Val(MclsDb.getStringValue(clsRs, "TAX" & intTouki))
                For index = intTouki To rowcnt
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "TAX" & index), ""))
                Next
                If intTouki <> 1 Then
                    For index = 1 To intTouki - 1
                        MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber(MclsDb.getStringValue(clsRs, "TAX" & index), ""))
                    Next
                End If
                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

                range_cnt = range_cnt + 1
                strCsv(range_cnt) = MclsStr.getCsvString("総合計", "")

                MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=R[-3]C+R[-1]C", ""))
                For index = 2 To CInt(rowcnt)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvNumber("=(R[-2]C)+SUM(R[-1]C[-" & index - 1 & "]:R[-1]C)", ""))
                Next

                For index = CInt(rowcnt) + 1 To CInt(syuukei)
                    MclsStr.addCsv(strCsv(range_cnt), MclsStr.getCsvString(DBNull.Value, ""))
                Next

                '明細行
                If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
                    GoTo RPT_DAT_BRANCH
                End If
                ' Only lngRec2Cnt advances, by 7. lngRecCnt is unchanged, so these blocks do not
                ' count in the Mod 144 test after the delivery loop.
                rPudtInf.lngRec2Cnt = rPudtInf.lngRec2Cnt + 7
                lrptDatNormal_DeliveryTotal_Meisai = True
            End If
        End If

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


    End Function

    ''' <summary>
    ''' Writes the single month-label line that precedes the first per-customer or per-delivery
    ''' block, and counts it as one line in lngRecCnt.
    ''' </summary>
    Private Function lrptDatNormal_header(ByRef rPudtInf As LU_RPTINFO) As Boolean
        Dim index As Integer
        Dim intTouki As Short

        intTouki = rPudtInf.strmonthfr

        'ヘッダー作成
        Dim strCsv(0) As String
        strCsv(0) = MclsStr.getCsvString("月", "")
        For index = intTouki To LINE_CNT_COL
            MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
            Next
        End If
        MclsStr.addCsv(strCsv(0), MclsStr.getCsvString("月次合計", ""))

        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1
        lrptDatNormal_header = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptDatHeader
    '機能           : 帳票データ部ヘッダ部処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatHeader(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Fills the title at row 1, column 2, the customer label at row 3, column 2, and the page
        ' name, in that order. Any failing report call returns False.
        Dim token As String
        Dim GradeToken As String
        Dim tmpstr As String
        Dim strCsv As String

        ' lselectRecords has already rewritten the end fields, so a start of 2023/4 shows '月別製品売上高
        ' ( 2023年 4月 ～ 2024年 03月 ) ', with the end month in two digits.
        strCsv = "月別製品売上高 ( " & rPudtInf.stryearfr & "年 " & rPudtInf.strmonthfr & "月 ～ " _
                       & rPudtInf.stryearto & "年 " & rPudtInf.strmonthto & "月 ) "
        '対象月セル設定
        If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, 1, 2, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        '開始得意先コード
        strCsv = "全得意先計"
        ' A blank trimmed CD_CUSTOMER gives the label '得意先計'; otherwise the code and name are
        ' joined by '-'. In the first group loop this runs before index 3 has opened MclsRs3, and
        ' in KOBETU_LOOP it reads the current customer.
        If (Trim(MclsDb.getStringValue(MclsRs3, "CD_CUSTOMER")) = "") Then
            token = "得意先計"

        Else
            token = MclsDb.getStringValue(MclsRs3, "CD_CUSTOMER") & "-" & MclsDb.getStringValue(MclsRs3, "NAME_CUSTOMER")

        End If
        If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, 3, 2, token) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        '優先度
        If (rPudtInf.strcdgrade = "1") Then
            GradeToken = "A"
        ElseIf (rPudtInf.strcdgrade = "2") Then
            GradeToken = "B"
        ElseIf (rPudtInf.strcdgrade = "3") Then
            GradeToken = "C"
        Else
            GradeToken = ""
        End If
        ' The page name is the prefix, the grade letter and the first 14 characters of the label.
        ' Grade '2' with a blank code gives '月別製品売上高_B_得意先計'.
        strCsv = "月別製品売上高_" & GradeToken & "_" & Left(token, 14)
        If (MclsRpt.putCmdPageName(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        lrptDatHeader = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:

    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptDatNormal_kazu
    '機能           : 帳票データ部標準データ部処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatNormal_kazu(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim cnt As Short
        Dim length As Short
        Dim intLoopCnt As Short
        Dim intTouki As Short
        Dim i As Integer
        Dim index As Integer
        Dim range_cnt As Integer

        '表題
        Dim strCsv(LINE_CNT_ROW) As String

        If (lselectRecords(rPudtInf, 8) = False) Then

            GoTo SELECT_BRANCH
        End If

        '得意先計
        intLoopCnt = 0

        intTouki = rPudtInf.strmonthfr

        For index = intTouki To LINE_CNT_COL
            MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
            Next
        End If

        intLoopCnt = intLoopCnt + 1

        Do Until (MclsDb.isEOF(MclsRs2) = True)

            ' Stops after 25 customer lines. intLoopCnt starts at 1, and at 26 the test 26 - 1 >=
            ' 25 jumps to SELECT_END, which keeps writes inside strCsv(25); any remaining rows are
            ' not listed.
            If (intLoopCnt - 1 >= LINE_CNT_ROW) Then
                GoTo SELECT_END
            End If

            length = 0
            ' Names whose lvcls_string.length is 40 or less are padded with spaces up to 40;
            ' longer names are kept whole.
            length = lvcls_string.length(MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER"))

            If length > 40 Then
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER")

            Else
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER") & Space(40 - length)

            End If

            For index = intTouki To LINE_CNT_COL
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "WEIGHT_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "WEIGHT_SALE" & index), ""))
                Next
            End If
           
            MclsDb.moveNext(MclsRs2)

            ' Each listed customer adds one line to lngRecCnt, so the four spacers, the month line
            ' and the list lines together make up the group's count before the blocks.
            rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

            rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1


            intLoopCnt = intLoopCnt + 1

        Loop

        'レコード出力

SELECT_END:
        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + cnt
        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        MclsDb.closeResultset(MclsRs2)


        lrptDatNormal_kazu = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


        Exit Function
SELECT_BRANCH:
    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptDatNormal_gaku
    '機能           : 帳票データ部標準データ部処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatNormal_gaku(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Same layout as lrptDatNormal_kazu, but with MONEY_SALE values. It reruns query 8 because
        ' the quantity list closed MclsRs2.
        Dim length As Short
        Dim intLoopCnt As Short
        Dim intTouki As Short
        Dim i As Integer
        Dim index As Integer
        Dim range_cnt As Integer

        '表題
        Dim strCsv(LINE_CNT_ROW) As String

        If (lselectRecords(rPudtInf, 8) = False) Then

            GoTo SELECT_BRANCH
        End If

        '得意先計
        intLoopCnt = 0

        intTouki = rPudtInf.strmonthfr

        For index = intTouki To LINE_CNT_COL
            MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
            Next
        End If

        intLoopCnt = intLoopCnt + 1


        Do Until (MclsDb.isEOF(MclsRs2) = True)

            If (intLoopCnt - 1 >= LINE_CNT_ROW) Then
                GoTo SELECT_END
            End If

            length = lvcls_string.length(MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER"))

            If length > 40 Then
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER")

            Else
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs2, "NAME_CUSTOMER") & Space(40 - length)

            End If
            For index = intTouki To LINE_CNT_COL
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs2, "MONEY_SALE" & index), ""))
                Next
            End If

            MclsDb.moveNext(MclsRs2)

            rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

            rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1
            intLoopCnt = intLoopCnt + 1

        Loop

        'レコード出力
SELECT_END:
        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        MclsDb.closeResultset(MclsRs2)

        lrptDatNormal_gaku = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


        Exit Function
SELECT_BRANCH:
    End Function

    ''' <summary>
    ''' Lists WEIGHT_SALE for each query 9 delivery row of the current MclsRs3 customer. It uses the
    ''' same month line, 40-wide names and 25-line cap as the customer lists.
    ''' </summary>
    Private Function lrptDatNormal_Deliverykazu(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim cnt As Short
        Dim length As Short
        Dim intLoopCnt As Short
        Dim intTouki As Short
        Dim i As Integer
        Dim index As Integer
        Dim range_cnt As Integer

        '表題
        Dim strCsv(LINE_CNT_ROW) As String

        If (lselectRecords(rPudtInf, 9) = False) Then
            GoTo SELECT_BRANCH
        End If

        '納品先計
        intLoopCnt = 0

        intTouki = rPudtInf.strmonthfr

        For index = intTouki To LINE_CNT_COL
            MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
            Next
        End If

        intLoopCnt = intLoopCnt + 1

        Do Until (MclsDb.isEOF(MclsRs5) = True)
            ' intLoopCnt > 25 stops at the same point as the customer lists' intLoopCnt - 1 >= 25,
            ' after 25 delivery lines.
            If (intLoopCnt > LINE_CNT_ROW) Then
                GoTo SELECT_END
            End If
            length = lvcls_string.length(MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY"))

            If length > 40 Then
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY")

            Else
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY") & Space(40 - length)

            End If

            For index = intTouki To LINE_CNT_COL
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs5, "WEIGHT_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs5, "WEIGHT_SALE" & index), ""))
                Next
            End If
            MclsDb.moveNext(MclsRs5)

            rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

            rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1
            intLoopCnt = intLoopCnt + 1

        Loop


        'レコード出力
SELECT_END:
        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + cnt
        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        MclsDb.closeResultset(MclsRs5)

        lrptDatNormal_Deliverykazu = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


        Exit Function
SELECT_BRANCH:
    End Function

    ''' <summary>
    ''' Amount version of lrptDatNormal_Deliverykazu. Leaving the loop with Exit Do reaches the same
    ''' putDatLineArray call that the jump to SELECT_END reaches there.
    ''' </summary>
    Private Function lrptDatNormal_Deliverygaku(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim length As Short
        Dim intLoopCnt As Short
        Dim intTouki As Short
        Dim i As Integer
        Dim index As Integer
        Dim range_cnt As Integer


        '表題
        Dim strCsv(LINE_CNT_ROW) As String

        If (lselectRecords(rPudtInf, 9) = False) Then
            GoTo SELECT_BRANCH
        End If

        '納品先計
        intLoopCnt = 0

        intTouki = rPudtInf.strmonthfr

        For index = intTouki To LINE_CNT_COL
            MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(index, ""))
            Next
        End If

        intLoopCnt = intLoopCnt + 1

        Do Until (MclsDb.isEOF(MclsRs5) = True)
            If (intLoopCnt > LINE_CNT_ROW) Then
                Exit Do
            End If

            length = lvcls_string.length(MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY"))

            If length > 40 Then
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY")

            Else
                strCsv(intLoopCnt) = MclsDb.getStringValue(MclsRs5, "NAME_DERIVERY") & Space(40 - length)

            End If

            For index = intTouki To LINE_CNT_COL
                MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs5, "MONEY_SALE" & index), ""))
            Next
            If intTouki <> 1 Then
                For index = 1 To intTouki - 1
                    MclsStr.addCsv(strCsv(intLoopCnt), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs5, "MONEY_SALE" & index), ""))
                Next
            End If

            MclsDb.moveNext(MclsRs5)

            rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

            rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1
            intLoopCnt = intLoopCnt + 1

        Loop
        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If

        MclsDb.closeResultset(MclsRs5)

        lrptDatNormal_Deliverygaku = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


        Exit Function
SELECT_BRANCH:
    End Function

    ''' <summary>
    ''' Opens the per-customer group for the current MclsRs3 customer. It writes the same eleven
    ''' lines as lrptDatNormalTotal, taking monthly values from the current row of query 4 and
    ''' cumulative figures from query 7, and places '納品先合計' in column 1 at lngMeiStartRow + 1.
    ''' </summary>
    Private Function lrptDatNormalKobetu(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim i As Integer
        Dim index As Integer
        Dim ZenzanTaxTotal As Double
        Dim ZenzanKinTotal As Integer
        Dim kinGaku As Integer
        Dim taxGaku As Integer
        Dim nyukinGaku As Integer
        Dim tyoseiGaku As Integer
        Dim range_cnt As Integer

        Dim nokori As Integer

        Dim kinTotal As Double
        Dim taxTotal As Double
        Dim chouseiTotal As Double
        Dim nyukinTotal As Double

        '表題
        Dim strCsv(10) As String

        index = 0

        nyukinTotal = 0
        taxTotal = 0
        chouseiTotal = 0
        kinTotal = 0

        '累計計
        If (lselectRecords(rPudtInf, 7) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        ' MclsRs7 and MclsRs4 are closed on the success path, and again at RPT_DAT_BRANCH for the
        ' failure exits.
        If (lselectRecords(rPudtInf, 4) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        ' Sums the same four fields as the overall block, here over this customer's index 7 rows.
        Do Until (MclsDb.isEOF(MclsRs7) = True)
            kinTotal = kinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_SALE"))
            taxTotal = taxTotal + Val(MclsDb.getStringValue(MclsRs7, "TAX"))
            nyukinTotal = nyukinTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT"))
            chouseiTotal = chouseiTotal + Val(MclsDb.getStringValue(MclsRs7, "MONEY_DEPOSIT_ADJUST"))
            MclsDb.moveNext(MclsRs7)
            i = i + 1
        Loop
        MclsDb.closeResultset(MclsRs7)

        If (MclsRpt.putCmdSetValue(rPudtInf.udtRpt, _
                                   rPudtInf.lngMeiStartRow + 1, _
                                   1, _
                                   "納品先合計") = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        Dim rowcnt As String
        Dim syuukei As String
        rowcnt = LINE_CNT_COL
        syuukei = LINE_CNT_COL
        Dim intTouki As Short

        intTouki = rPudtInf.strmonthfr

        'ヘッダー作成
        strCsv(0) = MclsStr.getCsvString("月", "")
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(0), MclsStr.getCsvNumber(index, ""))
            Next
        End If
        MclsStr.addCsv(strCsv(0), MclsStr.getCsvString("月次合計", ""))

        strCsv(1) = MclsStr.getCsvString("単価", "")
        For index = intTouki To rowcnt
            ' Reads only the current MclsRs4 row, which is never advanced. Its values fill every
            ' month column of this block.
            MclsStr.addCsv(strCsv(1), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "UNIT_PRICE_SALE" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(1), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "UNIT_PRICE_SALE" & index), ""))
            Next
        End If

        strCsv(2) = MclsStr.getCsvString("数量", "")

        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "WEIGHT_SALE" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "WEIGHT_SALE" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(2), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))
        strCsv(3) = MclsStr.getCsvString("累計", "")

        MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(3), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        '計の列に数式の代入  
        MclsStr.addCsv(strCsv(3), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))
        kinGaku = 0

        '金額
        strCsv(4) = MclsStr.getCsvString("金額", "")
        kinGaku = Val(MclsDb.getStringValue(MclsRs4, "MONEY_SALE" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "MONEY_SALE" & index), ""))
        Next
        If intTouki <> 1 Then

            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "MONEY_SALE" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(4), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))


        strCsv(5) = MclsStr.getCsvString("累計", "")

        MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=R[-1]C+RC[-1]", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(5), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        MclsStr.addCsv(strCsv(5), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

        taxGaku = 0
        '消費税集計
        strCsv(6) = MclsStr.getCsvString("消費税", "")

        taxGaku = Val(MclsDb.getStringValue(MclsRs4, "TAX" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "TAX" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "TAX" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(6), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        strCsv(7) = MclsStr.getCsvString("総合計", "")

        MclsStr.addCsv(strCsv(7), MclsStr.getCsvNumber("=R[-3]C+R[-1]C", ""))
        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(7), MclsStr.getCsvNumber("=(R[-2]C)+SUM(R[-1]C[-" & index - 1 & "]:R[-1]C)", ""))
        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(7), MclsStr.getCsvString(DBNull.Value, ""))
        Next
        nyukinGaku = 0

        '入金額
        strCsv(8) = MclsStr.getCsvString("入金額", "")

        nyukinGaku = Val(MclsDb.getStringValue(MclsRs4, "MONEY_DEPOSIT" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "MONEY_DEPOSIT" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "MONEY_DEPOSIT" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(8), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        tyoseiGaku = 0

        strCsv(9) = MclsStr.getCsvString("調整", "")


        tyoseiGaku = Val(MclsDb.getStringValue(MclsRs4, "ADJUST" & intTouki))
        For index = intTouki To rowcnt
            MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "ADJUST" & index), ""))
        Next
        If intTouki <> 1 Then
            For index = 1 To intTouki - 1
                MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs4, "ADJUST" & index), ""))
            Next
        End If
        MclsStr.addCsv(strCsv(9), MclsStr.getCsvNumber("=SUM(RC[-12]:RC[-1]", ""))

        '差引残高（当月、当月累計）
        ZenzanKinTotal = kinGaku + taxGaku + tyoseiGaku - nyukinGaku
        ZenzanTaxTotal = kinTotal + taxTotal + chouseiTotal - nyukinTotal

        strCsv(10) = MclsStr.getCsvString("差引残高", "")

        MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber(Truncate(ZenzanKinTotal + ZenzanTaxTotal / 1000), ""))

        For index = 2 To CInt(rowcnt)
            MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber("=R[-6]C+R[-4]C+RC[-1]+R[-1]C-R[-2]C", ""))

        Next

        For index = CInt(rowcnt) + 1 To CInt(syuukei)
            MclsStr.addCsv(strCsv(10), MclsStr.getCsvString(DBNull.Value, ""))
        Next

        MclsStr.addCsv(strCsv(10), MclsStr.getCsvNumber("=RC[-" & 15 - Val(rowcnt) - 2 & "]", ""))

        '明細行
        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        '線を引く
        If (MclsRpt.putCmdSetBorder(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow + 1, 1, rPudtInf.lngMeiStartRow + 10, 2, "111100", _
        -4142, -4138, -4105) = False) Then
            GoTo RPT_DAT_BRANCH
        End If


        rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 1

        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 10

        ' Closing MclsRs4 here, after its last read, keeps the next customer's index 4 open from
        ' starting on a resultset that is still open.
        MclsDb.closeResultset(MclsRs4)


        lrptDatNormalKobetu = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:
        MclsDb.closeResultset(MclsRs7)
        MclsDb.closeResultset(MclsRs4)


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptDatSpace
    '機能           : 帳票データ部空白処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptDatSpace(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Writes a line from a single empty element to act as a blank spacer, and counts it as one
        ' line in lngRecCnt.
        Dim strCsv(0) As String

        If (MclsRpt.putDatLineArray(rPudtInf.udtRpt, strCsv) = False) Then
            GoTo RPT_DAT_BRANCH
        End If
        rPudtInf.lngRecCnt = rPudtInf.lngRecCnt + 1
        lrptDatSpace = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_DAT_BRANCH:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptOpenGroup
    '機能           : 帳票改ページごとの前処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptOpenGroup(ByRef rPudtInf As LU_RPTINFO) As Boolean

        '出力ファイルのオープン
        If (MclsRpt.openDat(rPudtInf.udtRpt) = False) Then
            ' openDat runs once per group and closeDat runs in lrptCloseGroup, so each group is
            ' its own open and close pair. A failure here makes lprintReport abandon the run.
            GoTo OPEN_GROUP_END
        End If

        '改ページ
        If (MclsRpt.putCmdNewPage(rPudtInf.udtRpt, rPudtInf.strPage) = False) Then
            GoTo OPEN_GROUP_END
        End If

        'レイアウト定義読込
        If (MclsRpt.putCmdImport(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartCol) = False) Then

            GoTo OPEN_GROUP_END
        End If

        If (lrptDatHeader(rPudtInf) = False) Then
            GoTo OPEN_GROUP_END
        End If
        ' The counters are cleared only after the new page, the layout import and the header have
        ' all succeeded, so every group's line offsets start at zero.
        rPudtInf.lngRecCnt = 0
        rPudtInf.lngRec2Cnt = 0
        rPudtInf.lngRecCntPerPage = 0

        lrptOpenGroup = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
OPEN_GROUP_END:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptCloseGroup
    '機能           : 帳票改ページごとの後処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptCloseGroup(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim lngRecLine As Integer
        Dim lngPageCnt As Integer

        lngRecLine = Int(rPudtInf.lngMeiRowSize / rPudtInf.lngMeiLineSize)
        lngPageCnt = 1 + Int((rPudtInf.lngRecCnt) / lngRecLine)


        ' Passes four row and column pairs offset from lngMeiStartRow: +15, +31, +32 and +52, all
        ' in column 1. If this fails, closeDat is skipped and the function returns False.
        If (MclsRpt.putCmdFormatSpecial(rPudtInf.udtRpt, _
                                        rPudtInf.lngMeiStartRow + 15, 1, _
                                        rPudtInf.lngMeiStartRow + 31, 1, _
                                        rPudtInf.lngMeiStartRow + 32, 1, _
                                        rPudtInf.lngMeiStartRow + 52, 1) = False) Then
            GoTo CLOSE_GROUP_END
        End If
        '出力ファイルのクローズ
        MclsRpt.closeDat(rPudtInf.udtRpt)

        lrptCloseGroup = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
CLOSE_GROUP_END:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptRunOutput
    '機能           : 帳票出力処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptRunOutput(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Called once, after every group has been closed, and only when the mode is "0".
        If (MclsRpt.doPrint(rPudtInf.udtRpt) = False) Then

            GoTo RPT_RUN_BRANCH
        End If

        lrptRunOutput = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_RUN_BRANCH:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lrptRunPreview
    '機能           : 帳票プレビュー処理
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lrptRunPreview(ByRef rPudtInf As LU_RPTINFO) As Boolean

        If (MclsRpt.doPreview(rPudtInf.udtRpt) = False) Then
            GoTo RPT_RUN_BRANCH
        End If

        lrptRunPreview = True

        '-----------------------------------------------------------------------------
        ' 終了
        '-----------------------------------------------------------------------------
RPT_RUN_BRANCH:


    End Function

    '-----------------------------------------------------------------------------
    '関数名         : lprintReport
    '機能           : 帳票出力
    '引数           : rPudtInf - （I/O) 帳票情報
    '戻り値         : 成功:true,失敗:false
    '備考           :
    '-----------------------------------------------------------------------------
    Private Function lprintReport(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim lngBreakKey As Integer              'ブレイクキー(コード）
        Dim strBreakVal As String               'ブレイクキー(名前）
        Dim strPrevKey As String                'ブレイクキー(前）
        Dim strFuyouSyouhinKaisiKbn As String
        Dim sizeofname As Integer
        Dim lngVal As Integer
        Dim lngFlg As Integer
        Dim strCnt As Integer
        Dim index As Short

        Dim intLoopCnt As Integer
        Dim strCsv(0) As String


        ' Index 1 fills MclsRs1. An empty result shows the no-data warning and skips to
        ' PRINT_END3, so the function returns True with lngRet at 0.
        If (lselectRecords(rPudtInf, 1) = False) Then
            GoTo PRINT_BRANCH
        End If

        '対象データなし
        If (MclsDb.isEOF(MclsRs1) = True) Then
            lsetStateNoData(rPudtInf)
            GoTo PRINT_END3
        End If

        'レポート情報初期設定
        If (MclsRpt.initReport(rPudtInf.udtRpt, MC_PID_NAME) = False) Then
            GoTo PRINT_BRANCH
        End If


        '対象データあり
        strPrevKey = ""
        ' Jumping to PRINT_END turns the labelled block into a while loop over MclsRs1: the EOF
        ' test there decides whether PRINT_LOOP runs, and it has already passed once above.
        GoTo PRINT_END

PRINT_LOOP:

        '初期処理
        If (lrptInit(rPudtInf) = False) Then
            ' lrptInit runs only in this loop. KOBETU_LOOP reuses the strPage and ranges stored
            ' here, which are always present because this loop runs at least once after the EOF
            ' check above.
            GoTo PRINT_BRANCH
        End If

        '開く
        If (lrptOpenGroup(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If

        '書式指定
        If (MclsRpt.putCmdFormatNormal(rPudtInf.udtRpt, rPudtInf.lngHedStartRow, rPudtInf.lngHedEndRow, _
                                       rPudtInf.lngMeiStartRow, rPudtInf.lngMeiEndRow) = False) Then
            GoTo PRINT_BRANCH
        End If
      

        'データ
        If (lrptDatNormalTotal(rPudtInf) = False) Then
            ' Reads the current MclsRs1 row, so MclsRs1 must not move until this group is
            ' finished.
            GoTo PRINT_BRANCH
        End If

        '-----------------------------------------------------------------------------
        '月別合計、得意先合計一覧表分　Start
        '-----------------------------------------------------------------------------
        '若干余白を設ける

        For index = 0 To 3
            ' Four blank lines separate the blocks. Their return values are not checked.
            lrptDatSpace(rPudtInf)
        Next index

        '得意先データ
        If (lrptDatNormal_kazu(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If
        MclsDb.closeResultset(MclsRs2)


        '若干余白を設ける

        For index = 0 To 3
            lrptDatSpace(rPudtInf)
        Next index

        '得意先データ
        If (lrptDatNormal_gaku(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If
        MclsDb.closeResultset(MclsRs2)

        '空白行を出力する

        For index = 0 To rPudtInf.lngMei2StartRow - 77

            ' Writes lngMei2StartRow - 76 blank lines: 24 when mei3 starts at row 100, and none
            ' when it starts before row 77.
            lrptDatSpace(rPudtInf)

        Next

        If (lselectRecords(rPudtInf, 2) = False) Then
            GoTo PRINT_BRANCH
        End If
        intLoopCnt = 0
        Do Until (MclsDb.isEOF(MclsRs2) = True)

            ' The month label line is written once, ahead of the first customer block.
            If intLoopCnt = 0 Then
                If (lrptDatNormal_header(rPudtInf) = False) Then
                    GoTo PRINT_BRANCH
                End If
            End If

            If (lrptDatNormalTotal_Meisai(rPudtInf) = False) Then
                GoTo PRINT_BRANCH
            End If

            If intLoopCnt = 0 Then
                ' The first block's range starts at lngMei2StartRow, 11 rows covering the label
                ' line, and is paired with lngMeiStartRow to +10. The other rows are listed with
                ' those after it.
                If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + (intLoopCnt * 10), rPudtInf.lngMei2StartRow + 10 + intLoopCnt * 10, rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartRow + 10) = False) Then
                    GoTo PRINT_BRANCH
                End If
            Else
                ' Later blocks start one row in. Block k covers lngMei2StartRow + 1 + 10k to + 10
                ' + 10k, so k = 2 gives +21 to +30, matching the 10 lines each block adds.
                If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 10), rPudtInf.lngMei2StartRow + 10 + intLoopCnt * 10, rPudtInf.lngMeiStartRow + 1, rPudtInf.lngMeiStartRow + 10) = False) Then
                    GoTo PRINT_BRANCH
                End If
            End If
            intLoopCnt = intLoopCnt + 1
            MclsDb.moveNext(MclsRs2)
        Loop

        MclsDb.closeResultset(MclsRs2)

        ' MclsRs1 advances only after the whole group is written, because lrptDatNormalTotal read
        ' its current row at the start of this pass.
        MclsDb.moveNext(MclsRs1)

        ' The sum's Mod 144 is zero when the rows end on a 144-row boundary. Or evaluates both
        ' sides.
        If (intLoopCnt <= 2 Or ((rPudtInf.lngRecCnt + rPudtInf.lngMeiStartRow) Mod 144) <> 0) Then
            ' The trailing range starts one row past the last block. With three blocks it is
            ' lngMei2StartRow + 31 to + 44, paired with rows 100 to 114.
            If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 10), rPudtInf.lngMei2StartRow + 14 + intLoopCnt * 10, 100, 114) = False) Then
                GoTo PRINT_BRANCH
            End If
        End If


        If (lrptCloseGroup(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If

        'レコード出力           

PRINT_END:

        If (MclsDb.isEOF(MclsRs1) = False) Then
            GoTo PRINT_LOOP
        End If
        ' Closed here so that KOBETU_LOOP can reuse MclsRs1 for the index 6 product rows.
        MclsDb.closeResultset(MclsRs1)

        '-----------------------------------------------------------------------------
        '月別合計、得意先合計一覧表分　END
        '-----------------------------------------------------------------------------
        If (lselectRecords(rPudtInf, 3) = False) Then
            GoTo PRINT_BRANCH
        End If

        strPrevKey = ""
        ' The same while-loop pattern, now over MclsRs3, which was just opened with index 3. With
        ' no customers the body never runs, and control goes straight to print or preview.
        GoTo PRINT_END2

KOBETU_LOOP:

        '開く
        If (lrptOpenGroup(rPudtInf) = False) Then
            ' There is no lrptInit call in this loop. The page name and ranges from the first loop
            ' are reused, while lrptOpenGroup resets the line counters.
            GoTo PRINT_BRANCH
        End If

        '書式指定
        If (MclsRpt.putCmdFormatNormal(rPudtInf.udtRpt, rPudtInf.lngHedStartRow, rPudtInf.lngHedEndRow, _
                                       rPudtInf.lngMeiStartRow, rPudtInf.lngMeiEndRow) = False) Then
            GoTo PRINT_BRANCH
        End If

        'データ
        If (lrptDatNormalKobetu(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If
        '若干余白を設ける
        For index = 0 To 3
            lrptDatSpace(rPudtInf)
        Next index
        '納品先データ

        If (lrptDatNormal_Deliverykazu(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If
        '若干余白を設ける
        For index = 0 To 3
            lrptDatSpace(rPudtInf)
        Next index
        '納品先データ

        If (lrptDatNormal_Deliverygaku(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If
        '空白行を出力する
        For index = 0 To rPudtInf.lngMei2StartRow - 77

            ' The same spacer count as in the first loop, lngMei2StartRow - 76 lines, so the
            ' seven-line blocks start below the lists.
            lrptDatSpace(rPudtInf)

        Next
        ' Index 5 lists the deliveries of the current MclsRs3 customer in MclsRs5. Each row gets a
        ' total block and then its product blocks.
        If (lselectRecords(rPudtInf, 5) = False) Then
            GoTo PRINT_BRANCH
        End If
        intLoopCnt = 0
        Dim count As Integer
        ' count tracks how many delivery rows this customer had, and feeds the trailing-format
        ' test after the loop.
        count = 0
        Do Until (MclsDb.isEOF(MclsRs5) = True)
            If intLoopCnt = 0 Then
                If (lrptDatNormal_header(rPudtInf) = False) Then
                    GoTo PRINT_BRANCH
                End If
            End If
            If (lrptDatNormal_DeliveryTotal_Meisai(rPudtInf, MclsRs5) = False) Then
                GoTo PRINT_BRANCH
            End If
            If intLoopCnt = 0 Then
                ' The first delivery block is formatted from lngMei2StartRow, paired with
                ' lngMeiStartRow to +7.
                If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow, rPudtInf.lngMei2StartRow + 7, rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartRow + 7) = False) Then
                    GoTo PRINT_BRANCH
                End If
            Else
                ' Later blocks start one row in, 7 rows each: for k = 2 the range is
                ' lngMei2StartRow + 15 to + 21.
                If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7), rPudtInf.lngMei2StartRow + 7 + intLoopCnt * 7, rPudtInf.lngMeiStartRow + 1, rPudtInf.lngMeiStartRow + 7) = False) Then
                    GoTo PRINT_BRANCH
                End If
            End If
            ' Covers columns 1 to 2 of the block just written, paired with rows lngMeiStartRow +
            ' 15 to + 21.
            If (MclsRpt.putCmdFormatSpecial(rPudtInf.udtRpt, _
                                            rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7), 1, _
                                            rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7) + 6, 2, _
                                            rPudtInf.lngMeiStartRow + 15, 1, _
                                            rPudtInf.lngMeiStartRow + 15 + 6, 2) = False) Then
                GoTo PRINT_BRANCH
            End If
            intLoopCnt = intLoopCnt + 1
            ' Index 6 has to run here, before MclsRs5 moves, because it takes both codes from the
            ' current delivery row. Its product rows replace MclsRs1.
            If (lselectRecords(rPudtInf, 6) = False) Then
                GoTo PRINT_BRANCH
            End If

            Do Until (MclsDb.isEOF(MclsRs1) = True)
                ' For product blocks the format calls come before the block's data. They use
                ' intLoopCnt already advanced past the previous block, and their source rows are
                ' lngMeiStartRow + 22 to + 28.
                If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7), rPudtInf.lngMei2StartRow + 7 + intLoopCnt * 7, rPudtInf.lngMeiStartRow + 1, rPudtInf.lngMeiStartRow + 7) = False) Then
                    GoTo PRINT_BRANCH
                End If
                If (MclsRpt.putCmdFormatSpecial(rPudtInf.udtRpt, _
                                               rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7), 1, _
                                               rPudtInf.lngMei2StartRow + 7 + (intLoopCnt * 7), 2, _
                                               rPudtInf.lngMeiStartRow + 22, 1, _
                                               rPudtInf.lngMeiStartRow + 22 + 6, 2) = False) Then
                    GoTo PRINT_BRANCH
                End If
                If (lrptDatNormal_DeliveryTotal_Meisai(rPudtInf, MclsRs1) = False) Then
                    GoTo PRINT_BRANCH
                End If
                intLoopCnt = intLoopCnt + 1
                ' intLoopCnt runs across deliveries and products alike, so every seven-line block
                ' of this customer gets its own k, in the order the blocks are written.
                MclsDb.moveNext(MclsRs1)
            Loop
            MclsDb.closeResultset(MclsRs1)
            count = count + 1

            MclsDb.moveNext(MclsRs5)
        Loop
        ' The trailing range is formatted when the customer had exactly one delivery, or when
        ' lngRecCnt plus lngMeiStartRow is not a multiple of 144. The seven-line blocks add
        ' nothing to lngRecCnt, so only the opening block, the spacers and the list lines drive
        ' this test.
        If (count = 1 Or ((rPudtInf.lngRecCnt + rPudtInf.lngMeiStartRow) Mod 144) <> 0) Then
            ' The range starts one row past the last seven-line block and runs 14 rows, paired
            ' with lngMei2StartRow + 25 to + 40.
            If (MclsRpt.putCmdFormatSpecialRow(rPudtInf.udtRpt, rPudtInf.lngMei2StartRow + 1 + (intLoopCnt * 7), rPudtInf.lngMei2StartRow + 14 + intLoopCnt * 7, rPudtInf.lngMei2StartRow + 25, rPudtInf.lngMei2StartRow + 40) = False) Then
                GoTo PRINT_BRANCH
            End If
        End If
        MclsDb.closeResultset(MclsRs5)
        ' MclsRs3 moves only after every query for this customer has run, since indices 4, 5, 7
        ' and 9 and the header read its current row.
        MclsDb.moveNext(MclsRs3)

        If (lrptCloseGroup(rPudtInf) = False) Then
            GoTo PRINT_BRANCH
        End If

        'レコード出力           
PRINT_END2:
        If (MclsDb.isEOF(MclsRs3) = False) Then
            GoTo KOBETU_LOOP
        End If
        MclsDb.closeResultset(MclsRs3)

        '出力モードによる分岐
        Select Case rPudtInf.strPrintMode
            ' Mode "0" prints and mode "1" previews. Any other mode writes the report data without
            ' either, and still ends as success.
            Case "0"
                'プリンタ出力
                If (lrptRunOutput(rPudtInf) = False) Then
                    GoTo PRINT_BRANCH
                End If
            Case "1"
                'プレビュー
                If (lrptRunPreview(rPudtInf) = False) Then
                    GoTo PRINT_BRANCH
                End If
        End Select

        Call lsetStateSuccess(rPudtInf)

PRINT_END3:
        Call lrptTerm(rPudtInf)

        ' The success and no-data paths both return True. Callers can tell them apart only through
        ' lngRet.
        lprintReport = True
        Exit Function

' Failure exits return False, leaving lngRet at -1, after closing the resultsets and the report.
PRINT_BRANCH:
        MclsDb.closeResultset(MclsRs1)
        MclsDb.closeResultset(MclsRs2)
        MclsDb.closeResultset(MclsRs3)
        MclsDb.closeResultset(MclsRs5)
        Call lrptTerm(rPudtInf)
        Exit Function
    End Function

    '-----------------------------------------------------------------------------
    '関数名         : Main
    '機能           : 帳票処理のメイン処理
    '引数           : なし
    '戻り値         : なし
    '備考           :
    '-----------------------------------------------------------------------------
    Public Sub Main()
        ' Lives for this call only. It is passed ByRef everywhere, so every helper updates the
        ' same structure.
        Dim udtRptInfo As LU_RPTINFO                    '帳票情報

        udtRptInfo.Initialize()

        '初期処理
        If (linit(udtRptInfo, Command()) = False) Then
            ' Command() returns the command line as one string for linit to split. If linit fails,
            ' lprintReport is skipped.
            GoTo MAIN_END
        End If

        '帳票出力
        If (lprintReport(udtRptInfo) = False) Then
            GoTo MAIN_END
        End If

' Reached after both linit and lprintReport return, so lterm runs after a failed connect as well
' as after a finished report.
MAIN_END:
        '終了処理
        Call lterm(udtRptInfo)

    End Sub

End Module
