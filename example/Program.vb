Imports SITZ = clsSITZ.ClsSITZ

''' <summary>A calling program: registers a purchase slip of two lines, reads it back and prints it.</summary>
Module Program
    Sub Main()
        ' The connection string is read from an environment variable, and the opened connection is
        ' shared by the common object and by both slip objects below.
        Dim cnn As New OracleConnection(Environment.GetEnvironmentVariable("ORACLE_STANDIN_CONNECTION"))
        cnn.Open()
        Dim objCommDB As New clsCommDB.mclsCommDB With {.mcnnMate = cnn}

        Dim objSITZ As New SITZ With {.mcnnMate = cnn, .mobjcommDB = objCommDB, .mintKaisya = 1, .mstrPGMID = "EXAMPLE", .mlngTANTO = 1}
        With objSITZ
            .mudtKey.intS_DATE = 20261201 : .mudtKey.intTENPO = 10 : .mudtKey.intKUBN = 1
            .mudtKey.intSIIRE = 300 : .mudtKey.intDDATE = 20261130 : .mudtKey.intDENP = 1001
            ' ReDim gives elements 0 to 2, and the lines are filled from index 1, so element 0
            ' stays empty; mintM_udt_Max = 2 gives the number of lines filled.
            ReDim .mudtM(2)
            ' Each line's cost DKEI is quantity times unit cost: 3 x 100 = 300 here, and 2 x 150 =
            ' 300 on the next line.
            .mudtM(1).lngJAN = 4900000000011 : .mudtM(1).decKOSU = 3 : .mudtM(1).decDKIN = 100 : .mudtM(1).decDKEI = 300
            .mudtM(2).lngJAN = 4900000000028 : .mudtM(2).decKOSU = 2 : .mudtM(2).decDKIN = 150 : .mudtM(2).decDKEI = 300
            .mintM_udt_Max = 2
            ' The totals add up the lines: quantity 3 + 2 = 5 and cost 300 + 300 = 600.
            .mudtT.decTKOSU = 5 : .mudtT.decTDKEI = 600 : .mudtT.strMEMO = "example"
            If Not .FncSITZ_Insert_Syori() Then Throw New Exception("registering failed")
        End With

        Dim objRead As New SITZ With {.mcnnMate = cnn, .mobjcommDB = objCommDB, .mintKaisya = 1}
        With objRead
            ' The reader is keyed only by the SEQ that objSITZ holds after registering, so it
            ' reads back the slip just written.
            .mudtKey.intSEQ = objSITZ.mudtKey.intSEQ
            If Not .FncSITZ_DATA_Get() Then Throw New Exception("reading failed")
            Console.WriteLine($"slip SEQ {.mudtKey.intSEQ} DENP {.mudtKey.intDENP} date {.mudtKey.intS_DATE} store {.mudtKey.intTENPO} supplier {.mudtKey.intSIIRE}: quantity {.mudtT.decTKOSU} cost {.mudtT.decTDKEI}")
            ' The loop runs from 1, matching the 1-based lines written above.
            For i As Integer = 1 To .mintM_Raed_Max
                Console.WriteLine($"  line {.mudtM(i).intGYO}: JAN {.mudtM(i).lngJAN} quantity {.mudtM(i).decKOSU} x {.mudtM(i).decDKIN} = {.mudtM(i).decDKEI}")
            Next
        End With
        cnn.Close()
    End Sub
End Module
