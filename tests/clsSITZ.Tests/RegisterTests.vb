Imports SITZ = clsSITZ.ClsSITZ

''' <summary>Registering purchase slips, also in the caller's transaction, and deleting them.</summary>
Public Class RegisterTests
    Inherits SlipTest

    <Fact>
    Public Sub Register_with_MATE_2_writes_every_part()
        Settings(2)
        Ins("SYOHN", "KAISYA,TENPO,CD,NM,ZKOSU", 1, 10, JAN2, "旧名", 1D)
        Ins("HINBAN", "KAISYA,MAKER,HINBAN,NM", 1, 20, "HB-2", "旧名")
        Ins("TAGTR", "KAISYA,S_DATE,TENPO,DENPNO,KUBN,SIIRE,DENP,SEQ,GYO,MGYO,KOSU", 1, 20261201, 10, 36, 1, 300, 777, 42, 2, 0, 9D)
        Ins("HACYU", "KAISYA,S_DATE,TENPO,SIIRE,DENP,GYO", 1, 20261120, 10, 300, 55, 1)
        Dim l1 = Line(JAN1, 3, 100)
        l1.intJAN_Flag = 2 : l1.intHINBAN_Flag = 2 : l1.strHINBAN = "HB-1" : l1.intTAG_Flag = 2 : l1.decTAGKOSU = 3
        l1.intHDenp = 55 : l1.intHSDate = 20261120 : l1.intHTenpo = 10 : l1.intHSiire = 300 : l1.intHGyo = 1
        l1.intHSIKosu = 3 : l1.intHSIDate = 20261201
        l1.intNFLAG = 1 : l1.decNNDKIN = 90
        Dim l2 = Line(JAN2, 2, 150)
        l2.intJAN_Flag = 1 : l2.intHINBAN_Flag = 1 : l2.strHINBAN = "HB-2" : l2.intTAG_Flag = 1 : l2.decTAGKOSU = 2
        Slip(1, l1, l2)
        Dim md As SITZ.Data_D
        md.intLine = 1 : md.lngJAN = JAN1 : md.intOutTenpo = 11 : md.intKosu = 2
        Dim mb = Line(JAN3, 1, 50)
        mb.intLine = 2
        With mobjSITZ
            ' Element 0 stays empty because these arrays are read from index 1 up to their Max
            ' count.
            .mudtMD = {Nothing, md}
            .mintMD_udt_Max = 1
            .mudtMB = {Nothing, mb}
            .mintMB_udt_Max = 1
            Assert.True(.FncSITZ_Insert_Syori())
            ' SIRTZ code 999 held 41, and the slip takes 42.
            Assert.Equal(42, .mudtKey.intSEQ)
        End With

        Assert.Equal({"1/0/3", "2/0/2", "2/2/1"}, Rows("SELECT GYO, MKUBN, KOSU FROM SITZM WHERE SEQ = 42 ORDER BY GYO, MKUBN").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{CInt(r(2))}"))
        Assert.Equal({1D, 90D}, {CDec(Scalar("SELECT GYO FROM SITZN")), CDec(Scalar("SELECT NNDKIN FROM SITZN"))})
        ' The total row has GYO 999 and TDKEI 600, which is 3*100 + 2*150. The extra line's 50 is
        ' not included.
        Assert.Equal({999D, 600D}, Rows("SELECT GYO, TDKEI FROM SITZT WHERE SEQ = 42")(0).ItemArray.Select(Function(o) CDec(o)))
        ' There are two print rows, one for each main line, and both have PR_SEQ 8, one past SIRTZ
        ' 888's 7.
        Assert.Equal({8D, 8D}, Nums("SELECT PR_SEQ FROM SIPRM WHERE PR_MODE = 1 AND PR_TYPE = 1"))
        Assert.Equal({8D}, Nums("SELECT PR_SEQ FROM SIPRT WHERE PR_MODE = 1"))
        Assert.Equal({3D, 20261201D, JAN1}, Rows("SELECT SIKOSU, SIDATE, JAN FROM HACYU")(0).ItemArray.Select(Function(o) CDec(o)))

        Dim p1 = Rows("SELECT MENKUBN, KINKYU, URITAX, ZKOSU, SIDATE, NM FROM SYOHN WHERE CD = :P0", JAN1)(0)
        ' JAN1 gets a new product row. MENKUBN 3 comes from BUMON 5, the stock is 3, and SIDATE is
        ' the slip date.
        Assert.Equal({3D, 2D, 9D, 3D, 20261201D}, p1.ItemArray.Take(5).Select(Function(o) CDec(o)))
        Dim p2 = Rows("SELECT ZKOSU, DKIN, NM FROM SYOHN WHERE CD = :P0", JAN2)(0)
        ' JAN2's stock is 1 + 2 = 3. Its price and name are overwritten with the line's values,
        ' and "商品28" comes from Line.
        Assert.Equal({3D, 150D}, {CDec(p2(0)), CDec(p2(1))})
        Assert.Equal("商品28", CStr(p2(2)))
        Assert.Equal(2, Rows("SELECT * FROM SSYOHN").Count)
        Assert.Equal({"HB-1/商品11", "HB-2/商品28"}, Rows("SELECT HINBAN, NM FROM HINBAN ORDER BY HINBAN").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}"))
        Assert.Equal({"1/3", "2/2"}, Rows("SELECT GYO, KOSU FROM TAGTR ORDER BY GYO").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{CInt(r(1))}"))
        Assert.Equal({"1/42/11/2"}, Rows("SELECT GYO, DENP, OUTTENPO, KOSU FROM BUNPAI").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{r(2)}/{r(3)}"))
        Assert.Equal({100D, 150D}, Nums("SELECT DKIN FROM LASTSIIRE ORDER BY JAN"))
        Assert.Contains("件追加登録しました", LogText())
    End Sub

    <Fact>
    Public Sub Register_with_MATE_0_moves_stock_only_with_SNAME_999_25_and_cuts_names_to_10_bytes()
        ' MATE 0 moves stock only because of the SNAME row 999/25 with VALUE1 1.
        Settings(0)
        Ins("SNAME", "KAISYA,MAIN,SUB,VALUE1", 1, 999, 25, 1D)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN1)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN3)
        Dim l1 = Line(JAN1, 4, 100)
        l1.intHINBAN_Flag = 2 : l1.strHINBAN = "HB-1" : l1.intTAG_Flag = 2
        ' Names are cut to 10 bytes, with each wide character counted as 2. "aあいうえおか" keeps 1+4*2
        ' = 9 bytes because the next character would make 11, and "あいうえおか" keeps 5 characters,
        ' exactly 10 bytes.
        l1.strCOLONAME = "aあいうえおか" : l1.strSIZENAME = "あいうえおか"
        Slip(1, l1)
        Dim mb = Line(JAN3, 1, 50)
        mb.intLine = 1
        mobjSITZ.mudtMB = {Nothing, mb}
        mobjSITZ.mintMB_udt_Max = 1
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        ' JAN3 gets its 1 piece from the extra line alone.
        Assert.Equal({4D, 1D}, {Stock(10, JAN1), Stock(10, JAN3)})
        ' Under MATE 0, flags 2 write neither tag nor HINBAN rows.
        Assert.Equal(0, Rows("SELECT * FROM TAGTR").Count + Rows("SELECT * FROM HINBAN").Count)
        ' Line sets no KKEI, yet the row holds 400, which is 4*100.
        Assert.Equal(400D, CDec(Scalar("SELECT KKEI FROM SITZM WHERE MKUBN = 0")))
        Assert.Equal("aあいうえ/あいうえお", String.Join("/", Rows("SELECT COLOR, SSIZE FROM SITZM WHERE MKUBN = 0")(0).ItemArray))
    End Sub

    <Fact>
    Public Sub Register_fails_before_writing_when_the_department_is_missing()
        Settings(2)
        Dim l1 = Line(JAN1, 1, 100)
        ' Settings creates only BUMON 5, so department 6 is missing.
        l1.intJAN_Flag = 2 : l1.intBUMON = 6
        Slip(1, l1)
        Assert.False(mobjSITZ.FncSITZ_Insert_Syori())
        ' No table is touched, so the check runs before any write.
        Assert.Equal(0, Rows("SELECT * FROM SITZM").Count + Rows("SELECT * FROM SITZT").Count + Rows("SELECT * FROM SYOHN").Count)
    End Sub

    <Fact>
    Public Sub Register_without_commit_leaves_the_transaction_to_the_caller()
        Settings(2)
        Slip(1, Line(JAN1, 1, 100))
        ' With False, registration writes without committing, so the caller's rollback below
        ' undoes everything.
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori(False))
        mobjSITZ.mtrnOracle.Rollback()
        Assert.Equal(0, Rows("SELECT * FROM SITZM").Count + Rows("SELECT * FROM SITZT").Count)
    End Sub

    <Fact>
    Public Sub Register_inside_the_callers_transaction()
        Settings(2)
        With mobjSITZ
            ' The object is initialised and then a transaction is opened on the shared connection.
            ' Both writes below join it, and only the commit at the end keeps them.
            .Sub初期設定()
            .mtrnOracle = mcnn.BeginTransaction()
            Slip(1, Line(JAN1, 1, 100), Line(JAN2, 2, 100))
            ' Here the caller supplies the SEQ, 77.
            Assert.True(.FncSITZ_Insert_NonCmmit(77))
            Slip(11, Line(JAN2, 5, 10))
            ' For the second call the caller sets both SEQ and line number, which gives 78/3.
            .mudtKey.intSEQ = 78
            .mudtM(1).intGYO = 3
            Assert.True(.FncKAKUDOUP_Insert_Syori())
            .mtrnOracle.Commit()
        End With
        Assert.Equal({"77/1", "77/2", "78/3"}, Rows("SELECT SEQ, GYO FROM SITZM ORDER BY SEQ, GYO").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}"))
        Assert.Equal({77D, 78D}, Nums("SELECT SEQ FROM SITZT ORDER BY SEQ"))
        ' There are 3 print rows: two for slip 77 and one for slip 78.
        Assert.Equal(3, Rows("SELECT * FROM SIPRM").Count)
    End Sub

    <Fact>
    Public Sub Delete_marks_the_slip_removes_its_parts_and_reverses_stock()
        Settings(2)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN2)
        Dim l1 = Line(JAN2, 3, 100)
        l1.intTAG_Flag = 2 : l1.intNFLAG = 1
        Dim md As SITZ.Data_D
        md.intLine = 1 : md.lngJAN = JAN2 : md.intKosu = 1
        Slip(1, l1, Line(JAN2, 1, 100))
        mobjSITZ.mudtMD = {Nothing, md}
        mobjSITZ.mintMD_udt_Max = 1
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        ' Stock is 0 + 3 + 1 = 4.
        Assert.Equal(4D, Stock(10, JAN2))

        Assert.True(ReadBack().FncSITZ_Delete_Syori())
        ' Deleted rows are kept and marked with KUBN 81 and a DELDATE. Tag and distribution rows
        ' are removed instead.
        Assert.Equal({81D, 81D}, Nums("SELECT KUBN FROM SITZM WHERE DELDATE > 0"))
        Assert.Equal({81D}, Nums("SELECT KUBN FROM SITZT WHERE DELDATE > 0"))
        Assert.Equal({81D}, Nums("SELECT KUBN FROM SITZN WHERE DELDATE > 0"))
        Assert.Equal(0, Rows("SELECT * FROM TAGTR").Count + Rows("SELECT * FROM BUNPAI").Count)
        Assert.Equal(0D, Stock(10, JAN2))
        ' A delete writes print mode 3, type 3, with one row per line.
        Assert.Equal({3D, 3D}, Nums("SELECT PR_TYPE FROM SIPRM WHERE PR_MODE = 3"))
        Assert.Equal(1, Rows("SELECT * FROM SIPRT WHERE PR_MODE = 3").Count)
    End Sub
    <Fact>
    Public Sub Register_sign_of_KUBN_2_3_4_and_12_is_negative()
        Settings(0)
        Ins("SNAME", "KAISYA,MAIN,SUB,VALUE1", 1, 999, 25, 1D)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN1)
        ' Sorting by KUBN puts 11 before 12, so the expected arrays below list 11 (+2) before 12
        ' (−2).
        For Each intKUBN In {1, 2, 3, 4, 12, 11}
            Slip(intKUBN, Line(JAN1, 2, 100))
            Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Next
        Assert.Equal({2D, -2D, -2D, -2D, 2D, -2D}, Nums("SELECT KOSU FROM SITZM ORDER BY KUBN"))
        Assert.Equal({200D, -200D, -200D, -200D, 200D, -200D}, Nums("SELECT TDKEI FROM SITZT ORDER BY KUBN"))
        ' Stock is +2 −2 −2 −2 +2 −2 = −4.
        Assert.Equal(-4D, Stock(10, JAN1))
    End Sub

    <Fact>
    Public Sub Register_numbers_kept_lines_at_the_end_or_by_their_own_line()
        Settings(0)
        For Each intType In {0, 1}
            Dim l1 = Line(JAN1, 1, 1), l2 = Line(JAN2, 1, 1), l3 = Line(JAN3, 1, 1)
            l1.intLine = 5 : l2.intLine = 7 : l3.intLine = 9 : l2.intchkDelete = 1
            Slip(1, l1, l2, l3)
            mobjSITZ.PintInsert_Gyo_Type = intType
            Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Next
        Assert.Equal({"42/1", "42/2", "43/5", "43/9"}, Rows("SELECT SEQ, GYO FROM SITZM ORDER BY SEQ, GYO").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}"))
    End Sub

    <Fact>
    Public Sub Register_with_the_store_lock_keeps_products_in_store_0_and_stock_in_both()
        Settings(2)
        ' VALUE2 1 on SNAME 999/40 turns on the store lock.
        Ins("SNAME", "KAISYA,MAIN,SUB,VALUE1,VALUE2", 1, 999, 40, 1D, 1D)
        Dim l1 = Line(JAN1, 3, 100)
        l1.intJAN_Flag = 2
        Slip(1, l1)
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Assert.Equal({3D, 3D}, {Stock(0, JAN1), Stock(10, JAN1)})
        ' Ordered by TENPO, only store 0 gets the purchase date, and store 10 stays at 0.
        Assert.Equal({20261201D, 0D}, Nums("SELECT SIDATE FROM SYOHN ORDER BY TENPO"))
        Assert.Equal({0D}, Nums("SELECT TENPO FROM SSYOHN"))
    End Sub

    <Fact>
    Public Sub Register_moves_no_stock_up_to_the_stocktake_date_or_after_today()
        Settings(2)
        ' The stocktake date equals the slip date 20261201, so a slip on that day moves no stock.
        Ins("TENPO", "KAISYA,CD,TANA_DATE", 1, 10, 20261201)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN1)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 11, JAN1)
        Slip(1, Line(JAN1, 3, 100))
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Slip(1, Line(JAN1, 3, 100))
        ' The second slip, for store 11, is dated 29991231, after today.
        SetKey(29991231, 11, 1, 300, 0, 0, 1)
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Assert.Equal({0D, 0D}, {Stock(10, JAN1), Stock(11, JAN1)})
        ' Both slips are still written even though no stock moves.
        Assert.Equal(2, Rows("SELECT * FROM SITZM").Count)
    End Sub

    <Fact>
    Public Sub Register_of_a_slip_whose_lines_are_all_deleted_writes_no_total()
        Settings(2)
        Dim l1 = Line(JAN1, 3, 100)
        l1.intchkDelete = 1
        Slip(1, l1)
        ' The call reports success even though it writes nothing.
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Assert.Equal(0, Rows("SELECT * FROM SITZM").Count + Rows("SELECT * FROM SITZT").Count)
    End Sub
End Class
