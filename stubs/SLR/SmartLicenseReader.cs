// Stands in for the SLR licence reader library here: it always refuses. No licence is ever found,
// ProductIsActivate() is false and every other licence value is empty (string.Empty, 0, false, DateTime.MinValue).
using System;

namespace SLR
{
    public class SmartLicenseReader
    {
        public bool FindLicenseByNameReadOnly(string licenseName) => false;
        public bool ProductIsActivate() => false;
        public string ProductRegisteredToCompanyName() => string.Empty;
        public string ProductRegisteredToCompanyROC() => string.Empty;
        public string ProductSerialKey() => string.Empty;
        public DateTime ProductActivationDate() => DateTime.MinValue;
        public string ProductLicenseType() => string.Empty;
        public int ProductLicenseUserCount() => 0;
        public bool ProductIsBlock() => false;
        public DateTime ProductBlockFromDate() => DateTime.MinValue;
        public string ProductBlockMessage() => string.Empty;
        public string ProductCountryName() => string.Empty;
        public bool ProductTwoInOneKey() => false;
        public string ServiceProviderName() => string.Empty;
        public string ServiceProviderContactPerson() => string.Empty;
        public string ServiceProviderTelephone() => string.Empty;
        public string ServiceProviderFax() => string.Empty;
        public string ServiceProviderEmail() => string.Empty;
        public string ServiceProviderWebSite() => string.Empty;
        public int DynaMod_STD_Accounting_UserCount() => 0;
        public int DynaMod_STD_Inventory_UserCount() => 0;
        public int DynaMod_STD_Full_UserCount() => 0;
        public int DynaMod_PRO_Accounting_UserCount() => 0;
        public int DynaMod_PRO_Inventory_UserCount() => 0;
        public int DynaMod_PRO_Full_UserCount() => 0;
        public int DynaMod_ENT_Accounting_UserCount() => 0;
        public int DynaMod_ENT_Inventory_UserCount() => 0;
        public int DynaMod_ENT_Full_UserCount() => 0;
        public bool DynaMod_SpecialModule_BusinessIntelligence() => false;
        public bool DynaMod_SpecialModule_StockMatrix() => false;
        public bool DynaMod_SpecialModule_SubsidiaryCompany() => false;
        public bool DynaMod_SpecialModule_SerialNumber() => false;
        public bool DynaMod_SpecialModule_PurchaseGroupControl() => false;
        public bool DynaMod_SpecialModule_PurchaseRequestControl() => false;
        public bool DynaMod_SpecialModule_LocationControl() => false;
        public bool DynaMod_SpecialModule_MarketplaceShopify() => false;
        public bool DynaMod_SpecialModule_MarketplaceLazada() => false;
        public bool DynaMod_SpecialModule_Marketplace11Street() => false;
        public bool DynaMod_SpecialModule_BatchEmail() => false;
        public bool DynaMod_SpecialModule_PriceBook() => false;
        public bool DynaMod_SpecialModule_ExtendedField() => false;
        public DateTime DynaMod_Online_Store_ExpiryDate() => DateTime.MinValue;
        public int DynaMod_Online_Store_StoreCount() => 0;
        public DateTime DynaMod_MarketPlace_ExpiryDate() => DateTime.MinValue;
        public int DynaMod_MarketPlace_StoreCount() => 0;
        public DateTime DynaMod_SiteGiant_ERP_ExpiryDate() => DateTime.MinValue;
        public int DynaMod_SiteGiant_ERP_StoreCount() => 0;
        public DateTime DynaMod_O2O_ECOM_ExpiryDate() => DateTime.MinValue;
        public int DynaMod_O2O_ECOM_StoreCount() => 0;
        public DateTime DynaMod_Price_Checker_ExpiryDate() => DateTime.MinValue;
        public int DynaMod_Price_Checker_StoreCount() => 0;
        public DateTime DynaMod_Adidas_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_Karl_Lagerfeld_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_i_Bank_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_SQL_Accounting_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_WMS_BCS_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_Web_API_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_BI_Plus_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_AutoCount_Integration_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_BI_Plus_Standard_ExpiryDate() => DateTime.MinValue;
        public DateTime DynaMod_BI_Plus_Enterprise_ExpiryDate() => DateTime.MinValue;
        public bool DynaMod_SpecialModule_MarketplaceHub() => false;
        public bool DynaMod_SpecialModule_Shoppe2GoBasic() => false;
        public bool DynaMod_SpecialModule_Shoppe2GoPlus() => false;
        public bool DynaMod_SpecialModule_Shoppe2GoPremium() => false;
        public bool DynaMod_SpecialModule_MarketplaceSmartShoppe() => false;
        public bool DynaMod_SpecialModule_AdvanceMultiCurrency() => false;
        public string SmartAccWebSite() => string.Empty;
        public bool CoverIsSubscribe() => false;
        public string CoverSerialKey() => string.Empty;
        public string CoverProductSerialKey() => string.Empty;
        public DateTime CoverActivationDate() => DateTime.MinValue;
        public DateTime CoverExpiryDate() => DateTime.MinValue;
        public int CoverDaysToExpire() => 0;
        public int CoverYearVersion() => 0;
        public int DynaMod_Adidas_Integration() => 0;
        public int DynaMod_Karl_Lagerfeld_Integration() => 0;
        public int DynaMod_i_Bank_Integration() => 0;
        public int DynaMod_SQL_Accounting_Integration() => 0;
        public int DynaMod_WMS_BCS_Integration() => 0;
        public int DynaMod_Web_API() => 0;
        public int DynaMod_BI_Plus() => 0;
        public int DynaMod_AutoCount_Integration() => 0;
        public int DynaMod_BI_Plus_Standard() => 0;
        public int DynaMod_BI_Plus_Enterprise() => 0;
    }
}
