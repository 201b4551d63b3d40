''' <summary>Reading a purchase slip.</summary>
Public Class ReadSlipTests
    Inherits DbTest

    <Fact>
    Public Sub DataGet_reads_header_lines_and_SITZN_values_with_the_sign_of_KUBN_2()
        ' KUBN 2 rows store quantities and amounts as negatives, and the read returns them
        ' positive. The unit price 100 and the SITZN values, stored positive, come back unchanged.
        Ins("SITZT", KEY & "GYO,TKOSU,TDKEI,TUKEI,MEMO,CYOUAI", 1, 20261201, 10, 2, 300, 5, 20261130, 777, 999, -3D, -250D, -400D, "返品", 0)
        Ins("SITZM", KEY & "GYO,MGYO,JAN,KOSU,DKIN,DKEI,UKEI,HINBAN,COLOR,NFLAG", 1, 20261201, 10, 2, 300, 5, 20261130, 777, 1, 1, 4900000000011L, -2D, 100D, -200D, -300D, "H-1", "RED", 0)
        Ins("SITZM", KEY & "GYO,MGYO,JAN,KOSU,DKIN,DKEI,UKEI,HINBAN,COLOR,NFLAG", 1, 20261201, 10, 2, 300, 5, 20261130, 777, 2, 2, 4900000000028L, -1D, 50D, -50D, -100D, "H-2", "BLUE", 1)
        Ins("SITZN", KEY & "MKUBN,GYO,NKOSU,NNDKIN,NRITU", 1, 20261201, 10, 2, 300, 5, 20261130, 777, 0, 2, 1D, 45D, 10D)

        With mobjSITZ
            ' Only S_DATE, store and SEQ are given. KUBN, supplier, DDATE and slip number are
            ' filled in from the header.
            .mudtKey.intS_DATE = 20261201
            .mudtKey.intTENPO = 10
            .mudtKey.intSEQ = 5
            Assert.True(.FncSITZ_DATA_Get())

            Assert.Equal({2, 300, 20261130, 777}, {.mudtKey.intKUBN, .mudtKey.intSIIRE, .mudtKey.intDDATE, .mudtKey.intDENP})
            Assert.Equal({3D, 250D, 400D}, {.mudtT.decTKOSU, .mudtT.decTDKEI, .mudtT.decTUKEI})
            Assert.Equal("返品", .mudtT.strMEMO)

            Assert.Equal(2, .mintM_Raed_Max)
            Assert.Equal({2D, 100D, 200D, 300D}, {.mudtM(1).decKOSU, .mudtM(1).decDKIN, .mudtM(1).decDKEI, .mudtM(1).decUKEI})
            Assert.Equal({"H-1", "RED"}, {.mudtM(1).strHINBAN, .mudtM(1).strCOLONAME})
            Assert.Equal(0D, .mudtM(1).decNNDKIN)
            Assert.Equal(4900000000028L, .mudtM(2).lngJAN)
            Assert.Equal({1D, 50D, 50D}, {.mudtM(2).decKOSU, .mudtM(2).decDKIN, .mudtM(2).decDKEI})
            Assert.Equal({1D, 45D, 10D}, {.mudtM(2).decNKOSU, .mudtM(2).decNNDKIN, .mudtM(2).decNRITU})
        End With
    End Sub

    <Fact>
    Public Sub DataGet_fails_when_the_SITZN_values_of_a_line_cannot_be_read()
        Ins("SITZT", KEY & "GYO", 1, 20261201, 10, 1, 300, 5, 20261130, 777, 999)
        ' NFLAG 1 sends the read to SITZN for this line, where the renamed column makes it fail.
        Ins("SITZM", KEY & "GYO,MGYO,JAN,NFLAG", 1, 20261201, 10, 1, 300, 5, 20261130, 777, 1, 1, 4900000000011L, 1)
        ' The rename runs inside trn, which is rolled back only after the assertion.
        Dim trn = mcnn.BeginTransaction()
        Exec("ALTER TABLE SITZN RENAME COLUMN NRITUU TO NRITUU_OLD")
        mobjSITZ.mudtKey.intSEQ = 5
        Assert.False(mobjSITZ.FncSITZ_DATA_Get())
        trn.Rollback()
    End Sub
End Class
