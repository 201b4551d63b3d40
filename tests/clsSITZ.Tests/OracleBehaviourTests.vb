''' <summary>What the class relies on Oracle to do, as a caller meets it.</summary>
Public Class OracleBehaviourTests
    Inherits SlipTest

    <Fact>
    Public Sub A_failed_statement_in_the_callers_transaction_undoes_only_itself()
        Dim dtb As New DataTable
        With mobjSITZ
            .mintKaisya = 67
            ' The class writes inside this transaction, which the caller owns and commits.
            .mtrnOracle = mcnn.BeginTransaction
            .mstrSQL = "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (67, 1, 1, 1)"
            Assert.True(.FncSQL_Write_Exec())
            ' The failing read returns -1 but leaves the first insert standing, and the commit
            ' keeps both SUB 1 and SUB 2.
            Assert.Equal(-1, .FncSQL_DataTable_EXEC("SELECT NO_SUCH_COLUMN FROM SNAME", dtb))
            .mstrSQL = "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (67, 1, 2, 2)"
            Assert.True(.FncSQL_Write_Exec())
            .mtrnOracle.Commit()
        End With
        Assert.Equal({1D, 2D}, Nums("SELECT SUB FROM SNAME WHERE KAISYA = 67 ORDER BY SUB"))
    End Sub

    <Fact>
    Public Sub Empty_text_is_NULL_so_a_line_without_an_item_number_reads_back_0()
        Settings(0)
        Slip(1, Line(JAN1, 1, 100))
        ' Oracle stores an empty item number as NULL, and the read turns that NULL into "0".
        mobjSITZ.mudtM(1).strHINBAN = ""
        Assert.True(mobjSITZ.FncSITZ_Insert_Syori())
        Assert.Equal("0", ReadBack().mudtM(1).strHINBAN)
    End Sub
End Class
