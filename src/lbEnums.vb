''' <summary>
''' Declares Byte-backed option enumerations for software type, run environment, support mode,
''' database engine and menu creation. The Enums namespace below adds combo box, icon size,
''' calculation, task, port and checkout form options.
''' </summary>
Public Enum lbeSoftwareType As Byte
    Client = 0
    Server = 1
End Enum
Public Enum lbeRunEnvironment As Byte
    LocalPC = 0
    Netword = 1
    Internet = 2
End Enum
Public Enum lbeSupportMode As Byte
    SingleUserOnly = 0
    MultiUserSupport = 1
End Enum
''' <summary>
''' These members have no explicit values, so they take 0, 1 and 2 in declaration order. Reordering
''' them changes the stored numbers.
''' </summary>
Public Enum lbeDBEngine As Byte
    TSql
    FireBird
    Oracle
End Enum

Public Enum lbeMainMenuCreateOption As Byte
    Normal = 0
End Enum

Namespace Enums

    Public Enum lbeComboBoxFillMode As Byte
        NoFill = 0
        FillComboxForEnquiry = 1
        FillComBoxForEdit = 2
    End Enum

    Public Enum lbeButtonImageSizeType As Byte
        SmallIcon = 0
        MiddleIcon = 1
        BigIcon = 2
    End Enum


    Public Enum lbeConsumedItemCalcType As Byte
        先进先出 = 0
        平均值 = 1
    End Enum


    Public Enum lbeAutoTaskType As Byte
        未设定 = 0
        扣管理费 = 1
        按规则定时充值 = 2
        服务计划 = 3
    End Enum


    ''' <summary>
    ''' Each member is one below the digit in its name; for example, COM3 = 2.
    ''' </summary>
    Public Enum lbeCOMPort As Byte
        COM1 = 0
        COM2 = 1
        COM3 = 2
        COM4 = 3

    End Enum

    Public Enum lbeCheckOutFormOpion As Byte
        普通收银界面 = 0
        无产品树收银界面 = 1
        可折扣收银界面 = 2
        无产品树可折扣界面 = 3
    End Enum
End Namespace
