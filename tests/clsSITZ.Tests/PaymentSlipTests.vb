Imports SITZ = clsSITZ.ClsSITZ

''' <summary>Payment slips and SQL run for the caller.</summary>
Public Class PaymentSlipTests
    Inherits DbTest

    ''' <summary>
    ''' Entry copies whatever key mobjSITZ holds when it is called, so SetKey must run first.
    ''' Supplier 300 and the memo are fixed, and intchkDelete 1 marks the entry for deletion.
    ''' </summary>
    Private Function Entry(ByVal intKUBN As Integer, ByVal decSKEI As Decimal, Optional ByVal intchkDelete As Integer = 0) As SITZ.Data_KeyT
        Dim udt As SITZ.Data_KeyT
        udt.udtKey = mobjSITZ.mudtKey
        udt.udtKey.intKUBN = intKUBN
        udt.udtKey.intSIIRE = 300
        udt.udtT.decSKEI = decSKEI
        udt.udtT.strMEMO = "支払"
        udt.intchkDelete = intchkDelete
        Return udt
    End Function

    <Fact>
    Public Sub Payment_slip_registered_read_changed_found_and_deleted()
        With mobjSITZ
            SetKey(20261210, 10, 0, 0, 0, 20261210, 55)
            ' Index 0 stays empty and the entries run from 1 to mintKeyT_udt_Max. The KUBN 22
            ' entry is marked for deletion, so only 21 and 23 are inserted, as GYO 1 and 2, and
            ' the first slip gets SEQ 1.
            .mudtKeyT = {Nothing, Entry(21, 1000), Entry(22, 300, 1), Entry(23, 500)}
            .mintKeyT_udt_Max = 3
            Assert.True(.fnc支払伝票_Insert())
            Assert.Equal({1D, 2D}, Nums("SELECT GYO FROM SITZT ORDER BY GYO"))
            Assert.Equal({21D, 23D}, Nums("SELECT KUBN FROM SITZT ORDER BY GYO"))
            Dim intSEQ = CInt(Scalar("SELECT MAX(SEQ) FROM SITZT"))
            Assert.Equal(1, intSEQ)

            SetKey(20261210, 10, 0, 0, intSEQ, 20261210, 55)
            ' Data_Get fills entries 1 and 2 and sets mintKeyT_Raed_Max to the number of lines.
            Assert.True(.fnc支払伝票_Data_Get())
            Assert.Equal(2, .mintKeyT_Raed_Max)
            Assert.Equal({1000D, 500D}, {.mudtKeyT(1).udtT.decSKEI, .mudtKeyT(2).udtT.decSKEI})
            Assert.Equal({21, 23}, {.mudtKeyT(1).udtKey.intKUBN, .mudtKeyT(2).udtKey.intKUBN})

            .mudtKeyT(1).udtT.decSKEI = 1200
            .mudtKeyT(2).intchkDelete = 1
            ' The array is grown to index 3 so the new entry fits, and mintKeyT_udt_Max is set to
            ' cover it.
            ReDim Preserve .mudtKeyT(3)
            .mudtKeyT(3) = Entry(24, 50)
            .mintKeyT_udt_Max = 3
            Assert.True(.fnc支払伝票_Update())
            SetKey(20261210, 10, 0, 0, intSEQ, 20261210, 55)
            Assert.Equal({1200D, 500D, 50D}, Nums("SELECT SKEI FROM SITZT ORDER BY GYO"))
            Assert.Equal({21D, 99D, 24D}, Nums("SELECT KUBN FROM SITZT ORDER BY GYO"))

            SetKey(20261210, 10, 0, 0, 0, 20261210, 55)
            ' The count of 2 skips the KUBN 99 line, while the SEQ count sees one slip.
            Assert.Equal(2, .fnc支払伝票_Check())
            Assert.Equal(1, .fnc支払伝票_Check_SEQ())
            Assert.True(.fnc支払伝票_SEQ_Get())
            Assert.Equal(intSEQ, .mudtKey.intSEQ)
            ' Deletion sets KUBN 99 on every line, after which the count and the SEQ lookup find
            ' nothing.
            Assert.True(.fnc支払伝票_Delete())
            Assert.Equal(0, .fnc支払伝票_Check())
            Assert.False(.fnc支払伝票_SEQ_Get())
        End With
        Assert.Equal({99D, 99D, 99D}, Nums("SELECT KUBN FROM SITZT ORDER BY GYO"))
    End Sub

    <Fact>
    Public Sub SQL_for_the_caller_runs_and_a_failing_statement_is_logged()
        Dim dtb As New DataTable
        With mobjSITZ
            .mstrSQL = "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (1, 999, 25, 1)"
            Assert.True(.FncSQL_Write_Exec())
            ' The return value is the number of rows read, here 1.
            Assert.Equal(1, .FncSQL_DataTable_EXEC("SELECT NVL(VALUE1, 0) AS V FROM SNAME WHERE ROWNUM = 1", dtb))
            Assert.Equal(1D, CDec(dtb.Rows(0)("V")))

            ' A failing read returns -1 and leaves dtb empty. The SQL of each failing statement
            ' ends up in clsCommDB.log.
            Assert.Equal(-1, .FncSQL_DataTable_EXEC("SELECT NOSUCH FROM SNAME", dtb))
            Assert.Equal(0, dtb.Rows.Count)
            .mtrnOracle = mcnn.BeginTransaction()
            .mstrSQL = "UPDATE NOSUCH SET A = 1"
            Assert.False(.FncSQL_Write_Exec())
        End With
        Assert.Contains("SELECT NOSUCH FROM SNAME", LogText())
        Assert.Contains("UPDATE NOSUCH SET A = 1", LogText())
    End Sub

    <Fact>
    Public Sub A_read_that_fails_before_any_other_returns_False()
        ' With the shared connection closed, the read reports False instead of throwing.
        mcnn.Close()
        Assert.False(mobjSITZ.fnc支払伝票Last_Gyo_Get())
    End Sub
End Class
