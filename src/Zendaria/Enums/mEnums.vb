' Declares the enumerations shared by the program and four Friend functions that turn some of them
' into display text. Each text function starts with an empty string and matches the enum value in
' a Select Case. On a match it replaces the string with Resources2.StringTable.GetString for a
' fixed integer id, so the wording lives in the string table rather than here. Enum values come
' either from explicit assignments or from declaration order starting at 0.
Namespace Zendaria.Enums
Public Module mEnums
#Region "Enum for form"

    ''' <summary>
    ''' The explicit values 0 to 3 keep each member's number fixed even if members are reordered, so
    ''' converting between this enum and an integer stays stable.
    ''' </summary>
    Public Enum DVTinhTienEnum
        Dong = 0
        Nghin_Dong = 1
        Trieu_Dong = 2
        Ty_Dong = 3
    End Enum


    ' Men toolbar chính
    Public Enum GridEnum
        ''' <summary>
        ''' No values are assigned, so members number from 0 in declaration order: TienLuong is 0
        ''' and PTVT is 16. Inserting a member shifts the number of every member after it.
        ''' </summary>
        TienLuong
        pnDM_VL
        pnDM_NC
        pnDM_May
        GiaVL
        THVL
        CuocVC
        GiaNC
        THNC
        TinhGiaNC
        GiaM
        THM
        TinhGiaM
        THKPHM
        ChietTinh
        DGDT
        PTVT
    End Enum

    'Thiết kế 2 bước hay 3 bước khi nhập dự toán
    Public Enum LoaiThietKeEnum
        TK_1Buoc
        TK_2Buoc
        TK_3Buoc
    End Enum

    ''' <summary>
    ''' Only the three LoaiThietKeEnum members are matched. Any other integer cast to the enum falls
    ''' through every Case and returns the string set before the Select.
    ''' </summary>
    Friend Function GetDesignTypeText(ByVal e As LoaiThietKeEnum) As String
        Dim str As String = ""
        Select Case e
            Case LoaiThietKeEnum.TK_1Buoc
                str = Resources2.StringTable.GetString(58916)
            Case LoaiThietKeEnum.TK_2Buoc
                str = Resources2.StringTable.GetString(58932)
            Case LoaiThietKeEnum.TK_3Buoc
                str = Resources2.StringTable.GetString(58948)
        End Select
        Return str
    End Function

    ''' <summary>
    ''' AlwaysTrue and AlwaysFalse take no arguments and read no state, so each call behaves like
    ''' the literal it returns.
    ''' </summary>
    Friend Function AlwaysTrue() As Boolean
        Return True
    End Function

    Friend Function AlwaysFalse() As Boolean
        Return False
    End Function

#Region "Phần Giá"
    ''' <summary>
    ''' The explicit values 0 to 4 tie each pricing method to a fixed number, so NhanHeSoVaBuGia is
    ''' always 4.
    ''' </summary>
    Public Enum CachTinhGiaMayEnum
        NhapTay = 0
        TinhTrucTiepTuNguyenGia = 1
        TinhTheoBuGia = 2
        NhanHeSo = 3
        NhanHeSoVaBuGia = 4
    End Enum


    Public Enum CachTinhGiaNCEnum
        NhapTay = 0
        TinhTrucTiep = 1
        NhanHeSo = 2
    End Enum

    'Cách tính giá vật liệu
    Public Enum CachTinhGiaVLEnum
        ''' <summary>
        ''' The value 3 equals 1 Or 2, but the enum has no Flags attribute, so NhanHeSoVaCongCuocVC
        ''' is a separate sequential member rather than a bit combination.
        ''' </summary>
        NhapTay = 0
        CongCuocVC = 1
        NhanHeSo = 2
        NhanHeSoVaCongCuocVC = 3
    End Enum

    'Loại đơn giá tổng hợp
    Public Enum LoaiDGEnum
        DGVL
        DGVLp
        DGNC
        DGM
        All
    End Enum

    'Các loại đơn giá tính như thế nào
    Public Enum GiaEnum
        GiaGoc
        GiaTB
        GiaHT
    End Enum
#End Region

#Region "Phụ cấp lao dộng"
    Public Enum PhuCapNCEnum
        xPCKhuVuc
        xPCLuuDong
        xPCTrachNhiem
        xPCDocHai
        yLuongPhu
        yPCKhoanTT
        yPCKoOnDinhSX
        yPCThuHut
    End Enum
#End Region

#Region "Common enum"
    Public Enum LoaiHPEnum
        VL
        NC
        M
        NL
        All
    End Enum


    Public Enum PPNoiSuyEnum
        Can_Duoi = 0
        Can_Tren = 1
        TuyenTinh = 2
    End Enum

    Public Enum LVLEnum
        All
        VLChinh
        VLPhu
    End Enum

    Public Enum NhomDuAnEnum
        Nhom_I
        Nhom_II
        Nhom_III
        Nhom_IV
        Nhom_V
    End Enum

    ' Dùng trong bảng biến
    Friend Function GetProjectGroupText(ByVal e As NhomDuAnEnum) As String
        ' Follows the same pattern as GetDesignTypeText. Each of the five members maps to its own
        ' string-table id, and an unmatched value returns the initial string.
        Dim str As String = ""
        Select Case e
            Case NhomDuAnEnum.Nhom_I
                str = Resources2.StringTable.GetString(58510)
            Case NhomDuAnEnum.Nhom_II
                str = Resources2.StringTable.GetString(58526)
            Case NhomDuAnEnum.Nhom_III
                str = Resources2.StringTable.GetString(58542)
            Case NhomDuAnEnum.Nhom_IV
                str = Resources2.StringTable.GetString(58558)
            Case NhomDuAnEnum.Nhom_V
                str = Resources2.StringTable.GetString(58574)
        End Select
        Return str
    End Function

    'PCat vua
    Public Enum PCVuaEnum
        PC30
        PC40
        Complex
    End Enum


    Public Enum LoaiCongTrinhEnum
        Dan_Dung
        Cong_Nghiep
        Giao_Thong
        Thuy_Loi
        HaTangKyThuat
    End Enum

    ''' <summary>
    ''' Each of the five LoaiCongTrinhEnum members has its own string-table id. A value outside them
    ''' returns the initial string.
    ''' </summary>
    Friend Function GetBuildingTypeText(ByVal e As LoaiCongTrinhEnum) As String
        Dim str As String = ""
        Select Case e
            Case LoaiCongTrinhEnum.Dan_Dung
                str = Resources2.StringTable.GetString(58590)
            Case LoaiCongTrinhEnum.Cong_Nghiep
                str = Resources2.StringTable.GetString(58632)
            Case LoaiCongTrinhEnum.Giao_Thong
                str = Resources2.StringTable.GetString(58680)
            Case LoaiCongTrinhEnum.Thuy_Loi
                str = Resources2.StringTable.GetString(58726)
            Case LoaiCongTrinhEnum.HaTangKyThuat
                str = Resources2.StringTable.GetString(58768)
        End Select

        Return str
    End Function

    Public Enum CapCongTrinhEnum
        Cap1
        Cap2
        Cap3
        Cap4
        CapDB
    End Enum

    ''' <summary>
    ''' CapDB is declared last, so it is 4, and it is looked up like the numbered levels. An
    ''' unmatched value returns the initial string.
    ''' </summary>
    Friend Function GetBuildingLevelText(ByVal e As CapCongTrinhEnum) As String
        Dim str As String = ""
        Select Case e
            Case CapCongTrinhEnum.Cap1
                str = Resources2.StringTable.GetString(58826)
            Case CapCongTrinhEnum.Cap2
                str = Resources2.StringTable.GetString(58840)
            Case CapCongTrinhEnum.Cap3
                str = Resources2.StringTable.GetString(58856)
            Case CapCongTrinhEnum.Cap4
                str = Resources2.StringTable.GetString(58872)
            Case CapCongTrinhEnum.CapDB
                str = Resources2.StringTable.GetString(58888)
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Only Left is assigned. The rest follow on, so Right is 1, Up 2, Down 3 and Auto 4.
    ''' </summary>
    Public Enum DirectionEnum
        Left = 0
        Right
        Up
        Down
        Auto
    End Enum

    ''' <summary>
    ''' All comes first here, so Left is 1 while DirectionEnum.Left is 0. Converting between these
    ''' enums through their integer values does not map like-named members; the same holds for
    ''' VDirectionEnum.Up.
    ''' </summary>
    Public Enum HDirectionEnum
        All
        Left
        Right
    End Enum

    Public Enum VDirectionEnum
        All
        Up
        Down
    End Enum


    Public Enum DockingModeEnum
        AutoHide
        Fix
    End Enum

    ''' <summary>
    ''' Equals is fixed at 0 and the rest follow in order, from BeginWith as 1 to BeginFirstWord as
    ''' 6.
    ''' </summary>
    Public Enum FindMatchEnum
        Equals = 0
        BeginWith
        Containts
        EndWith
        AnyMatch
        AllMatch
        BeginFirstWord
    End Enum
#End Region
#End Region
End Module
End Namespace
