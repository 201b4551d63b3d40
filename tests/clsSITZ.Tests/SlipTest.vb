Imports SITZ = clsSITZ.ClsSITZ

''' <summary>Slips of store 10, supplier 300, built as a calling program builds them.</summary>
Public MustInherit Class SlipTest
    Inherits DbTest

    Protected Const JAN1 As Long = 4900000000011L, JAN2 As Long = 4900000000028L, JAN3 As Long = 4900000000035L

    ''' <summary>
    ''' Line derives the cost total from quantity and price and sets the selling price to double the
    ''' cost. BUMON 5 matches the BUMON row made by Settings, and the name ends with the code's last
    ''' two digits, so JAN2 gives "商品28".
    ''' </summary>
    Protected Function Line(ByVal lngJAN As Long, ByVal decKOSU As Decimal, ByVal decDKIN As Decimal) As SITZ.Data_M
        Dim udt As SITZ.Data_M
        udt.lngJAN = lngJAN
        udt.decKOSU = decKOSU
        udt.decDKIN = decDKIN
        udt.decDKEI = decKOSU * decDKIN
        udt.decUKIN = decDKIN * 2
        udt.decUKEI = decKOSU * decDKIN * 2
        udt.intBUMON = 5
        udt.intMAKER = 20
        udt.strNAME = "商品" & lngJAN Mod 100
        udt.strCOLONAME = "赤"
        Return udt
    End Function

    ''' <summary>Header of a slip of store 10, supplier 300 on 2026/12/01, with the given lines.</summary>
    Protected Sub Slip(ByVal intKUBN As Integer, ByVal ParamArray udtLines() As SITZ.Data_M)
        ' Every slip shares this key, and only KUBN changes.
        SetKey(20261201, 10, intKUBN, 300, 0, 20261130, 777)
        With mobjSITZ
            .mudtT.decTKOSU = udtLines.Sum(Function(l) l.decKOSU)
            .mudtT.decTDKEI = udtLines.Sum(Function(l) l.decDKEI)
            .mudtT.strMEMO = "入荷"
            ' A blank element 0 is placed in front so the lines sit at indexes 1 to Length.
            .mudtM = {New SITZ.Data_M}.Concat(udtLines).ToArray()
            .mintM_udt_Max = udtLines.Length
        End With
    End Sub

    Protected Sub Settings(ByVal intMATE As Integer)
        With mobjCommDB.Xml初期設定
            .XmlMATE = intMATE
            .Xml発仕分配 = 1
            .Xml最終仕入Set = 1
            .Xml履歴実行 = True
        End With
        ' Given these counters, registration assigns slip SEQ 42 and print PR_SEQ 8.
        Ins("SIRTZ", "CD,SEQ", 999, 41)
        Ins("SIRTZ", "CD,SEQ", 888, 7)
        Ins("BUMON", "KAISYA,CD,MENKUBN", 1, 5, 3)
    End Sub

    ''' <summary>A second object that reads slip SEQ 42 back, as a caller does before a change or a delete.</summary>
    Protected Function ReadBack() As SITZ
        Dim objSITZ As New SITZ With {.mcnnMate = mcnn, .mobjcommDB = mobjCommDB, .mintKaisya = 1, .mstrPGMID = "CHANGE"}
        objSITZ.mudtKey.intSEQ = 42
        Assert.True(objSITZ.FncSITZ_DATA_Get())
        ' Max is set to the number of lines read so that a following change or delete covers all
        ' of them.
        objSITZ.mintM_udt_Max = objSITZ.mintM_Raed_Max
        Return objSITZ
    End Function

    Protected Function Stock(ByVal intTenpo As Integer, ByVal lngJAN As Long) As Decimal
        ' The value is −999 when Scalar returns Nothing, which keeps a missing product apart from
        ' a real stock of 0.
        Return CDec(If(Scalar("SELECT ZKOSU FROM SYOHN WHERE TENPO = :P0 AND CD = :P1", intTenpo, lngJAN), -999D))
    End Function
End Class
