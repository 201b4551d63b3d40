''' <summary>Consignment data, suppliers without receipt, payables balance and month end.</summary>
Public Class PayablesTests
    Inherits DbTest

    <Fact>
    Public Sub Consignment_clear_deletes_rows_inside_the_KAURKAN_period_only()
        ' The KAURKAN row for store 10, terminal 3 names store 20, supplier 300 and the period
        ' 20261110 to 20261120.
        Ins("KAURKAN", "KAISYA,TENPO,TNMTNO,TTENPO,CD,SDATE,EDATE", 1, 10, 3, 20, 300, 20261110, 20261120)
        ' In both tables only SEQ 1 and 2 go. SEQ 3, on the start date 20261110, stays, while SEQ
        ' 2, on the end date, goes. SEQ 4 (ITAK 1), SEQ 5 (DELDATE 0) and SEQ 6 (store 21) also
        ' stay.
        For Each strTable In {"SITZM", "SITZT"}
            Dim strCols = KEY & "DELDATE,ITAK"
            Ins(strTable, strCols, 1, 20261115, 20, 1, 300, 1, 0, 0, 1109, 2)
            Ins(strTable, strCols, 1, 20261120, 20, 1, 300, 2, 0, 0, 1109, 2)
            Ins(strTable, strCols, 1, 20261110, 20, 1, 300, 3, 0, 0, 1109, 2)
            Ins(strTable, strCols, 1, 20261115, 20, 1, 300, 4, 0, 0, 1109, 1)
            Ins(strTable, strCols, 1, 20261115, 20, 1, 300, 5, 0, 0, 0, 2)
            Ins(strTable, strCols, 1, 20261115, 21, 1, 300, 6, 0, 0, 1109, 2)
        Next
        Assert.True(mobjSITZ.FncSITZM_ITAK_Clear(10, 3))
        Assert.Equal({3D, 4D, 5D, 6D}, Nums("SELECT SEQ FROM SITZM ORDER BY SEQ"))
        ' The header table is cleared by its own call with the same rule.
        Assert.True(mobjSITZ.FncSITZT_ITAK_Clear(10, 3))
        Assert.Equal({3D, 4D, 5D, 6D}, Nums("SELECT SEQ FROM SITZT ORDER BY SEQ"))
    End Sub

    <Fact>
    Public Sub Suppliers_whose_last_receipt_is_before_the_date()
        Dim strCols = KEY & "DELDATE"
        ' Supplier 300's latest receipt, 20261125, is after 20261120, so it is left out even
        ' though it also has a 20261101 receipt. Supplier 500's only row is deleted, 600's has
        ' KUBN 1, and 700 is at store 50, which leaves only 400.
        Ins("SITZT", strCols, 1, 20261101, 10, 0, 300, 1, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261125, 10, 0, 300, 2, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261020, 10, 0, 400, 3, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261010, 10, 0, 500, 4, 0, 0, 20261011)
        Ins("SITZT", strCols, 1, 20261010, 10, 1, 600, 5, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261010, 50, 0, 700, 6, 0, 0, 0)
        Dim dtb As New DataTable
        Assert.True(mobjSITZ.Fnc対象仕入先_Get(dtb, 1, 20, 1, 999, 20261120))
        Assert.Equal({"400/10/20261020"}, dtb.Rows.Cast(Of DataRow).Select(Function(r) $"{r("SIIRE")}/{r("TENPO")}/{r("SDATE")}"))
    End Sub

    <Fact>
    Public Sub Balance_set_read_found_created_updated_and_deleted()
        With mobjSITZ
            ' Balance rows are keyed by date, store 10 and supplier 300, with SEQ and DENP
            ' starting at 0.
            SetKey(20261130, 10, 0, 300, 0, 20261130, 0)
            .mudtT.lngZAN = 5000
            .mudtT.strMEMO = "残高"
            Assert.True(.Fnc残高設定())
            .mudtT.lngZAN = 0
            ' ZAN is zeroed first, so the 5000 read back can only come from the table.
            Assert.True(.Fnc残高取得())
            Assert.Equal(5000L, .mudtT.lngZAN)
            Assert.True(.fncFIND())

            .mudtKey.intDENP = 1
            .mudtT.intGYO = 2
            .mudtT.lngZAN = 700
            ' Mode 0 adds a second row with DENP 1. Reading the balance then sums both rows: 5000
            ' plus 700 gives 5700.
            Assert.True(.fncSITZT_Create_Syori(0))
            Assert.True(.Fnc残高取得())
            Assert.Equal(5700L, .mudtT.lngZAN)
            .mudtT.lngZAN = 800
            ' Mode 1 rewrites the DENP 1 row in place, and fncFIND loads GYO 2 and 800 back into
            ' mudtT.
            Assert.True(.fncSITZT_Create_Syori(1))
            .mudtT.lngZAN = 0
            Assert.True(.fncFIND())
            Assert.Equal({2L, 800L}, {CLng(.mudtT.intGYO), .mudtT.lngZAN})
            ' The MEMO written is 買掛残, not the 残高 held in mudtT.
            Assert.Equal("買掛残", CStr(Scalar("SELECT MEMO FROM SITZT WHERE DENP = 1")))

            ' Deletion keeps the rows but gives them a DELDATE, so the balance reads 0 and both
            ' rows are counted at the end.
            Assert.True(.Fnc残高削除())
            Assert.True(.Fnc残高取得())
            Assert.Equal(0L, .mudtT.lngZAN)
            .mudtKey.intDENP = 999
            Assert.False(.fncFIND())
        End With
        Assert.Equal(2, Rows("SELECT * FROM SITZT WHERE DELDATE > 0").Count)
    End Sub

    <Fact>
    Public Sub Month_end_deletes_later_payables_and_carries_the_balance_forward()
        Dim strCols = KEY & "DELDATE"
        ' From 20261201 on, for stores 10 to 20 and supplier 300, rows 1 and 2 get a DELDATE. Row
        ' 3 is earlier, row 4 has KUBN 1, row 5 is at store 30 and row 6 has supplier 400, so
        ' those four stay.
        Ins("SITZT", strCols, 1, 20261201, 10, 0, 300, 1, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261215, 20, 20, 300, 2, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261130, 10, 0, 300, 3, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261210, 10, 1, 300, 4, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261210, 30, 0, 300, 5, 0, 0, 0)
        Ins("SITZT", strCols, 1, 20261210, 10, 0, 400, 6, 0, 0, 0)
        Assert.True(mobjSITZ.Fnc買掛更新以後データ削除(10, 20, 300, 20261201))
        Assert.Equal({1D, 2D}, Nums("SELECT SEQ FROM SITZT WHERE DELDATE > 0 ORDER BY SEQ"))

        With mobjSITZ
            ' These values exist only for subSITZT_Work_clear to wipe. The carried row later shows
            ' SEQ 0, TESURYO 0 and no MEMO.
            SetKey(20261101, 11, 0, 301, 9, 20261101, 9)
            .mudtT.decTDKEI = 123
            .mudtT.strMEMO = "old"
            .mudtT.decTESURYO = 50
            .subSITZT_Work_clear()
            SetKey(20261231, 10, 0, 300, 0, 0, 0)
            .mudtT.lngZAN = 900
            .mudtT.decTDKEI = 100
            ' The carried row gets GYO 1, ZAN 900 and TDKEI 100, and TKKEI is set to the same 100.
            Assert.True(.Fnc買掛繰越(1))
        End With
        Dim row = Rows("SELECT GYO, ZAN, TDKEI, TKKEI, SEQ, TESURYO, MEMO FROM SITZT WHERE S_DATE = 20261231")(0)
        Assert.Equal({1D, 900D, 100D, 100D, 0D, 0D}, {CDec(row("GYO")), CDec(row("ZAN")), CDec(row("TDKEI")), CDec(row("TKKEI")), CDec(row("SEQ")), CDec(row("TESURYO"))})
        Assert.Equal(DBNull.Value, row("MEMO"))
    End Sub
End Class
