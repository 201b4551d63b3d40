''' <summary>Finding slips, send flags and print flags.</summary>
Public Class FindAndFlagTests
    Inherits DbTest

    ''' <summary>
    ''' Four headers share store 10, supplier 300 and slip 777, except SEQ 8. SEQ 6 carries DELDATE
    ''' 99999999 and SEQ 7 a real date, so the searches below see SEQ 5, 6 and 8 but not 7. SEQ 5
    ''' gets two SITZM lines with GYO 1 that differ only in BGYO, and SEQ 7's line carries its
    ''' header's DELDATE.
    ''' </summary>
    Private Sub FourSlips()
        Ins("SITZT", KEY & "DELDATE", 1, 20261201, 10, 1, 300, 5, 20261130, 777, 0)
        Ins("SITZT", KEY & "DELDATE", 1, 20261201, 10, 1, 300, 6, 20261130, 777, 99999999)
        Ins("SITZT", KEY & "DELDATE", 1, 20261201, 10, 1, 300, 7, 20261130, 777, 20261205)
        Ins("SITZT", KEY & "DELDATE", 1, 20261202, 11, 1, 400, 8, 20261201, 888, 0)
        Ins("SITZM", KEY & "GYO,BGYO", 1, 20261201, 10, 1, 300, 5, 20261130, 777, 1, 0)
        Ins("SITZM", KEY & "GYO,BGYO", 1, 20261201, 10, 1, 300, 5, 20261130, 777, 1, 1)
        Ins("SITZM", KEY & "GYO,BGYO,DELDATE", 1, 20261201, 10, 1, 300, 7, 20261130, 777, 1, 0, 20261205)
    End Sub

    <Fact>
    Public Sub Find_slips_counts_and_fetches_by_key()
        FourSlips()
        With mobjSITZ
            SetKey(20261201, 10, 0, 0, 0, 0, 777)
            ' Slip 777 on 20261201 at store 10 matches SEQ 5, 6 and 7. The count is 2 because SEQ
            ' 7 is hidden by its DELDATE.
            Assert.Equal(2, .FncSITZ_Check(False))
            Assert.Equal(2, .FncSITZ_Check_SEQ())
            Assert.Equal(2, .FncSITZ_Check_SEQ_SDATE())
            .mintGyo = 1
            SetKey(20261201, 10, 0, 0, 5, 0, 777)
            Assert.Equal(1, .FncSITZ_Check(True))
            SetKey(20261201, 10, 0, 0, 0, 0, 777)
            Assert.True(.FncSITZ_SEQ_Get())
            ' SEQ 5 and SEQ 6 both match and either is accepted, so which one is returned is not
            ' fixed.
            Assert.Contains(.mudtKey.intSEQ, {5, 6})

            SetKey(0, 11, 0, 0, 0, 0, 888)
            ' S_DATE is left 0. The call must find SEQ 8 by store 11 and slip 888, then write both
            ' its SEQ and its S_DATE back into mudtKey.
            Assert.True(.FncSITZ_SEQ_Get_SDATE())
            Assert.Equal({8, 20261202}, {.mudtKey.intSEQ, .mudtKey.intS_DATE})

            SetKey(20261201, 10, 0, 0, 0, 0, 999)
            ' An unknown slip number gives 0 from every count and False from both getters.
            Assert.Equal({0, 0, 0}, {.FncSITZ_Check(False), .FncSITZ_Check_SEQ(), .FncSITZ_Check_SEQ_SDATE()})
            Assert.False(.FncSITZ_SEQ_Get())
            Assert.False(.FncSITZ_SEQ_Get_SDATE())
        End With
    End Sub

    <Fact>
    Public Sub Find_keys_of_0_widen_and_DELDATE_other_than_0_or_99999999_hides()
        FourSlips()
        ' With an all-zero key every key field acts as a wildcard, so the count is 3: SEQ 5, 6 and
        ' 8, without SEQ 7.
        SetKey(0, 0, 0, 0, 0, 0, 0)
        Assert.Equal(3, mobjSITZ.FncSITZ_Check(False))
        Assert.Equal(3, mobjSITZ.FncSITZ_Check_SEQ_SDATE())
        ' With only SIIRE 300 set, SEQ 8 (supplier 400) drops out and SEQ 5 and 6 remain.
        SetKey(0, 0, 0, 300, 0, 0, 0)
        Assert.Equal(2, mobjSITZ.FncSITZ_Check_SEQ())
        mobjSITZ.mintGyo = 1
        ' Under the same key the only visible GYO 1 lines belong to SEQ 5 and count as 1. SEQ 7's
        ' line is hidden by its DELDATE.
        Assert.Equal(1, mobjSITZ.FncSITZ_Check(True))
    End Sub

    <Fact>
    Public Sub Send_flags_move_lines_in_range_from_one_flag_to_another()
        Dim strCols = KEY & "GYO,MKUBN,SENDFLAG"
        ' In SEQ, GYO order the five lines are: SEQ 5 GYO 1 at flag 0, SEQ 5 GYO 2 at flag 1, SEQ
        ' 6 at store 20 with KUBN 12, SEQ 7 with KUBN 81, and SEQ 8 with MKUBN 2. Stores 10 to 15
        ' are the range used below.
        Ins("SITZM", strCols, 1, 20261201, 10, 1, 300, 5, 20261130, 1, 1, 0, 0)
        Ins("SITZM", strCols, 1, 20261201, 10, 1, 300, 5, 20261130, 1, 2, 1, 1)
        Ins("SITZM", strCols, 1, 20261201, 20, 12, 300, 6, 20261130, 2, 1, 0, 0)
        Ins("SITZM", strCols, 1, 20261201, 10, 81, 300, 7, 20261130, 3, 1, 0, 0)
        Ins("SITZM", strCols, 1, 20261201, 10, 1, 300, 8, 20261130, 4, 1, 2, 0)
        With mobjSITZ
            .gintTenpo_S = 10 : .gintTenpo_E = 15
            ' Only SEQ 5 GYO 1 moves from 0 to 1. SEQ 7 (KUBN 81) and SEQ 8 (MKUBN 2) stay at 0
            ' under this call and every later one.
            Assert.Equal(1, .FncSend_Flag_Set(0, 1, True))
            ' Both SEQ 5 lines are now at flag 1, so both move to 2.
            Assert.Equal(2, .FncSend_Flag_Set_TZ0381(1, 2, False))
            ' The one line moved to 3 is SEQ 6 with KUBN 12, even though store 20 is outside the
            ' 10 to 15 range.
            Assert.Equal(1, .FncSend_Flag_Set1(0, 3, True))
            ' This call only builds the statement. Nothing changes until FncSQL_Write_Exec runs
            ' it, which moves both SEQ 5 lines (20261201, supplier 300) from 2 to 4.
            .SubSendFlag_Set_TZ0382_Sql(2, 4, 20261201, 300, 5)
            Assert.True(.FncSQL_Write_Exec())
        End With
        Assert.Equal({4D, 4D, 3D, 0D, 0D}, Nums("SELECT SENDFLAG FROM SITZM ORDER BY SEQ, GYO"))
    End Sub

    <Fact>
    Public Sub Send_flags_ranges_include_both_ends_and_exclude_outside()
        Dim strCols = KEY & "SENDFLAG"
        ' Row 1 sits on every lower bound and row 2 on every upper bound, so both ends count. Rows
        ' 3, 4 and 5 are each one step outside a single range: sale date 20261130, DDATE 20261201
        ' and supplier 401.
        Ins("SITZM", strCols, 1, 20261201, 10, 1, 300, 1, 20261101, 1, 0)
        Ins("SITZM", strCols, 1, 20261231, 15, 1, 400, 2, 20261130, 1, 0)
        Ins("SITZM", strCols, 1, 20261130, 12, 1, 350, 3, 20261115, 1, 0)
        Ins("SITZM", strCols, 1, 20261210, 12, 1, 350, 4, 20261201, 1, 0)
        Ins("SITZM", strCols, 1, 20261210, 12, 1, 401, 5, 20261115, 1, 0)
        With mobjSITZ
            .gintTenpo_S = 10 : .gintTenpo_E = 15
            .gintSDate_S = 20261201 : .gintSDate_E = 20261231
            .gintDDate_S = 20261101 : .gintDDate_E = 20261130
            .gintSIIRE_S = 300 : .gintSIIRE_E = 400
            Assert.Equal(2, .FncSend_Flag_Set(0, 1, True))
        End With
        Assert.Equal({1D, 1D, 0D, 0D, 0D}, Nums("SELECT SENDFLAG FROM SITZM ORDER BY SEQ"))
    End Sub

    <Fact>
    Public Sub Payment_send_flags_and_totals_per_store_and_supplier()
        Dim strCols = KEY & "SKEI,SENDFLAG,DELDATE"
        ' Rows 1 to 3 qualify. Row 4 has KUBN 31, row 5 is at store 30 outside 10 to 20, and row 6
        ' has a DELDATE, so the flag count is 3.
        Ins("SITZT", strCols, 1, 20261201, 10, 32, 300, 1, 0, 1, 1000D, 0, 0)
        Ins("SITZT", strCols, 1, 20261202, 10, 32, 300, 2, 0, 2, 500D, 0, 0)
        Ins("SITZT", strCols, 1, 20261203, 12, 32, 400, 3, 0, 3, 200D, 0, 0)
        Ins("SITZT", strCols, 1, 20261203, 12, 31, 400, 4, 0, 4, 70D, 0, 0)
        Ins("SITZT", strCols, 1, 20261203, 30, 32, 400, 5, 0, 5, 80D, 0, 0)
        Ins("SITZT", strCols, 1, 20261203, 12, 32, 400, 6, 0, 6, 90D, 0, 20261204)
        Dim dtb As New DataTable
        With mobjSITZ
            .gintTenpo_S = 10 : .gintTenpo_E = 20
            Assert.Equal(3, .FncSendFlag_Set_SITZT(0, 1, True))
            Assert.True(.FncSITZT_SENDFLAG_GET(dtb))
        End With
        ' Totals are per store and supplier. Store 10 with supplier 300 adds 1000 and 500 to 1500,
        ' and store 12 with supplier 400 shows only 200, leaving out the 70, 80 and 90 of the rows
        ' the flag call skipped.
        Assert.Equal({"10/300/1500", "12/400/200"}, dtb.Rows.Cast(Of DataRow).Select(Function(r) $"{CInt(r("TENPO"))}/{CInt(r("SIIRE"))}/{CInt(r("SKEI"))}"))
    End Sub

    <Fact>
    Public Sub Print_flags_reset_for_one_terminal_then_for_all()
        Dim strCols = KEY & "DENPR,TNMTNO,DELDATE"
        ' Two live slips were printed from terminals 5 and 6, plus a deleted one from terminal 5.
        Ins("SITZT", strCols, 1, 20261201, 10, 1, 300, 1, 0, 1, 1, 5, 0)
        Ins("SITZT", strCols, 1, 20261201, 10, 1, 300, 2, 0, 2, 1, 6, 0)
        Ins("SITZT", strCols, 1, 20261201, 10, 1, 300, 3, 0, 3, 1, 5, 20261202)
        ' Terminal 5 resets only its live slip. The deleted SEQ 3 keeps DENPR 1.
        Assert.True(mobjSITZ.FncSITZ_Update_DENPR(5))
        Assert.Equal({0D, 1D, 1D}, Nums("SELECT DENPR FROM SITZT ORDER BY SEQ"))
        ' Terminal 0 resets every live slip, leaving only the deleted one at 1.
        Assert.True(mobjSITZ.FncSITZ_Update_DENPR(0))
        Assert.Equal({0D, 0D, 1D}, Nums("SELECT DENPR FROM SITZT ORDER BY SEQ"))
        ' The update stamps mstrPGMID, which the base class sets to TEST, into PGMID.
        Assert.Equal("TEST", CStr(Scalar("SELECT PGMID FROM SITZT WHERE SEQ = 2")))
    End Sub
End Class
