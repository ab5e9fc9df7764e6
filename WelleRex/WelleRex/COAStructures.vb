' Defines the enumerations the add-in shares for archive options, user actions, archive outcome,
' feature display, edition, recipient display and multi-email archiving. COAAction values are
' grouped by tens: 1x for call and new-document actions, 2x for supplier actions, 31 for text
' modules, 41 for newsletters and 51 for archiving.
Namespace WelleRex
''' <summary>
''' Numbering starts at 1, so a zero value matches no named option.
''' </summary>
Public Enum COAArchiveOption
    aoNormal = 1
    aoOnlyData = 2
    aoOnlyFiles = 3
End Enum

Public Enum COAAction
    COA_FT_CallInfo = 11 'Call Info
    COA_FT_CallArchiv = 12 'Call Archiv
    COA_FT_NewOrder = 13 'New order
    COA_FT_NewOffer = 14 'New offer
    COA_FT_NewLetter = 15 'New letter

    COA_FT_SelectSupplier = 21 'Select supplier
    COA_FT_SendInquiry = 22 'Send inquiry

    COA_FT_AddBoilerPlateText = 31 'Add text modules

    COA_FT_SendNewsletter = 41 'Send newsletter

    COA_FT_Archive = 51
End Enum

Public Enum COAArchiveCategory
    Unknown
    Archived
    Ignored
End Enum

Public Enum FunctionMissingShowType
    Unknown
    ProjectManagement
    Crm
End Enum

Public Enum DRARODORVersionEdition
    Unknown
    Lite
    Profi
    Top
    RepEdition
    Profi09
    Lite09
    EasyLite
End Enum

Public Enum COARecipientsShowType
    RST_Unknown
    RST_Customer
    RST_Supplier
    RST_CustomerSendError
End Enum

Public Enum COAMultiEmailArchivingType
    meatNone
    meatNormal
    meatSupplerInquiry
    meatCustomerNewsletter
End Enum
End Namespace
