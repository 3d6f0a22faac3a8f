Option Strict Off
Option Explicit On

''' <summary>
''' Indices into gPara基本 / mstr基本.
''' </summary>
Public Enum eKihon
    Jtuki = 1
    Tennum = 2
    Kyaku = 4
    km客区分 = 11
End Enum

''' <summary>
''' Indices into gParaヒント.
''' </summary>
Public Enum eDenpyou
    URTZM = 4
    URTZT = 5
End Enum

''' <summary>
''' Indices into gPara明細 / mstr明細.
''' </summary>
Public Enum eMeisai
    Jo = 1
    SHsire = 3
    SHbnrui = 4
    HHhaki = 7
    HHbnrui = 8
    KKkosu = 9
    KKgyo = 10
    BMnum = 11
    JAcode = 12
    JAmemo = 16
    RFkey = 17
    Str粗利 = 18
    ZanUR = 20
    TAXKBN = 21
    Stk_UR = 22
    Stk_SH = 23
    Stk_HH = 24
    ZanSH = 25
    ZanHH = 26
    ZanNK = 27
    Gkshr = 29
    Gstksr = 30
End Enum
