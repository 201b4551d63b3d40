''' <summary>Indexes of mclsSYOHN.mbln有効: the columns that subSYOHN_UpDate_SQL sets.</summary>
Public Module modSYOHN
    ''' <summary>
    ''' Each value is a position in mclsSYOHN's column list and in its FncValues; SIIRE comes first,
    ''' ahead of SCD and NM, so the order must be kept in step with both.
    ''' </summary>
    Public Const SYOHN_SIIRE As Integer = 0
    Public Const SYOHN_SCD As Integer = 1
    Public Const SYOHN_NM As Integer = 2
    Public Const SYOHN_BUMON As Integer = 3
    Public Const SYOHN_MAKER As Integer = 4
    Public Const SYOHN_HINBAN As Integer = 5
    Public Const SYOHN_COLOR As Integer = 6
    Public Const SYOHN_SSIZE As Integer = 7
    Public Const SYOHN_URITAX As Integer = 8
    Public Const SYOHN_SIRTAX As Integer = 9
    Public Const SYOHN_ITAK As Integer = 10
    Public Const SYOHN_TANTO As Integer = 11
    Public Const SYOHN_TEIKA As Integer = 12
    Public Const SYOHN_UKINS As Integer = 13
    Public Const SYOHN_UKIN As Integer = 14
    Public Const SYOHN_DKINS As Integer = 15
    Public Const SYOHN_DKIN As Integer = 16
    Public Const SYOHN_COLONO As Integer = 17
    Public Const SYOHN_SIZENO As Integer = 18
    Public Const SYOHN_KISETU As Integer = 19
    ''' <summary>
    ''' GENKA and PRES are Integer fields in SYOHN_Data, whereas the price columns around them are
    ''' Decimal.
    ''' </summary>
    Public Const SYOHN_GENKA As Integer = 20
    Public Const SYOHN_PRES As Integer = 21
    Public Const SYOHN_KIKAKCD1 As Integer = 22
    Public Const SYOHN_KIKAKCD2 As Integer = 23
    Public Const SYOHN_KIKAKCD3 As Integer = 24
    Public Const SYOHN_KIKAKCD4 As Integer = 25
    Public Const SYOHN_KIKAKCD5 As Integer = 26
    Public Const SYOHN_KIKAKCD6 As Integer = 27
    Public Const SYOHN_HINKUBN1 As Integer = 28
    Public Const SYOHN_HINKUBN2 As Integer = 29
    ''' <summary>
    ''' Sizes mbln有効 to 30 flags, one per column; an index of 30 or more would fall outside the
    ''' array.
    ''' </summary>
    Public Const SYOHN_COUNT As Integer = 30
End Module
