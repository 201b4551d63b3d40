Imports SITZ = clsSITZ.ClsSITZ

''' <summary>Changing a purchase slip, with the cost change.</summary>
Public Class UpdateTests
    Inherits SlipTest

    ''' <summary>Registers a slip of the given lines (SEQ 42) and reads it back, as a caller does before a change.</summary>
    Private Function Registered(ByVal ParamArray udtLines() As SITZ.Data_M) As SITZ
        Settings(2)
        ' Products exist in store 10 with stock 0, so every stock movement can be read back.
        For Each lngJAN In {JAN1, JAN2, JAN3}
            Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, lngJAN)
        Next
        Slip(1, udtLines)
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Return ReadBack()
    End Function

    <Fact>
    Public Sub Change_updates_deletes_and_adds_lines_with_their_stock_and_history()
        Dim l1 = Line(JAN1, 3, 100)
        l1.intNFLAG = 1 : l1.decNNDKIN = 90
        Dim objSITZ = Registered(l1, Line(JAN2, 2, 100))
        Assert.Equal({3D, 2D, 0D}, {Stock(10, JAN1), Stock(10, JAN2), Stock(10, JAN3)})
        With objSITZ
            .mudtM(1).lngJAN = JAN3 : .mudtM(1).decKOSU = 4 : .mudtM(1).decDKEI = 400 : .mudtM(1).decNNDKIN = 80
            .mudtM(2).intchkDelete = 1
            ' ReDim Preserve grows the array to index 3 and keeps the lines already read.
            ReDim Preserve .mudtM(3)
            .mudtM(3) = Line(JAN2, 1, 100)
            .mintM_udt_Max = 3
            .mudtT.decTKOSU = 5 : .mudtT.decTDKEI = 500
            Assert.True(.FncSITZ_Update_Syori())
        End With
        ' The deleted line stays as KUBN 81 with a DELDATE, and the new line becomes GYO 3.
        Assert.Equal({"1/1/4/0", "2/81/2/1", "3/1/1/0"}, Rows("SELECT GYO, KUBN, KOSU, DELDATE FROM SITZM ORDER BY GYO").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{CInt(r(2))}/{If(CDec(r(3)) > 0, 1, 0)}"))
        Assert.Equal({CDec(JAN3), CDec(JAN2)}, Nums("SELECT JAN FROM SITZM WHERE GYO IN (1, 2) ORDER BY GYO"))
        Assert.Equal({80D}, Nums("SELECT NNDKIN FROM SITZN"))
        ' PR_TYPE is 2 for the changed line, 3 for the deleted one and 1 for the added one.
        Assert.Equal({"1/2", "2/3", "3/1"}, Rows("SELECT GYO, PR_TYPE FROM SIPRM WHERE PR_MODE = 2 ORDER BY GYO").Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}"))
        Assert.Equal({5D, 500D, 0D}, Rows("SELECT TKOSU, TDKEI, DELDATE FROM SITZT")(0).ItemArray.Select(Function(o) CDec(o)))
        Assert.Equal(1, Rows("SELECT * FROM SIPRT WHERE PR_MODE = 2").Count)
        ' JAN1 goes from 3 to 0, JAN2 is 2 − 2 + 1 = 1, and JAN3 is 0 + 4.
        Assert.Equal({0D, 1D, 4D}, {Stock(10, JAN1), Stock(10, JAN2), Stock(10, JAN3)})
    End Sub

    <Fact>
    Public Sub Change_that_deletes_every_line_marks_the_total_deleted()
        Dim objSITZ = Registered(Line(JAN1, 3, 100))
        objSITZ.mudtM(1).intchkDelete = 1
        Assert.True(objSITZ.FncSITZ_Update_Syori())
        Assert.Equal({81D}, Nums("SELECT KUBN FROM SITZT WHERE DELDATE > 0"))
        Assert.Equal(0D, Stock(10, JAN1))
    End Sub

    <Fact>
    Public Sub Change_and_delete_of_a_return_slip_put_its_loose_rows_stock_back()
        Settings(2)
        Ins("SNAME", "KAISYA,MAIN,SUB,VALUE1", 1, 999, 25, 1D)
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 10, JAN1)
        Ins("SYOHN", "KAISYA,TENPO,CD,ZKOSU", 1, 10, JAN2, 30D)
        Dim mb = Line(JAN2, 6, 100)
        mb.intLine = 1 : mb.intBGYO = 1
        Slip(2, Line(JAN1, 3, 100))
        mobjSITZ.mudtMB = {Nothing, mb}
        mobjSITZ.mintMB_udt_Max = 1
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        ' KUBN 2 is negative, so the extra line also takes stock out: 30 − 6 = 24.
        Assert.Equal(24D, Stock(10, JAN2))
        Dim objSITZ = ReadBack()
        mb = Line(JAN2, 4, 100)
        mb.intLine = 1 : mb.intBGYO = 1
        objSITZ.mudtMB = {Nothing, mb}
        objSITZ.mintMB_udt_Max = 1
        Assert.True(objSITZ.FncSITZ_Update_Syori())
        ' The change puts the old 6 back and takes 4 out: 30 − 4 = 26.
        Assert.Equal(26D, Stock(10, JAN2))
        Assert.True(ReadBack().FncSITZ_Delete_Syori())
        ' The delete puts the remaining 4 back, giving 30.
        Assert.Equal(30D, Stock(10, JAN2))
    End Sub

    Private Sub CostData()
        Ins("SYOHN", "KAISYA,TENPO,CD", 1, 11, JAN1)
        For Each strTable In {"ZAITZM", "IDOTM", "URTZM"}
            Ins(strTable, "KAISYA,TENPO,JAN,KOSU,DKIN,DKEI", 1, 10, JAN1, 2D, 100D, 200D)
        Next
        ' This is another slip, SEQ 90, with JAN1 at 5*100 = 500 and JAN2 at 50 under TAXKUBN 1.
        ' It lets the cost change reach an earlier slip's lines and totals.
        Ins("SITZT", KEY & "GYO,TDKEI,TKKEI,SZEI_TAISYO_K", 1, 20261101, 10, 1, 300, 90, 0, 1, 999, 550D, 550D, 500D)
        Ins("SITZM", KEY & "GYO,JAN,KOSU,DKIN,DKEI,KKEI,TAXKUBN", 1, 20261101, 10, 1, 300, 90, 0, 1, 1, JAN1, 5D, 100D, 500D, 500D, 0)
        Ins("SITZM", KEY & "GYO,JAN,KOSU,DKIN,DKEI,KKEI,TAXKUBN", 1, 20261101, 10, 1, 300, 90, 0, 1, 2, JAN2, 1D, 50D, 50D, 50D, 1)
    End Sub

    Private Function CostChange(ByVal objSITZ As SITZ) As Boolean
        With objSITZ
            .mudtM(1).decDKIN = 120 : .mudtM(1).decDKINS = 130 : .mudtM(1).decDKEI = 240 : .mudtM(1).decKKEI = 240
            .mudtM(1).intGENKA = 1 : .mudtM(1).intPRES = 2
            ' ALL_DKIN_Chg 1 carries the new cost beyond this slip into the other tables asserted
            ' below.
            .mudtM(1).intALL_DKIN_Chg = 1
            Return .FncSITZ_Update_Syori()
        End With
    End Function

    <Fact>
    Public Sub Cost_change_reaches_stock_purchases_totals_transfers_sales_and_products()
        Dim objSITZ = Registered(Line(JAN1, 2, 100))
        CostData()
        Assert.True(CostChange(objSITZ))
        For Each strTable In {"ZAITZM", "IDOTM", "URTZM"}
            ' In each table DKEI is 2*120 = 240 and DKEIS is 2*130 = 260.
            Assert.Equal({120D, 130D, 240D, 260D}, Rows("SELECT DKIN, DKINS, DKEI, DKEIS FROM " & strTable)(0).ItemArray.Select(Function(o) CDec(o)))
        Next
        ' Sorted by SEQ descending, slip 90 comes first with 5*120 = 600, then this slip with 240.
        Assert.Equal({600D, 240D}, Nums("SELECT DKEI FROM SITZM WHERE JAN = :P0 ORDER BY SEQ DESC", JAN1))
        ' TDKEI is 600 + 50 = 650, TKKEI is 240 + 50 = 290, and SZEI_TAISYO_K equals the JAN1
        ' line's 240 alone.
        Assert.Equal({650D, 290D, 240D}, Rows("SELECT TDKEI, TKKEI, SZEI_TAISYO_K FROM SITZT WHERE SEQ = 90")(0).ItemArray.Select(Function(o) CDec(o)))
        Assert.Equal({"10/120/1/2", "11/120/1/2"}, Rows("SELECT TENPO, DKIN, GENKA, PRES FROM SYOHN WHERE CD = :P0 ORDER BY TENPO", JAN1).Cast(Of DataRow).Select(Function(r) $"{r(0)}/{CInt(r(1))}/{r(2)}/{r(3)}"))
    End Sub

    <Fact>
    Public Sub Cost_change_that_fails_is_undone_by_the_callers_rollback()
        Dim objSITZ = Registered(Line(JAN1, 2, 100))
        CostData()
        ' Renaming the column makes the URTZM step fail partway through the cost change.
        Exec("ALTER TABLE URTZM RENAME COLUMN DKEIS TO DKEIS_GONE")
        Try
            Assert.False(CostChange(objSITZ))
            ' The failed update leaves its transaction open, and the caller's rollback undoes the
            ' steps that had already run.
            objSITZ.mtrnOracle.Rollback()
        Finally
            ' The column is restored even when an assertion fails, so later tests see the normal
            ' table.
            Exec("ALTER TABLE URTZM RENAME COLUMN DKEIS_GONE TO DKEIS")
        End Try
        ' Earlier writes to slips, stock and transfers are all rolled back, and the log names the
        ' table that failed.
        Assert.Equal({100D, 100D}, Nums("SELECT DKIN FROM SITZM WHERE JAN = :P0", JAN1))
        Assert.Equal({100D, 100D}, Nums("SELECT DKIN FROM ZAITZM UNION ALL SELECT DKIN FROM IDOTM"))
        Assert.Equal({550D}, Nums("SELECT TDKEI FROM SITZT WHERE SEQ = 90"))
        Assert.Contains("URTZM", LogText())
    End Sub
End Class
