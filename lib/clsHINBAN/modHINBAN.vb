''' <summary>Indexes of mclsHINBAN.mbln有効: the columns that sub品番_UpDate_SQL sets.</summary>
Public Module modHINBAN
    ''' <summary>
    ''' Each value is a position in mstrCOLUMNS, and several names differ from their columns:
    ''' HINBAN_BUMON flags ITEM, KIKAKU1 to KIKAKU6 flag KIKAKCD1 to KIKAKCD6, and KUBUN1 and KUBUN2
    ''' flag HINKUBN1 and HINKUBN2.
    ''' </summary>
    Public Const HINBAN_NM As Integer = 0
    Public Const HINBAN_KISETU As Integer = 1
    Public Const HINBAN_BUMON As Integer = 2
    Public Const HINBAN_KIKAKU1 As Integer = 3
    Public Const HINBAN_KIKAKU2 As Integer = 4
    Public Const HINBAN_KIKAKU3 As Integer = 5
    Public Const HINBAN_KIKAKU4 As Integer = 6
    Public Const HINBAN_KIKAKU5 As Integer = 7
    Public Const HINBAN_KIKAKU6 As Integer = 8
    Public Const HINBAN_KUBUN1 As Integer = 9
    Public Const HINBAN_KUBUN2 As Integer = 10
    Public Const HINBAN_LABELNO As Integer = 11
    Public Const HINBAN_UKIN As Integer = 12
    Public Const HINBAN_GENKA As Integer = 13
    Public Const HINBAN_PRES As Integer = 14
    Public Const HINBAN_ITAK As Integer = 15
    Public Const HINBAN_TEIKA As Integer = 16
    Public Const HINBAN_COLOR As Integer = 17
    Public Const HINBAN_SIZEPAT As Integer = 18
    ''' <summary>
    ''' Sizes mbln有効 and equals the 19 columns, so a new column needs this count raised too.
    ''' </summary>
    Public Const HINBAN_COUNT As Integer = 19
End Module
