' Byte codes 0-7 naming the image lists used by menus and trees.
Namespace Enums
Public Enum lbeMenuImgList As Byte
    AllIcons '所有菜单项
    ProductCateg
    NormalTreeView  ' 普通树视图
    UserShopTree '用户店铺树
    ProductTree '产品和类别
    UserState
    UserIntroducer
    ShopTree
End Enum
End Namespace
