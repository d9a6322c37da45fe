Public Enum TDatabase As Byte
    ''' <summary>
    ''' Brackets only escape the name; None takes value 0, the default of an unset TDatabase.
    ''' </summary>
    [None]
    Currencies
    CurrenciesHistory
    Goods
    GoodsGroups
    Objects
    ObjectsGroups
    Operations
    Partners
    PartnersGroups
    Payments
    Registration
    Store
    System
    Users
    UsersGroups
    UsersSecurity
End Enum

''' <summary>
''' Every field is a string, so price and quantity carry no numeric type here, and an unset element
''' holds Nothing in each.
''' </summary>
Public Structure BONElement
    Public GoodCode As String
    Public GoodName As String
    Public Price As String
    Public Quantity As String
End Structure

Public Enum TDBAccessType As Byte
    Access
    MSDE
    MySQL
    SQLServer
    Oracle
    All
End Enum

Public Enum TModifySourceDoc As Byte
    NoChange
    DeleteSourceDoc
    DeleteChangeSourceDoc
    DeleteChangeOnlyTransformed
End Enum

Public Enum PaymentAction As Integer
    ''' <summary>
    ''' NotSet is pinned to 0, the default of an unset PaymentAction, so AddPayment becomes 1.
    ''' </summary>
    NotSet = 0
    AddPayment
    EditPayment
    DeletePayment
End Enum

Public Enum PermisionType As Integer
    Enabled
    Disabled
End Enum

Public Enum TNomenclatureActionSource As Integer
    'Причини за параметризираните операции през WazaPLUM
    WPLAdd
    WPLEdit
    WPLDelete
    WPLGenerateBarcodes
    WPLImportExportDatabases

    'Причини за параметризираните операции през NomenclaturePart
    Add = 100
    Edit
    Delete
    GenerateBarcodes
    ChangeGroup
    AddRecipe
    DeleteRecipe
    ImportNomenclatureAdd
    ImportNomenclatureEdit
    ChangePrices
    InsertGoods
    RevaluationChangePrice
    RevaluationRoundPrice
    ImportExportOperationsAdd
    ImportExportOperationsEdit

    'Причини за параметризираните операции през WazaPhone
    WPPhoneAdd = 200
    WPPhoneEdit
End Enum

Public Enum enNomencGroups
    Goods
    Partners
    Objects
    Users
End Enum

Public Interface IDataTablePostProcessor
    ''' <summary>
    ''' ByRef lets an implementation replace the caller's DataTable instance, not only alter its
    ''' contents.
    ''' </summary>
    Sub Process(ByRef table As DataTable)
End Interface
