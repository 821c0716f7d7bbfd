using System.Xml.Serialization;

namespace InvoiceKazakhstan.UploadInvoiceService {
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public enum errorCode {
        
        /// <remarks/>
        NO_AUTH,
        
        /// <remarks/>
        CONTENT_HAS_INVALID_CHARACTERS,
        
        /// <remarks/>
        CERTIFICATE_EXPIRED,
        
        /// <remarks/>
        CERTIFICATE_NOT_YET_VALID,
        
        /// <remarks/>
        CERTIFICATE_NOT_VALID,
        
        /// <remarks/>
        CERTIFICATE_REVOKED,
        
        /// <remarks/>
        CERTIFICATE_SIGNATURE_NOT_VALID,
        
        /// <remarks/>
        CERTIFICATE_POLICY_NOT_VALID,
        
        /// <remarks/>
        CERTIFICATE_IS_NOT_FOR_PRIVATE,
        
        /// <remarks/>
        CERTIFICATE_IS_NOT_FOR_ENTERPRISE,
        
        /// <remarks/>
        CERTIFICATE_IS_NOT_FOR_AUTH,
        
        /// <remarks/>
        CERTIFICATE_IS_NOT_FOR_SIGNING,
        
        /// <remarks/>
        PASSWORD_EXPIRED,
        
        /// <remarks/>
        PASSWORD_WRONG,
        
        /// <remarks/>
        PASSWORD_FORMAT_INVALID,
        
        /// <remarks/>
        USER_HAS_NOT_REGISTERED,
        
        /// <remarks/>
        BUSINESS_PROFILE_TYPE_REQUIRED,
        
        /// <remarks/>
        CERTIFICATE_SERIES_OR_CERTIFICATE_NUM_ABSENT,
        
        /// <remarks/>
        HEAD_OFFICE_CANNOT_BE_BRANCH_NON_RESIDENT,
        
        /// <remarks/>
        BRANCH_NON_RESIDENT_STATE_ERROR,
        
        /// <remarks/>
        ORIGINAL_DOCUMENT_SIGNATURE_VERIFICATION_FAILED,
        
        /// <remarks/>
        SIGNATURE_VERIFICATION_FAILED,
        
        /// <remarks/>
        SIGNATURE_INVALID_FORMAT,
        
        /// <remarks/>
        CERTIFICATE_INVALID_FORMAT,
        
        /// <remarks/>
        FALSE_COMPANY_VALITATION_FAILED,
        
        /// <remarks/>
        FLK_VALITATION_FAILED,
        
        /// <remarks/>
        FIELD_IS_NULL,
        
        /// <remarks/>
        FIELD_INVALID,
        
        /// <remarks/>
        INVALID_INVOICE_VERSION,
        
        /// <remarks/>
        USER_NOT_FOUND,
        
        /// <remarks/>
        IIN_NOT_VALID,
        
        /// <remarks/>
        OCSP_NOT_AVAILABLE,
        
        /// <remarks/>
        USER_BLOCKED,
        
        /// <remarks/>
        ENTERPRISE_NOT_FOUND_FOR_USER,
        
        /// <remarks/>
        PERMISSIONS_EXPIRED,
        
        /// <remarks/>
        NO_REQUIRED_PERMISSIONS,
        
        /// <remarks/>
        NO_REQUIRED_TAXPAYER_STATE,
        
        /// <remarks/>
        PROXY_NOT_YET,
        
        /// <remarks/>
        SELLER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SELLER_IS_FAKE,
        
        /// <remarks/>
        CUSTOMER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        CUSTOMER_IS_FAKE,
        
        /// <remarks/>
        SELLER_TIN_NOT_EQUALS_WITH_TIN_IN_SESSION,
        
        /// <remarks/>
        SELLER_PARTICIPANT_TYPE_NOT_EQUALS_WITH_PARTICIPANT_TYPE_IN_SESSION,
        
        /// <remarks/>
        CONSIGNOR_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        CONSIGNOR_IS_FAKE,
        
        /// <remarks/>
        CONSIGNEE_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        CONSIGNEE_IS_FAKE,
        
        /// <remarks/>
        CUSTOMER_NOT_PUBLIC_OFFICE,
        
        /// <remarks/>
        BIK_IIK_TIN_NOT_CORRECT,
        
        /// <remarks/>
        INDIVIDUAL_SELLER_CANT_BE_JO_PARTICIPANT,
        
        /// <remarks/>
        INDIVIDUAL_CUSTOMER_CANT_BE_JO_PARTICIPANT,
        
        /// <remarks/>
        REORGANIZED_SELLER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        REORGANIZED_CUSTOMER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        REORGANIZED_SELLER_IS_FAKE,
        
        /// <remarks/>
        REORGANIZED_CUSTOMER_IS_FAKE,
        
        /// <remarks/>
        AGENT_SELLER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        AGENT_CUSTOMER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        AGENT_SELLER_IS_FAKE,
        
        /// <remarks/>
        AGENT_CUSTOMER_IS_FAKE,
        
        /// <remarks/>
        DEMO_TINS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND_TIN_FIELD_DIFFERS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND_NUM_FIELD_DIFFERS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND_DATE_FIELD_DIFFERS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND_PROJECT_CODE_FIELD_DIFFERS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND_REGISTRATION_NUMBER_FIELD_DIFFERS,
        
        /// <remarks/>
        RELATED_INVOICE_NOT_FOUND,
        
        /// <remarks/>
        INVOICE_SENDER_NOT_VALID,
        
        /// <remarks/>
        MAIN_INVOICE_NOT_FOUND,
        
        /// <remarks/>
        INVOICE_NOT_FOUND,
        
        /// <remarks/>
        INVOICE_AND_RELATED_SNT_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_PRODUCTS_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_SELLERS_NOT_EQUALS,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_SERVICE_COUNT_GREATER_MAIN,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_SELLERS_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_CUSTOMERS_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_NDS_RATE_TYPES_NOT_EQUALS,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_CUSTOMERS_WRONG_STATUS,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_TURNOVER_DATE_NOT_CORRESPONDED,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_DATE_RANGE_INVALID,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_NONRESIDENT_WRONG_STATUS,
        
        /// <remarks/>
        MAIN_AND_FIXED_INVOICES_RETAIL_WRONG_STATUS,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_PRODUCT_UNIT_PRICE_IS_ABSENT,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_UNIT_CODE_DIFFERENT,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_UNIT_CODE_MUST_MATCH_FIRST_FOUR_DIGITS,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_LESSOR_PRODUCT_NOT_FOUND,
        
        /// <remarks/>
        UNIT_CODE_IN_MAIN_INVOICE_NOT_EXISTS_IN_DICTIONARY,
        
        /// <remarks/>
        UNIT_CODE_IN_ADDITIONAL_INVOICE_NOT_EXISTS_IN_DICTIONARY,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_QUANTITY_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_UNIT_PRICE_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_PRICE_WITHOUT_TAX_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_EXCISE_AMOUNT_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_TURNOVER_SIZE_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_NDS_AMOUNT_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_INVOICES_PRICE_WITH_TAX_SUM_NEGATIVE,
        
        /// <remarks/>
        MAIN_FOR_ADDITIONAL_INVOICES_NOT_FOUND,
        
        /// <remarks/>
        NOT_UNIQUE_DB_ERROR_MSG,
        
        /// <remarks/>
        NOT_UNIQUE_MEMORY_ERROR_MSG,
        
        /// <remarks/>
        FIXED_ORDINARY_ERROR_MSG,
        
        /// <remarks/>
        FIXED_NOT_ALLOWED_FOR_REORGANIZATION,
        
        /// <remarks/>
        ADDITIONAL_PARENT_ERROR_MSG,
        
        /// <remarks/>
        FIXED_PARENT_ERROR_MSG,
        
        /// <remarks/>
        FIXED_RELATED_DB_ERROR_MSG,
        
        /// <remarks/>
        FIXED_RELATED_MEMORY_ERROR_MSG,
        
        /// <remarks/>
        FIXED_ALREADY_EXISTS_ERROR_MSG,
        
        /// <remarks/>
        FIXED_CREATED,
        
        /// <remarks/>
        CANCEL_PARENT_INVOICE,
        
        /// <remarks/>
        CANCEL_OGD,
        
        /// <remarks/>
        CANCEL_OGD_ADMIN,
        
        /// <remarks/>
        RESTORED_OGD,
        
        /// <remarks/>
        RESTORED_OGD_ADMIN,
        
        /// <remarks/>
        ARM_USER_NEED_EMAIL_FOR_PASSWORD_CHANGE,
        
        /// <remarks/>
        USER_IS_NOT_SUPER_ADMIN,
        
        /// <remarks/>
        REQUIRED_VALUE_NOT_FOUND,
        
        /// <remarks/>
        INVOICE_MISSING,
        
        /// <remarks/>
        WRONG_TIN,
        
        /// <remarks/>
        WRONG_TYPE,
        
        /// <remarks/>
        WRONG_STATUS,
        
        /// <remarks/>
        WRONG_DATE,
        
        /// <remarks/>
        WRONG_SUM,
        
        /// <remarks/>
        WRONG_PARENT_STATUS,
        
        /// <remarks/>
        WRONG_FIXED_PARENT_STATUS,
        
        /// <remarks/>
        LOCKED_BY_SENDING_TO_ISGO,
        
        /// <remarks/>
        PARENT_LOCKED_BY_SENDING_TO_ISGO,
        
        /// <remarks/>
        CAN_CREATE_ONLY_ADDITIONAL_INVOICE_FROM_REORGANIZED,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FROM_REORGANIZED_MAY_BE_ONLY_FOR_RETURN,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FROM_REORGANIZED_PERIOD_EXPIRED,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FROM_REORGANIZED_SUM_CHANGED_FOR_6,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FROM_REORGANIZED_QUANTITY_DIFFERS,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FOR_REORGANIZED_DATE_EXPIRED,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_FOR_REORGANIZED_ONLY_RETURN_ALLOWED,
        
        /// <remarks/>
        WRONG_NOT_PAYER_NDS,
        
        /// <remarks/>
        WRONG_VM_FLK,
        
        /// <remarks/>
        LOCKED_BY_MSH,
        
        /// <remarks/>
        INVOICE_ALREADY_LINKED_WITH_SNT,
        
        /// <remarks/>
        INVOICE_CONTAINS_SNT_PRODUCTS,
        
        /// <remarks/>
        INVALID_CONSIGNEE_COUNTRY_CODE,
        
        /// <remarks/>
        INVALID_CUSTOMER_COUNTRY_CODE,
        
        /// <remarks/>
        INVALID_SELLER_COUNTRY_CODE,
        
        /// <remarks/>
        INVALID_SELLER_REORGANIZATION_TIN,
        
        /// <remarks/>
        INVALID_CUSTOMER_REORGANIZATION_TIN,
        
        /// <remarks/>
        INVALID_CURRENCY_CODE,
        
        /// <remarks/>
        INVALID_DELIVERY_CONDITION_CODE,
        
        /// <remarks/>
        INVALID_TRANSPORT_TYPE_CODE,
        
        /// <remarks/>
        INVALID_ORIGIN_CODE,
        
        /// <remarks/>
        NDS_CERTIFICATE_NUM_IS_EMPTY,
        
        /// <remarks/>
        NDS_CERTIFICATE_SERIES_IS_EMPTY,
        
        /// <remarks/>
        MISSING_SHARING_AGREEMENT_PARTICIPANT,
        
        /// <remarks/>
        MISSING_JOINT_ACTIVITY_PARTICIPANT,
        
        /// <remarks/>
        MISSING_PRINCIPAL,
        
        /// <remarks/>
        SELLER_MISSING_SHARING_AGREEMENT_PARTICIPANT,
        
        /// <remarks/>
        SELLER_MISSING_JOINT_ACTIVITY_PARTICIPANT,
        
        /// <remarks/>
        SELLER_MISSING_PRINCIPAL,
        
        /// <remarks/>
        CUSTOMER_MISSING_SHARING_AGREEMENT_PARTICIPANT,
        
        /// <remarks/>
        CUSTOMER_MISSING_JOINT_ACTIVITY_PARTICIPANT,
        
        /// <remarks/>
        CUSTOMER_MISSING_PRINCIPAL,
        
        /// <remarks/>
        NOT_MISSING_SHARING_AGREEMENT_PARTICIPANT,
        
        /// <remarks/>
        INVALID_CUSTOMER_TIN,
        
        /// <remarks/>
        PROJECT_CODE_NOT_FOUND,
        
        /// <remarks/>
        PROJECT_CODE_SELLER_AGENT_NOTACTIVE,
        
        /// <remarks/>
        PROJECT_CODE_SELLER_AGENT_MISSING,
        
        /// <remarks/>
        PROJECT_CODE_CUSTOMER_AGENT_NOTACTIVE,
        
        /// <remarks/>
        PROJECT_CODE_CUSTOMER_AGENT_MISSING,
        
        /// <remarks/>
        PROJECT_SELLER_AGENT_TIN_FAKE,
        
        /// <remarks/>
        PROJECT_CUSTOMER_AGENT_TIN_FAKE,
        
        /// <remarks/>
        PROJECT_SELLER_TIN_FAKE,
        
        /// <remarks/>
        PROJECT_CUSTOMER_TIN_FAKE,
        
        /// <remarks/>
        TNVED_CODE_CANT_BE_EMPTY,
        
        /// <remarks/>
        TNVED_CODE_NOT_FOUND,
        
        /// <remarks/>
        TNVED_CODE_USES_IN_VSTORE,
        
        /// <remarks/>
        TNVED_CODE_INCONSISTENT,
        
        /// <remarks/>
        TNVED_CODE_DIFFERS,
        
        /// <remarks/>
        TNVED_CODE_FIXED_ID_NOT_EQUALS,
        
        /// <remarks/>
        ORIGIN_CODE_5_EAEC_INCOMPATIBLE,
        
        /// <remarks/>
        NDS_RATE_INCORRECT,
        
        /// <remarks/>
        PRODUCT_DECLARATION_REQUIRED,
        
        /// <remarks/>
        PRODUCT_NUMBER_IN_DECLARATION_REQUIRED,
        
        /// <remarks/>
        PUBLIC_OFFICE_FIELDS_NOT_CONSISTENT,
        
        /// <remarks/>
        CURRENCY_RATE_NOT_MATCH,
        
        /// <remarks/>
        CURRENCY_RATE_SHOULD_BE_NULL,
        
        /// <remarks/>
        UNKNOWN_PAPER_REASON,
        
        /// <remarks/>
        PAPER_REASON_NOT_SET,
        
        /// <remarks/>
        PAPER_DATE_NOT_SET,
        
        /// <remarks/>
        PAPER_SNT_PAPER_DATE_EXPIRED,
        
        /// <remarks/>
        PAPER_SNT_DATE_NOT_BEGIN,
        
        /// <remarks/>
        PAPER_SNT_MISSING_REQUIREMENT_UNAVAILABLE_FOR_DATE,
        
        /// <remarks/>
        DOWNTIME_NOT_FOUND_FOR_DATE,
        
        /// <remarks/>
        WRONG_INVOICE_TYPE_FOR_PAPER_REASON,
        
        /// <remarks/>
        WRONG_CHILD_INVOICE_WITH_PAPER_REASON,
        
        /// <remarks/>
        BLOCKING_NOT_FOUND_FOR_DATE,
        
        /// <remarks/>
        PAPER_INVOICE_TIME_EXPIRED,
        
        /// <remarks/>
        PAPER_INVOICE_NOT_AVAILABLE_FOR_MOVABLE_PRODUCTS,
        
        /// <remarks/>
        PAPER_INVOICE_TIME_ERROR_FOR_LESSOR,
        
        /// <remarks/>
        PAPER_INVOICE_FOR_REORGANIZATION_DISABLED,
        
        /// <remarks/>
        PAPER_INVOICE_FIXED_FOR_REORGANIZATION_DISABLED,
        
        /// <remarks/>
        NDS_RATE_FOR_NOT_NDS_PAYER,
        
        /// <remarks/>
        NDS_AMOUNT_FOR_NOT_NDS_PAYER,
        
        /// <remarks/>
        CATALOG_TRU_ID_NOT_FOUND,
        
        /// <remarks/>
        SELLER_NOT_HAVE_REQUIRED_REGISTRATION_TYPE,
        
        /// <remarks/>
        CUSTOMER_NOT_HAVE_REQUIRED_REGISTRATION_TYPE,
        
        /// <remarks/>
        SELLER_IS_BLOCKED,
        
        /// <remarks/>
        CUSTOMER_IS_BLOCKED,
        
        /// <remarks/>
        CUSTOMER_IS_NOT_ENTREPRENEUR,
        
        /// <remarks/>
        CUSTOMER_AGENT_IS_BLOCKED,
        
        /// <remarks/>
        SELLER_AGENT_IS_BLOCKED,
        
        /// <remarks/>
        CONSIGNOR_IS_BLOCKED,
        
        /// <remarks/>
        CONSIGNEE_IS_BLOCKED,
        
        /// <remarks/>
        REVOKE_IS_BLOCKED,
        
        /// <remarks/>
        SELLER_PROJECT_PARTICIPANTS_ERROR,
        
        /// <remarks/>
        CUSTOMER_PROJECT_PARTICIPANTS_ERROR,
        
        /// <remarks/>
        PARTICIPANT_SHARE_INCORRECT,
        
        /// <remarks/>
        PROJECT_NOT_FOUND_ERROR,
        
        /// <remarks/>
        SELLER_PROJECT_NOT_FOUND_ERROR,
        
        /// <remarks/>
        SELLER_PROJECT_MORE_THAN_ONE,
        
        /// <remarks/>
        CUSTOMER_PROJECT_NOT_FOUND_ERROR,
        
        /// <remarks/>
        CUSTOMER_PROJECT_MORE_THAN_ONE,
        
        /// <remarks/>
        SELLER_BRANCH_NOT_BELONGS_TO_HEAD,
        
        /// <remarks/>
        BRANCH_SELLER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        BRANCH_SELLER_IS_FAKE,
        
        /// <remarks/>
        CUSTOMER_BRANCH_NOT_BELONGS_TO_HEAD,
        
        /// <remarks/>
        BRANCH_CUSTOMER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        BRANCH_CUSTOMER_IS_FAKE,
        
        /// <remarks/>
        TAXPAYER_IS_NOT_RESPONSIBLE_FOR_BUDGET,
        
        /// <remarks/>
        STORE_CREATE_USER_TIN_NULL,
        
        /// <remarks/>
        STORE_EDIT_USER_TIN_NULL,
        
        /// <remarks/>
        PARENT_TAXPAYER_STORE_NOT_FOUND,
        
        /// <remarks/>
        PARENT_TAXPAYER_STORE_IS_CHILD,
        
        /// <remarks/>
        USER_IS_NOT_ALLOWED_TO_EDIT_STORE,
        
        /// <remarks/>
        USER_IS_NOT_ALLOWED_TO_EDIT_PARENT_STORE,
        
        /// <remarks/>
        STORE_CREATE_NAME_EXISTS,
        
        /// <remarks/>
        STORE_CREATE_PARENT_NOT_FOUND,
        
        /// <remarks/>
        STORE_CREATE_POSTING_STORE_EXISTS,
        
        /// <remarks/>
        STORE_CREATE_DEFAULT_STORE_EXISTS,
        
        /// <remarks/>
        STORE_CREATE_DEFAULT_STORE_DOESNT_EXISTS,
        
        /// <remarks/>
        STORE_CREATE_FIRST_STORE_SHOULD_BE_DEFAULT,
        
        /// <remarks/>
        STORE_CREATE_OIL_OVD_POINTED_TWICE,
        
        /// <remarks/>
        STORE_CREATE_TOBACO_OVD_POINTED_TWICE,
        
        /// <remarks/>
        STORE_CREATE_ALCOHOL_LICENSE_POINTED_TWICE,
        
        /// <remarks/>
        STORE_CREATE_RAW_MATERIALS_WRONG_TYPE,
        
        /// <remarks/>
        STORE_CREATE_RAW_MATERIALS_INCOMPATIBLE_ATTR,
        
        /// <remarks/>
        PRODUCT_DEFICIENCY,
        
        /// <remarks/>
        PRODUCT_DEFICIENCY_TO_RETURN_BY_RELATED_INVOICE,
        
        /// <remarks/>
        PRODUCT_EAEC_EXPORT_FORBIDDEN,
        
        /// <remarks/>
        PRODUCT_DEFICIENCY_PREARCHIVE,
        
        /// <remarks/>
        TAXPAYER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        TAXPAYER_IS_FAKE,
        
        /// <remarks/>
        TAXPAYER_STORE_NOT_FOUND,
        
        /// <remarks/>
        TAXPAYER_STORE_MOVEMENT_PROHIBITED,
        
        /// <remarks/>
        TAXPAYER_STORE_PROJECT_CODE_INCORRECT,
        
        /// <remarks/>
        TAXPAYER_STORE_COOPERATIVE_FLAG_INCORRECT,
        
        /// <remarks/>
        TAXPAYER_STORE_LESSEE_TIN_INCORRECT,
        
        /// <remarks/>
        TAXPAYER_STORE_COOPERATIVE_STORE_REQUIRED,
        
        /// <remarks/>
        TAXPAYER_IS_BLOCKED,
        
        /// <remarks/>
        SENDER_AND_RECIPIENT_STORES_HAS_DIFFERENT_TIN,
        
        /// <remarks/>
        SENDER_AND_RECIPIENT_DO_NOT_HAVE_RELATION,
        
        /// <remarks/>
        SEND_FROM_POSTING_GOODS_STORE_FORBIDDEN,
        
        /// <remarks/>
        SEND_TO_POSTING_GOODS_STORE_FORBIDDEN,
        
        /// <remarks/>
        ESF_FROM_POSTING_GOODS_STORE_UNAVAILABLE,
        
        /// <remarks/>
        INVOICE_CAN_BE_ONLY_ONE_INVOICE_RELATED_TO_SNT_IN_BATCH,
        
        /// <remarks/>
        INVOICE_DELIVERY_DOC_DATE_NOT_EQUALS_WITH_SNT_DATE,
        
        /// <remarks/>
        INVOICE_RELATED_SNT_HAS_INVALID_STATUS,
        
        /// <remarks/>
        INVOICE_ALREADY_HAS_RELATED_SNT_IN_ACTIVE_STATUS,
        
        /// <remarks/>
        INVOICE_FOR_LEASING_MUST_HAVE_ONLY_SERVICES,
        
        /// <remarks/>
        INVOICE_FOR_SNT_MUST_HAVE_ONLY_GOODS,
        
        /// <remarks/>
        INVOICE_FOR_LEASING_INVALID_SNT,
        
        /// <remarks/>
        INVOICE_FOR_LEASING_DIFFERS_TINS_FROM_SNT,
        
        /// <remarks/>
        INVOICE_SELLER_STATUS_NOT_EQUAL_SNT,
        
        /// <remarks/>
        ORDINARY_INVOICE_CANNOT_CREATE_FROM_RETURNED_SNT,
        
        /// <remarks/>
        FIXED_INVOICE_CANNOT_CREATE_FROM_PRIMARY_OR_RETURNED_SNT,
        
        /// <remarks/>
        FIXED_INVOICE_CANNOT_CREATE_FROM_PRIMARY_SNT_WITH_FIXED_INVOICE,
        
        /// <remarks/>
        FIXED_INVOICE_CANNOT_CREATE_FROM_PRIMARY_SNT_WITH_RETURNED_INVOICE,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_CANNOT_CREATE_FROM_PRIMARY_OR_FIXED_SNT,
        
        /// <remarks/>
        ORDINARY_INVOICE_ON_FIXED_SNT_ERROR,
        
        /// <remarks/>
        FIXED_INVOICE_ON_FIXED_SNT_ERROR,
        
        /// <remarks/>
        ADDITIONAL_INVOICE_ON_RETURNED_SNT_ERROR,
        
        /// <remarks/>
        SNT_BASED_INVOICE_HEAD_TO_BRANCH_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_BRANCH_TO_HEAD_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_BRANCH_TO_BRANCH_OF_THE_SAME_HEAD_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_TRANSFER_TYPE_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_EXPORT_TYPE_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_IMPORT_TYPE_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_TRANSFER_INSIDE_ENTERPRISE_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_TRANSFER_PROJECT_NOT_ALLOWED,
        
        /// <remarks/>
        SNT_BASED_INVOICE_SNT_STATUS_NOT_ALLOWED,
        
        /// <remarks/>
        INVOICE_WITHOUT_SNT_NOT_ALLOWED,
        
        /// <remarks/>
        INVOICE_WITHOUT_SNT_IN_EAEC_NOT_ALLOWED,
        
        /// <remarks/>
        NON_SNT_ALLOWED_ONLY_FOR_PRIMARY,
        
        /// <remarks/>
        NON_SNT_ALLOWED_ONLY_PRODUCT_ID_1,
        
        /// <remarks/>
        NON_SNT_ALLOWED_ONLY_AFTER_SNT_RELEASE,
        
        /// <remarks/>
        GSVS_CODE_NOT_FOUND,
        
        /// <remarks/>
        GSVS_IS_NOT_USE_IN_VS,
        
        /// <remarks/>
        IMPORT_DOC_DATE_AFTER_USE_IN_VS_DATE,
        
        /// <remarks/>
        IMPORT_DOC_DATE_AFTER_SNT_RELEASE,
        
        /// <remarks/>
        UNIQUE_PRODUCT_REQUIRES_PHYSICAL_LABEL,
        
        /// <remarks/>
        TNVED_CODE_DOES_NOT_MATCH_GSVS,
        
        /// <remarks/>
        TNVED_CODE_NOT_USED_ANYMORE,
        
        /// <remarks/>
        TNVED_CODE_INCORRECT,
        
        /// <remarks/>
        INVALID_CAN_EXPORT,
        
        /// <remarks/>
        INVALID_MEASURE_UNIT_CODE,
        
        /// <remarks/>
        INVALID_EXCISE_RATE,
        
        /// <remarks/>
        INVALID_COUNTRY_CODE,
        
        /// <remarks/>
        NOT_UNIQUE_NUMBER_AND_DATE,
        
        /// <remarks/>
        UNIQUE_PRODUCT_REQUIRES_ONE_IN_QUANTITY,
        
        /// <remarks/>
        UNIQUE_PRODUCT_REQUIRES_ONE_OR_ZERO,
        
        /// <remarks/>
        NOT_MATCH_SOURCE_PRODUCT,
        
        /// <remarks/>
        MUST_NOT_MATCH_SOURCE_PRODUCT,
        
        /// <remarks/>
        UNEXPECTED_ERROR,
        
        /// <remarks/>
        INCORRECT_PRODUCT_SUM,
        
        /// <remarks/>
        INCORRECT_TOTAL_SUM,
        
        /// <remarks/>
        INCORRECT_SOURCE_TOTAL_SUM,
        
        /// <remarks/>
        GSVS_IS_NOT_UNIQUE,
        
        /// <remarks/>
        GSVS_CODE_NOT_ALLOWED,
        
        /// <remarks/>
        GSVS_CODE_INVALID_FORMAT,
        
        /// <remarks/>
        TNVED_CODE_DOES_NOT_EXISTS_IN_GSVS,
        
        /// <remarks/>
        VS_PRODUCT_NEEDS_CONTRACT,
        
        /// <remarks/>
        STORE_IS_NOT_INHERITED,
        
        /// <remarks/>
        KOGD_NOT_FOUND,
        
        /// <remarks/>
        UFORM_NOT_FOUND,
        
        /// <remarks/>
        UFORM_SENDER_NOT_VALID,
        
        /// <remarks/>
        UPLOAD_REORGANIZATION_FROM_API_IS_NOT_ALLOWED,
        
        /// <remarks/>
        BALANCE_CORRECTION_CAN_PASS_ONLY_FROM_BALANCE,
        
        /// <remarks/>
        BALANCE_WITHOUT_USE_VSTORE_FLAG_MOVEMENT_PROHIBITED,
        
        /// <remarks/>
        PRODUCT_IS_USED_IN_VSTORE,
        
        /// <remarks/>
        PRODUCT_IS_NOT_USED_IN_VSTORE,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_EXCEPTION,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_NOT_AVAILABLE,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_NO_PAYMENT_AVAILABLE,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_PRODUCT_ROW_ALREADY_DETAILED,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_PRODUCT_ROW_QUANTITY_NOT_EQUALS,
        
        /// <remarks/>
        UFORM_MOBILE_STORE_FORMS_DISABLED,
        
        /// <remarks/>
        UFORM_NUMBER_NOT_FILLED,
        
        /// <remarks/>
        UFORM_PRODUCT_PRICE_ILLEGAL,
        
        /// <remarks/>
        UFORM_PRODUCT_SUM_ILLEGAL,
        
        /// <remarks/>
        UFORM_TOTAL_SUM_ILLEGAL,
        
        /// <remarks/>
        UFORM_MEASURE_CONVERSION_INCORRECT,
        
        /// <remarks/>
        GTD_FETCH_EXCEPTION,
        
        /// <remarks/>
        GTD_NOT_FOUND,
        
        /// <remarks/>
        GTD_PRODUCT_NOT_FOUND,
        
        /// <remarks/>
        GTD_CROSSING_DUPLICATE,
        
        /// <remarks/>
        FNO_NOT_FOUND,
        
        /// <remarks/>
        FNO_PRODUCT_NOT_FOUND,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_PRODUCT_ROW_SUM_DIFFERS,
        
        /// <remarks/>
        UFORM_IMPORT_DETAILING_PRODUCT_ROW_PRICE_DIFFERS,
        
        /// <remarks/>
        UFORM_EDITING_TOTAL_SUM_DEFFIRES,
        
        /// <remarks/>
        UFORM_EDITING_PROHIBITED,
        
        /// <remarks/>
        UFORM_PACKING_PROHIBITED,
        
        /// <remarks/>
        UFORM_PACKING_TRANSFORMATION_TNVED_CODE_NOT_ALLOWED,
        
        /// <remarks/>
        INVOICE_FOR_DT_GOODS_PROHIBITED,
        
        /// <remarks/>
        GTD_PRECEEDING_NUMBERS_DEFFICIENCE,
        
        /// <remarks/>
        UFORM_PACKING_PRODUCTS_DIFFERENCE,
        
        /// <remarks/>
        UFORM_WRITE_OFF_REASON_WRONG_VALUE,
        
        /// <remarks/>
        UFORM_WRITE_OFF_REASON_SNT_RELEASE_REQUIRED,
        
        /// <remarks/>
        UFORM_WRITE_OFF_RETAIL_GOODS_PROHIBITED_WRITEOFF,
        
        /// <remarks/>
        UFORM_WRITE_OFF_OIL_PINCODE_NOT_FOUND,
        
        /// <remarks/>
        UFORM_CANCEL_PROHIBITED_HAS_REVOKED_INVOICES,
        
        /// <remarks/>
        UFORM_DETAILING_EDITING_IMPOSSIBLE,
        
        /// <remarks/>
        AWP_SENDER_TIN_NOT_EQUALS_WITH_TIN_IN_SESSION,
        
        /// <remarks/>
        AWP_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        AWP_SENDER_NOT_VALID,
        
        /// <remarks/>
        AWP_ACCESS_DENIED,
        
        /// <remarks/>
        AWP_WRONG_ACTION,
        
        /// <remarks/>
        AWP_NOT_FOUND,
        
        /// <remarks/>
        AWP_INCORRECT_STATUS_FOR_DELETE,
        
        /// <remarks/>
        AWP_SENDER_DO_NOT_HAVE_RELATION_WITH_BRANCH,
        
        /// <remarks/>
        AWP_SENDER_IS_NOT_SHARING_PARTICIPANT,
        
        /// <remarks/>
        AWP_SENDER_PROJECT_NOT_FOUND,
        
        /// <remarks/>
        AWP_RECIPIENT_DO_NOT_HAVE_RELATION_WITH_BRANCH,
        
        /// <remarks/>
        AWP_RECIPIENT_IS_NOT_SHARING_PARTICIPANT,
        
        /// <remarks/>
        AWP_RECIPIENT_PROJECT_NOT_FOUND,
        
        /// <remarks/>
        AWP_TAXPAYER_IS_NOT_NDS_PAYER,
        
        /// <remarks/>
        AWP_INVOICE_PREFILLING_PROHIBITED,
        
        /// <remarks/>
        AWP_RELATED_AWP_DATE_INVALID,
        
        /// <remarks/>
        AWP_RELATED_AWP_NOT_FOUND,
        
        /// <remarks/>
        AWP_RELATED_AWP_DATE_EXPIRED,
        
        /// <remarks/>
        AWP_RELATED_AWP_INVALID_STATUS,
        
        /// <remarks/>
        AWP_MAIN_AND_FIXED_AWP_NOT_EQUALS,
        
        /// <remarks/>
        ISGO_EMPTY_INVOICES_LIST,
        
        /// <remarks/>
        ISGO_TOO_MANY_PARTICIPANTS,
        
        /// <remarks/>
        ISGO_INVALID_SENDER,
        
        /// <remarks/>
        ISGO_INVALID_INVOICE_STATUS,
        
        /// <remarks/>
        ISGO_INVOICE_NOT_FOUND,
        
        /// <remarks/>
        ISGO_TOO_MANY_SYSTEMS,
        
        /// <remarks/>
        ISGO_TOO_MANY_SUBSIDIES,
        
        /// <remarks/>
        ISGO_INVOICE_DOUBLE,
        
        /// <remarks/>
        ISGO_SYSTEM_NOT_FOUND,
        
        /// <remarks/>
        ISGO_SUBSIDY_NOT_FOUND,
        
        /// <remarks/>
        ISGO_SYSTEM_BLOCKED,
        
        /// <remarks/>
        ISGO_INVALID_SET_OF_INVOICES,
        
        /// <remarks/>
        ISGO_INVALID_ISGO_INVOICE_STATUS,
        
        /// <remarks/>
        ISGO_INVALID_APPROVER,
        
        /// <remarks/>
        ISGO_SYSTEM_NOT_NEED_CONFIRMATION,
        
        /// <remarks/>
        ISGO_ISGO_INVOICE_NOT_FOUND,
        
        /// <remarks/>
        ISGO_CONFIRM_PART_OF_PACKAGE,
        
        /// <remarks/>
        ISGO_TOO_MANY_INVOICES,
        
        /// <remarks/>
        ISGO_PACKET_SIZE_EXCEEDED,
        
        /// <remarks/>
        ISGO_INVOICE_ALREADY_SENT,
        
        /// <remarks/>
        ISGO_CHAIN_CONTAINS_ERROR,
        
        /// <remarks/>
        ISGO_SNT_NOT_CONFIRMED,
        
        /// <remarks/>
        NDS_INVALID_MESSAGE_FORMAT,
        
        /// <remarks/>
        RELATED_ECONTRACT_NOT_FOUND,
        
        /// <remarks/>
        RELATED_ECONTRACT_DATE_AND_NUMBER_NOT_MATCH_REGISTRATION_NUMBER,
        
        /// <remarks/>
        RELATED_ECONTRACT_MUST_NOT_BE_CESSION,
        
        /// <remarks/>
        RELATED_ECONTRACT_HAS_WRONG_STATUS,
        
        /// <remarks/>
        PARTICIPANT_IS_NOT_ACTIVE_IN_RELATED_ECONTRACT,
        
        /// <remarks/>
        STAGE_IMPLEMENTATION_DEADLINE_NOT_MAX,
        
        /// <remarks/>
        STAGE_PAYMENT_DEADLINE_NOT_MAX,
        
        /// <remarks/>
        STAGE_TOTAL_SUM_INCORRECT,
        
        /// <remarks/>
        ECONTRACT_IMPLEMENTATION_DEADLINE_NOT_MAX,
        
        /// <remarks/>
        ECONTRACT_INCORRECT_STATUS_FOR_DELETE,
        
        /// <remarks/>
        ECONTRACT_PAYMENT_DEADLINE_NOT_MAX,
        
        /// <remarks/>
        ECONTRACT_TOTAL_SUM_INCORRECT,
        
        /// <remarks/>
        ECONTRACT_ACCESS_DENIED,
        
        /// <remarks/>
        ECONTRACT_NO_REASON_TO_PROCESS,
        
        /// <remarks/>
        ECONTRACT_NOT_FOUND,
        
        /// <remarks/>
        ECONTRACT_PARTICIPANTS_DIFFERS,
        
        /// <remarks/>
        ECONTRACT_GWS_PARTICIPANTS_DIFFERS,
        
        /// <remarks/>
        ECONTRACT_WRONG_ACTION,
        
        /// <remarks/>
        PAYMENT_DATE_MUST_BE_AFTER_PREVIOUS,
        
        /// <remarks/>
        DEBT_AT_START_MUST_BE_EQUAL_TO_PREVIOUS_DEBT_AT_END,
        
        /// <remarks/>
        DEBT_AT_END_MUST_NOT_BE_GREATER_THAN_DEBT_AT_START,
        
        /// <remarks/>
        LOAN_AMOUNT_MUST_BE_EQUAL_TO_PAYMENTS_SUM,
        
        /// <remarks/>
        LOAN_AMOUNT_MUST_BE_EQUAL_TO_FIRST_PAYMENT_DEBT,
        
        /// <remarks/>
        PAYMENTS_NUMBER_MUST_BE_EQUAL_TO_ROWS_COUNT,
        
        /// <remarks/>
        LAST_PAYMENT_DEBT_AT_END_MUST_BE_ZERO,
        
        /// <remarks/>
        PAYMENT_START_DATE_NOT_MATCH_FIRST_PAYMENT_DATE,
        
        /// <remarks/>
        PAYMENT_END_DATE_NOT_MATCH_LAST_PAYMENT_DATE,
        
        /// <remarks/>
        ECONTRACT_SIBLING_HAS_NOT_FINAL_STATUS,
        
        /// <remarks/>
        ECONTRACT_WRONG_REGISTRATION_NUMBER,
        
        /// <remarks/>
        EOKNO_REQUEST_IS_NULL,
        
        /// <remarks/>
        EOKNO_TIN_IS_NULL,
        
        /// <remarks/>
        EOKNO_TIN_IS_NOT_12_SIZE,
        
        /// <remarks/>
        EOKNO_TAXPAYER_NOT_FOUND,
        
        /// <remarks/>
        EOKNO_REGISTRATION_INFO_NOT_FOUND,
        
        /// <remarks/>
        TRANSIT_NOT_FOUND,
        
        /// <remarks/>
        TRANSIT_INVALID_STATE,
        
        /// <remarks/>
        TRANSIT_IMPORT_FIELDS_CHANGED,
        
        /// <remarks/>
        TRANSIT_FILE_NOT_FOUND,
        
        /// <remarks/>
        TRANSIT_INVALID_IIN,
        
        /// <remarks/>
        TRANSIT_INVALID_CHECKPOINT,
        
        /// <remarks/>
        TRANSIT_CHECKPOINT_NOT_EXPORT_CONTROL,
        
        /// <remarks/>
        TRANSIT_CONTAINS_BANNED_GOODS,
        
        /// <remarks/>
        TRANSIT_CONTAINS_WITHDRAWAL_GOODS,
        
        /// <remarks/>
        TRANSIT_ESF_REG_NUMBER_IS_NULL,
        
        /// <remarks/>
        TRANSIT_CONTAINS_BANNED_TAXPAYER,
        
        /// <remarks/>
        TRANSIT_TAXPAYER_IS_BLOCKED_BY_REASON,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_DEATH,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_NON_PARTICIPATION_IN_IMPORT,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_BANKRUPT,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_LIQUIDATION,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_DB_EXCLUDE,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_ENTITY_LIQUIDATION,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_BUSINESS_TERMINATION,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_TERMINATION,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID_ADD_CODE_1,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID_ADD_CODE_2,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID_ADD_CODE_3,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID_ADD_CODE_4,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_REGISTRATION_HAS_INVALID_ADD_CODE_5,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_FAKE,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_FAKE_ADD_CODE_1,
        
        /// <remarks/>
        TRANSIT_CONTAINS_TAXPAYER_BLOCKED_BY_FAKE_ADD_CODE_2,
        
        /// <remarks/>
        TRANSIT_CONTAINS_UNRELIABLE_CARRIER,
        
        /// <remarks/>
        TRANSIT_CONTAINS_UNRELIABLE_AUTO,
        
        /// <remarks/>
        TRANSIT_CARRIER_INFO_ALREADY_EDITED,
        
        /// <remarks/>
        TRANSIT_WRONG_IMPORT_DATE,
        
        /// <remarks/>
        TRANSIT_WRONG_EXPORT_DATE,
        
        /// <remarks/>
        SHOULD_BE_NULL,
        
        /// <remarks/>
        MAIN_AND_ADDITIONAL_SNT_NOT_EQUALS,
        
        /// <remarks/>
        SNT_REASON_PAPER_NOT_NULL,
        
        /// <remarks/>
        SNT_SENDER_TIN_NOT_EQUALS_WITH_TIN_IN_SESSION,
        
        /// <remarks/>
        SNT_CREATE_ACCESS_DENIED,
        
        /// <remarks/>
        SNT_SENDER_NOT_VALID,
        
        /// <remarks/>
        SNT_CUSTOMER_NOT_VALID,
        
        /// <remarks/>
        SNT_ACCESS_DENIED,
        
        /// <remarks/>
        SNT_WRONG_ACTION,
        
        /// <remarks/>
        SNT_CONFIRM_DECLINE_DENIED,
        
        /// <remarks/>
        SNT_NOT_FOUND,
        
        /// <remarks/>
        SNT_WRONG_VERSION,
        
        /// <remarks/>
        SNT_PRIMARY_SNT_NOT_FOUND,
        
        /// <remarks/>
        SNT_PRIMARY_SNT_FOR_IMPORT_NOT_FOUND,
        
        /// <remarks/>
        SNT_FIXED_SNT_CAN_BE_RELATED_ONLY_TO_PRIMARY,
        
        /// <remarks/>
        SNT_FIXED_SNT_CAN_BE_CREATED_BY_LESSOR_ONLY,
        
        /// <remarks/>
        SNT_RETURNED_SNT_CANNOT_BE_RELATED_TO_RETURNED,
        
        /// <remarks/>
        SNT_RETURNED_SNT_CANNOT_BE_RELATED_WITH_AIRCRAFT_REFUELING,
        
        /// <remarks/>
        SNT_RETURNED_SNT_UTILIZE_BEER,
        
        /// <remarks/>
        SNT_RELATED_SNT_DATE_EXPIRED,
        
        /// <remarks/>
        SNT_FIXED_SNT_DATE_EXPIRED,
        
        /// <remarks/>
        SNT_FIXED_SNT_WITH_EXCISABLE_DATE_EXPIRED,
        
        /// <remarks/>
        SNT_FIXED_SNT_WITH_TRANSPORT_PIPELINEOR_NULL,
        
        /// <remarks/>
        SNT_FIXED_SNT_DECLINED_DATE_EXPIRED,
        
        /// <remarks/>
        SNT_INCORRECT_STATUS_FOR_DELETE,
        
        /// <remarks/>
        SNT_TIN_IS_NOT_SHARING_AGREEMENT,
        
        /// <remarks/>
        SNT_CONFIRM_CAUSE_NOT_NULL,
        
        /// <remarks/>
        SNT_DECLINE_CAUSE_IS_NULL,
        
        /// <remarks/>
        SNT_CANCEL_CAUSE_IS_NULL,
        
        /// <remarks/>
        SNT_CANCEL_PERIOD_EXPIRED,
        
        /// <remarks/>
        SNT_WRONG_STATUS,
        
        /// <remarks/>
        SNT_CREATOR_WITHOUT_KOGD,
        
        /// <remarks/>
        SNT_CONFIRM_NEED_INSPECTOR_OGD_CONFIRMATION,
        
        /// <remarks/>
        SNT_SHIPPING_DATE_BEFORE_PRIMARY,
        
        /// <remarks/>
        SNT_SHIPPING_TRANSPORT_WRONG_CATEGORY,
        
        /// <remarks/>
        SNT_PRODUCT_NUMBER_NOT_FOUND_IN_PRIMARY,
        
        /// <remarks/>
        SNT_PRODUCT_NUMBERS_NONSEQUENTIAL,
        
        /// <remarks/>
        SNT_PRODUCT_EXCISE_AMOUNT_INCORRECT,
        
        /// <remarks/>
        SNT_HAS_CONFIRMED_SNT_IN_CHAIN_CONFIRM_DENIED,
        
        /// <remarks/>
        SNT_HAS_CONFIRMED_SNT_IN_CHAIN_DECLINE_DENIED,
        
        /// <remarks/>
        SNT_CONFIRM_DATE_SHOULD_BE_FUTURE,
        
        /// <remarks/>
        SHARING_PARTICIPANT_STATUS_REQUIRED,
        
        /// <remarks/>
        PRINCIPAL_STATUS_REQUIRED,
        
        /// <remarks/>
        SNT_NOTIFICATION_TIN_NOT_EQUALS_WITH_TIN_IN_SESSION,
        
        /// <remarks/>
        SNT_NOTIFICATION_PROJECT_CODE_NOT_EQUALS_WITH_PROJECT_CODE_IN_SESSION,
        
        /// <remarks/>
        SNT_NOTIFICATION_PARTICIPANT_TYPE_NOT_EQUALS_WITH_PARTICIPANT_TYPE_IN_SESSION,
        
        /// <remarks/>
        SNT_NOTIFICATION_ALREADY_SIGNED,
        
        /// <remarks/>
        SNT_NOTIFICATION_XML_NOT_EQUALS_ORIGINAL,
        
        /// <remarks/>
        SNT_NOTIFICATION_XML_NOT_FOUND,
        
        /// <remarks/>
        SNT_NOTIFICATION_NOT_FOUND,
        
        /// <remarks/>
        SNT_MOBILE_STORE_INCOMPATIBLE_WITH_TRANSFER_TYPE,
        
        /// <remarks/>
        SNT_MOBILE_STORE_AUTOMOBILE_NOT_SELECTED,
        
        /// <remarks/>
        SNT_MOBILE_STORE_INCORRECT,
        
        /// <remarks/>
        SNT_MOBILE_STORE_NOT_ALLOWED_PRODUCTS,
        
        /// <remarks/>
        SNT_MOBILE_STORE_CUSTOMER_COUNTRY_INCORRECT,
        
        /// <remarks/>
        SNT_MOBILE_STORE_OPERATION_CODE_INVALID,
        
        /// <remarks/>
        SNT_STORE_BOTH_RAW_MATERIAL,
        
        /// <remarks/>
        FNO_MATCHING_WRONG_SIGNATURE,
        
        /// <remarks/>
        FNO_MATCHING_CREATOR_TIN_NOT_EQUALS_WITH_TIN_IN_SESSION,
        
        /// <remarks/>
        FNO_MATCHING_NOT_FOUND,
        
        /// <remarks/>
        FNO_MATCHING_NO_FNO_FOUND,
        
        /// <remarks/>
        FNO_MATCHING_NO_SOURCE_FOUND,
        
        /// <remarks/>
        FNO_MATCHING_FNO_PRODUCT_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_WRONG_STATUS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_WRONG_VERSION,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_PRODUCT_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_PRODUCT_VM_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_PRODUCT_COUNT_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_PRODUCT_REMAINDS_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_PRODUCT_VM_NOT_FOUND,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_FNO_DUPLICATES,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_DUPLICATES,
        
        /// <remarks/>
        FNO_MATCHING_FNO_NOT_FILLED,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_FNO_NOT_ALL_ROWS_MAPPED,
        
        /// <remarks/>
        FNO_MATCHING_SUM_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_FNO_ACCESS_DENIED,
        
        /// <remarks/>
        FNO_MATCHING_VM_ALREADY_LINKED,
        
        /// <remarks/>
        FNO_MATCHING_VM_ALREADY_NOT_LINKED,
        
        /// <remarks/>
        FNO_MATCHING_FNO_ALREADY_LINKED,
        
        /// <remarks/>
        FNO_MATCHING_ILLEGAL_ACTION,
        
        /// <remarks/>
        FNO_MATCHING_ACCESS_DENIED,
        
        /// <remarks/>
        FNO_MATCHING_SOURCE_FNO_PRODUCT_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_CANCEL_UNAVAILABLE,
        
        /// <remarks/>
        FNO_MATCHING_CANCEL_UNAVAILABLE_HAS_RESERVES,
        
        /// <remarks/>
        FNO_MATCHING_CONVERTION_IMPORT_ONLY_ALLOWED,
        
        /// <remarks/>
        FNO_MATCHING_CONVERTION_SELLER_COUNTRY_DIFFERS,
        
        /// <remarks/>
        FNO_MATCHING_DUPPLICATE_NUMBER,
        
        /// <remarks/>
        FNO_MATCHING_TNVED_HAS_NO_SUCCESSOR,
        
        /// <remarks/>
        FNO_MATCHING_TNVED_HAS_SUCCESSOR,
        
        /// <remarks/>
        FNO_MATCHING_AUTO_CANCELLED,
        
        /// <remarks/>
        SNT_DT_MORE_THAN_ONE_DT_POINTED,
        
        /// <remarks/>
        SNT_DT_SOME_GOODS_ARE_NOT_MAPPED,
        
        /// <remarks/>
        SNT_DT_SOME_GOODS_ARE_NOT_EXISTED,
        
        /// <remarks/>
        SNT_DT_SOME_GOODS_QUANTITY_DIFFERS,
        
        /// <remarks/>
        SNT_GTD_MOVE_PROHIBITED,
        
        /// <remarks/>
        GTD_REMAINS_NOT_FOUND,
        
        /// <remarks/>
        GTD_NUMBER_INVALID,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_FIXED_INVALID_REG_NUMBER_TYPE,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_HAS_LATEST_VERSION,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_PAPER_REASON,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_MPT_TYPE_ACCEPTANCE_CERTIFICATE,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_DATE,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_PROVIDED_PARTLY_OR_FULLY,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_QUANTITY,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_SUPPLIER_TIN,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_CUSTOMER_TIN,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_MPT_TYPE_NOTIFICATION,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_ODD_PRODUCTS_SETS,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_CUSTOMER_TIN,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_VERSION_NOT_SUPPORTER,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_GTIN,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_TNVED,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_PRODUCT_WAS_PROVIDED,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_PRODUCTS,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_STATUS_FOR_ACCEPT,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_STATUS_FOR_DECLINED,
        
        /// <remarks/>
        SNT_DIGITAL_MARKING_INVALID_STATUS_FOR_REVOKED,
        
        /// <remarks/>
        SNT_PLANNED_CHECKPOINT_NOT_FOUND,
        
        /// <remarks/>
        SNT_PLANNED_CHECKPOINT_HAS_INCOMPATIBLE_TYPE,
        
        /// <remarks/>
        SNT_OIL_OVD_NOT_FOUND,
        
        /// <remarks/>
        SNT_TOBACCO_OVD_NOT_FOUND,
        
        /// <remarks/>
        SNT_ALCOHOL_LICENSE_NOT_FOUND,
        
        /// <remarks/>
        SNT_TAXPAYER_STORE_HAS_NO_OIL_OVD_RELATION,
        
        /// <remarks/>
        SNT_TAXPAYER_STORE_HAS_NO_TOBACCO_OVD_RELATION,
        
        /// <remarks/>
        SNT_TAXPAYER_STORE_HAS_NO_ALCOHOL_LICENSE_RELATION,
        
        /// <remarks/>
        SNT_ACTUAL_ADDRESS_DO_NOT_MATCHES_WITH_STORE_NAME_FOR_SELLER,
        
        /// <remarks/>
        SNT_ACTUAL_ADDRESS_DO_NOT_MATCHES_WITH_STORE_OVD_NAME_FOR_SELLER,
        
        /// <remarks/>
        SNT_ACTUAL_ADDRESS_DO_NOT_MATCHES_WITH_STORE_NAME_FOR_CUSTOMER,
        
        /// <remarks/>
        SNT_ACTUAL_ADDRESS_DO_NOT_MATCHES_WITH_STORE_OVD_NAME_FOR_CUSTOMER,
        
        /// <remarks/>
        OIL_OVD_DELETED,
        
        /// <remarks/>
        TOBACCO_OVD_DELETED,
        
        /// <remarks/>
        ALCOHOL_LICENSE_DELETED,
        
        /// <remarks/>
        TAXPAYER_STORE_HAS_LINK_WITH_OVD_OR_LICENSE,
        
        /// <remarks/>
        SNT_CUSTOMER_TAXPAYER_STORE_IS_CLOSED,
        
        /// <remarks/>
        SNT_SELLER_TAXPAYER_STORE_IS_CLOSED,
        
        /// <remarks/>
        ARCHIVE_STORE_NOT_ALLOWED,
        
        /// <remarks/>
        ARCHIVE_STORE_CANNOT_CREATE,
        
        /// <remarks/>
        ARCHIVE_STORE_CANNOT_EDIT,
        
        /// <remarks/>
        ARCHIVE_STORE_CLOSED,
        
        /// <remarks/>
        ARCHIVE_STORE_NEED_RETAIL,
        
        /// <remarks/>
        SNT_SELLER_TIN_NOT_EQUALS_CREATOR_TIN,
        
        /// <remarks/>
        SNT_SELLER_STATUS_NOT_EQUAL_TO_PRIMARY,
        
        /// <remarks/>
        SNT_TIN_IS_EMPTY,
        
        /// <remarks/>
        SNT_SELLER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_SELLER_REORGANIZED_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_SELLER_DO_NOT_HAVE_RELATION_WITH_BRANCH,
        
        /// <remarks/>
        SNT_SELLER_DO_NOT_HAVE_RELATION_WITH_SHOW_SNT_FLAG,
        
        /// <remarks/>
        SNT_SELLER_CERTIFICATE_DETAILS_NOT_VALID,
        
        /// <remarks/>
        SNT_SELLER_WRONG_NDS_PROP,
        
        /// <remarks/>
        SNT_SELLER_TIN_IS_HEAD,
        
        /// <remarks/>
        SNT_SELLER_LICENSE_NUMBER_NOT_FOUND,
        
        /// <remarks/>
        SNT_CUSTOMER_LICENSE_NUMBER_NOT_NULL,
        
        /// <remarks/>
        SNT_SELLER_LICENSE_ADDRESS_NOT_VALID,
        
        /// <remarks/>
        SNT_SELLER_CANNOT_CREATE_RETURNED_SNT,
        
        /// <remarks/>
        SNT_CUSTOMER_CANNOT_CREATE_RETURNED_SNT,
        
        /// <remarks/>
        SNT_SELLER_COUNTRY_CODE_EAEC,
        
        /// <remarks/>
        SNT_ALCOHOL_LICENSE_NOT_EQUALS_STORE_LICENSE,
        
        /// <remarks/>
        SNT_ALCOHOL_LICENSE_NOT_EQUALS_LICENSE_ADDRESS,
        
        /// <remarks/>
        SNT_CUSTOMER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_CUSTOMER_REORGANIZED_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_CUSTOMER_DO_NOT_HAVE_RELATION_WITH_BRANCH,
        
        /// <remarks/>
        SNT_CUSTOMER_COUNTRY_CODE_NOT_EAEC,
        
        /// <remarks/>
        SNT_CUSTOMER_COUNTRY_CODE_EAEC,
        
        /// <remarks/>
        SNT_CUSTOMER_AGENT_DOC_NOT_AVAILABLE,
        
        /// <remarks/>
        SNT_CUSTOMER_AGENT_DOC_NUM_IS_NULL,
        
        /// <remarks/>
        SNT_CUSTOMER_AGENT_DOC_DATE_IS_NULL,
        
        /// <remarks/>
        SNT_CUSTOMER_LICENSE_NUMBER_NOT_FOUND,
        
        /// <remarks/>
        SNT_CUSTOMER_LICENSE_ADDRESS_NOT_VALID,
        
        /// <remarks/>
        SNT_CUSTOMER_STATUS_NOT_EQUAL_TO_PRIMARY,
        
        /// <remarks/>
        SNT_CUSTOMER_TIN_ONLY_IIN,
        
        /// <remarks/>
        SNT_REGISTER_COUNTRY_CODE_EAEC,
        
        /// <remarks/>
        SNT_IMPORT_FROM_NOT_EAEC_DISABLED,
        
        /// <remarks/>
        SNT_CUSTOMER_IS_NOT_SMALL_RETAIL_OUTLET,
        
        /// <remarks/>
        SNT_CUSTOMER_IS_SMALL_RETAIL_OUTLET,
        
        /// <remarks/>
        SNT_SMALL_RETAIL_OUTLET_DENIED,
        
        /// <remarks/>
        SNT_IMPORT_REQUIRED,
        
        /// <remarks/>
        SNT_IMPORT_REMAINDS_MOVED,
        
        /// <remarks/>
        SNT_IMPORT_MATCHING_DONE,
        
        /// <remarks/>
        SNT_STORE_ID_IS_NULL,
        
        /// <remarks/>
        SNT_STORE_ID_NOT_NULL,
        
        /// <remarks/>
        SNT_SELLER_AND_CUSTOMER_HAS_NO_RELATION,
        
        /// <remarks/>
        SNT_CONSIGNEE_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_CONSIGNOR_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_TRANSPORTER_TIN_ABSENT_IN_DICTIONARY,
        
        /// <remarks/>
        SNT_CONTRACT_SUPPLY_TERM_NOT_FOUND,
        
        /// <remarks/>
        SNT_RETURNED_SNT_ON_DELIVERED_SNT_ERROR,
        
        /// <remarks/>
        SNT_RETURNED_SNT_ON_NOT_CONFIRMED_SNT_WITH_RETAILER_ERROR,
        
        /// <remarks/>
        SNT_RETURNED_QUANTITY_DEFICIENCY,
        
        /// <remarks/>
        VIRTUAL_LABEL_FLK,
        
        /// <remarks/>
        EGP_AWP_PARTICIPANT_IS_NULL,
        
        /// <remarks/>
        EGP_AWP_INVOICE_DELIVERY_NUM_NOT_FOUND,
        
        /// <remarks/>
        EGP_AWP_INVOICE_PROHIBITED_MULTIPLE_INVOICE_CREATION,
        
        /// <remarks/>
        EGP_AWP_INVOICE_CUSTOMER_NOT_EQUAL,
        
        /// <remarks/>
        EGP_AWP_NOT_FOUND,
        
        /// <remarks/>
        EGP_AWP_STATUS_NOT_VALID,
        
        /// <remarks/>
        EGP_CONTRACT_STATUS_NOT_VALID,
        
        /// <remarks/>
        EGP_CONTRACT_NOT_FOUND,
        
        /// <remarks/>
        EGP_CONTRACT_HAS_DUPPLICATE_NUMBER,
        
        /// <remarks/>
        EGP_CONTRACT_INVOICE_PROHIBITED_MULTIPLE_INVOICE_CREATION,
        
        /// <remarks/>
        EGP_WRONG_RELATIONS,
        
        /// <remarks/>
        EGP_AWP_INVOICE_FIELD_DIFFERS,
        
        /// <remarks/>
        EGP_AWP_INVOICE_SNT_BASED_PRODUCT_FIELD_DIFFERS,
        
        /// <remarks/>
        EGP_CONTRACT_INVOCIE_FIELD_DIFFERS,
        
        /// <remarks/>
        EGP_DUPLICATE,
        
        /// <remarks/>
        EGP_ESF_PREFILL_ERROR,
        
        /// <remarks/>
        EGP_ESF_ROOT_DOCUMENT_PROHIBITED_STATUS,
        
        /// <remarks/>
        PIN_CODE_NOT_FOUND,
        
        /// <remarks/>
        PIN_TYPE_NOT_FOUND,
        
        /// <remarks/>
        PIN_CODE_OWNER_DIFFERS,
        
        /// <remarks/>
        SNT_TNVED_CODE_NOT_FOUND,
        
        /// <remarks/>
        SNT_TNVED_CODE_IS_BANNED,
        
        /// <remarks/>
        SNT_TNVED_CODE_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_TNVED_CODE_INCONSISTENT,
        
        /// <remarks/>
        SNT_TNVED_IS_EXCISABLE_IN_WRONG_SECTION,
        
        /// <remarks/>
        SNT_TNVED_ZVT_PROHIBITED,
        
        /// <remarks/>
        SNT_GSVS_CODE_INCONSISTENT,
        
        /// <remarks/>
        SNT_DECLARATION_NUMBER_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_CONDITIONALLY_RELEASED,
        
        /// <remarks/>
        SNT_PRODUCT_PERMISSIVE_DOCUMENT_NUMBER_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_NAME_NOT_EQUALS_WITH_PIN_PRODUCT_NAME,
        
        /// <remarks/>
        SNT_PRODUCTION_TYPE_NOT_EQUALS_WITH_PIN_PRODUCTTION_TYPE,
        
        /// <remarks/>
        SNT_PRODUCT_SPIRIT_PERCENT_NOT_EQUALS_WITH_PIN_SPIRIT_PERCENT,
        
        /// <remarks/>
        SNT_PRODUCT_SPIRIT_PERCENT_NOT_EQUALS_DB,
        
        /// <remarks/>
        SNT_PRODUCT_PRODUCT_ID_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_PRODUCT_ID_MUST_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_PRODUCT_ID_WRONG_FORMAT,
        
        /// <remarks/>
        SNT_PRODUCT_NUMBER_IN_DECLARATION_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_NUMBER_IN_DECLARATION_MUST_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_DECLARATION_NUMBER_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_DECLARATION_NUMBER_MUST_BE_EMPTY,
        
        /// <remarks/>
        SNT_PRODUCT_TRU_ORIGIN_CODE_WRONG,
        
        /// <remarks/>
        SNT_FIXED_CREATED,
        
        /// <remarks/>
        SNT_INVALID_PRODUCT_SET,
        
        /// <remarks/>
        SNT_INVALID_PRODUCT_COUNT,
        
        /// <remarks/>
        SNT_KOGD_NOT_FOUND,
        
        /// <remarks/>
        SNT_KOGD_NOT_NULL,
        
        /// <remarks/>
        SNT_SENDER_KOGD_NOT_EQUALS_OVD,
        
        /// <remarks/>
        SNT_RECIPIENT_KOGD_NOT_EQUALS_OVD,
        
        /// <remarks/>
        SNT_PACKAGE_TYPE_NOT_FOUND,
        
        /// <remarks/>
        SNT_MARKING_CODE_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_DIGITAL_MARK_COMPATIBILITY_ERROR,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_NUMBER_CANT_BE_EMPTY,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_NOT_FOUND,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_WRONG_STATUS,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_TNVED_NOT_EXPORT_CONTROL,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_SNT_NOT_EXPORT_IMPORT,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_TYPE_WRONG,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_SNT_DATA_WRONG,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_SNT_DATE_WRONG,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_REMAINDER_QUANTYTY_DEFICIENCY,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_HAS_LINK,
        
        /// <remarks/>
        SNT_PERMISSIVE_DOCUMENT_DUPLICATE,
        
        /// <remarks/>
        SNT_ALCOHOL_EXCEPT_BEER_PRODUCT_TARE_CAPACITY_INCORRECT,
        
        /// <remarks/>
        SNT_ALCOHOL_EXCEPT_BEER_PRODUCT_PRODUCTION_TYPE_INCORRECT,
        
        /// <remarks/>
        SNT_TOBACCO_PRODUCT_KOGD_OF_SENDER_NOT_NULL,
        
        /// <remarks/>
        SNT_TOBACCO_PRODUCT_KOGD_OF_SENDER_NOT_FOUND,
        
        /// <remarks/>
        SNT_TOBACCO_PRODUCT_KOGD_OF_RECIPIENT_NOT_FOUND,
        
        /// <remarks/>
        SNT_PRODUCT_KOGD_OF_RECIPIENT_NOT_EQUALS_OVD,
        
        /// <remarks/>
        SNT_PRODUCT_KOGD_OF_SENDER_NOT_EQUALS_OVD,
        
        /// <remarks/>
        SNT_PAWNEE_CUSTODIAN_PRODUCT_GOLDEN_TYPE_REQUIRED,
        
        /// <remarks/>
        SNT_PAWNEE_CUSTODIAN_SELLER_BUSINESS_PROFILE_TYPE_REQUIRED,
        
        /// <remarks/>
        SNT_OGD_MARKS_NOT_NULL,
        
        /// <remarks/>
        SNT_OGD_MARKS_DRIVER_IIN_NOT_FOUND,
        
        /// <remarks/>
        TAXPAYER_STORE_IS_DEFAULT,
        
        /// <remarks/>
        TAXPAYER_STORE_HAS_REMAINS,
        
        /// <remarks/>
        TAXPAYER_STORE_HAS_DEFAULT,
        
        /// <remarks/>
        TAXPAYER_STORE_UNNABLE_TO_CHANGE_STATUS,
        
        /// <remarks/>
        TAXPAYER_STORE_SYSTEM_CHANGE_STATUS_PROHIBITED,
        
        /// <remarks/>
        TAXPAYER_STORE_STATUS_INVALID,
        
        /// <remarks/>
        TAXPAYER_STORE_USER_NOT_FOUND,
        
        /// <remarks/>
        TAXPAYER_STORE_RESPONSIBLE_PERSON_IIN_NOT_FOUND,
        
        /// <remarks/>
        TAXPAYER_STORE_RESPONSIBLE_PERSON_DO_NOT_HAVE_PERMISSION,
        
        /// <remarks/>
        TAXPAYER_STORE_TIN_TRUSTER_CANNOT_CREATE_STORE,
        
        /// <remarks/>
        TAXPAYER_STORE_IS_SYSTEM_PROHIBIT_TO_MOVE_GOODS,
        
        /// <remarks/>
        TAXPAYER_STORE_PUBLIC_STORE_REQUEIRED,
        
        /// <remarks/>
        TAXPAYER_STORE_PUBLIC_STORE_ONLY_ONE_ALLOWED,
        
        /// <remarks/>
        SEZ_CODE_NOT_FOUND,
        
        /// <remarks/>
        SEZ_CODE_IS_NOT_ACTIVE,
        
        /// <remarks/>
        WRONG_XML_FORMAT,
        
        /// <remarks/>
        SESSION_CLOSED,
        
        /// <remarks/>
        DUPLICATE_DATA,
        
        /// <remarks/>
        WRONG_OPERATION,
        
        /// <remarks/>
        DUPLICATE_MESSAGE,
        
        /// <remarks/>
        DOCUMENT_NOT_FOUND,
        
        /// <remarks/>
        ACCESS_DENIED,
        
        /// <remarks/>
        INTERNAL_ERROR,
        
        /// <remarks/>
        WRONG_MESSAGE_TYPE,
        
        /// <remarks/>
        WRONG_MESSAGE_CLAZZ,
        
        /// <remarks/>
        KS_VERIFICATION_NDS_SUM_DIFFERS,
        
        /// <remarks/>
        KS_VERIFICATION_INVOICE_NOT_FOUND,
        
        /// <remarks/>
        KS_VERIFICATION_INCORRECT_STATUSES,
        
        /// <remarks/>
        OFD_UPDATE_LIMITS_EXCEED_LIMITS,
        
        /// <remarks/>
        OFD_LAST_EVENT_DATE_EXCEEDS_LIMITS,
        
        /// <remarks/>
        EXCISABLE_GOODS_MOVEMENT_PROHIBITED,
        
        /// <remarks/>
        MESSAGE_VALIDATION_ERROR,
        
        /// <remarks/>
        MPT_FIELD_PROHIBITED,
        
        /// <remarks/>
        STATIC_REPORT_KOGD_IS_NULL,
        
        /// <remarks/>
        STATIC_REPORT_DATE_FROM_MUST_BE_NULL,
        
        /// <remarks/>
        STATIC_REPORT_DATE_FROM_REQUIRED,
        
        /// <remarks/>
        STATIC_REPORT_DATE_TO_REQUIRED,
        
        /// <remarks/>
        STATIC_REPORT_DATE_FROM_IS_GRATER_THAN_DATE_TO,
        
        /// <remarks/>
        STATIC_REPORT_DATE_TO_TOO_LARGE,
        
        /// <remarks/>
        STATIC_REPORT_KOGD_NOT_FOUND,
        
        /// <remarks/>
        ESS_CERTIFICATE_TIN_NOT_EQUALS_TO_OWNER,
        
        /// <remarks/>
        ESS_CERTIFICATE_CANCELED,
        
        /// <remarks/>
        ESS_CERTIFICATE_EXPIRED,
        
        /// <remarks/>
        ESS_CERTIFICATE_NOT_EQUALS_TO_TNVED,
        
        /// <remarks/>
        ESS_CERTIFICATE_NOT_EQUALS_TO_PRODUCT_NAME,
        
        /// <remarks/>
        ESS_CERTIFICATE_NOT_EQUALS_TO_MEASURE_UNIT,
        
        /// <remarks/>
        ESS_CERTIFICATE_NOT_EQUALS_TO_DESTINATION_COUNTRY,
        
        /// <remarks/>
        ESS_CERTIFICATE_QUOTA_LIMIT_ERROR,
        
        /// <remarks/>
        ASSURANCE_PASSPORT_NOT_FOUND,
        
        /// <remarks/>
        TNVED_NOT_CORRESPOND_TO_PRODUCT_ID,
        
        /// <remarks/>
        LOCK_ACKQUIRING_TIME_EXCEEDED,
        
        /// <remarks/>
        UNKNOWN_VALUE,
        
        /// <remarks/>
        TAXPAYER_NOT_FOUND,
        
        /// <remarks/>
        WRONG_FORMAT,
        
        /// <remarks/>
        VALUES_DIFFERS,
        
        /// <remarks/>
        MATCHING_ZVT_DONE,
        
        /// <remarks/>
        NO_TNVED_PROCESSABLE_PRODUCTS,
        
        /// <remarks/>
        PROCESSING_ERROR,
        
        /// <remarks/>
        USER_VSTORE_SNT_SETTINGS_REQUEIRED,
        
        /// <remarks/>
        USER_VSTORE_DT_ZVT_SETTINGS_REQUEIRED,
        
        /// <remarks/>
        LOCKED_GOODS_MOVEMENT_PROHIBITED,
    }
}
