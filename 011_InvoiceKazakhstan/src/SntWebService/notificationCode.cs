namespace InvoiceKazakhstan.SntWebService {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public enum notificationCode {
        
        /// <remarks/>
        MANUFACTURE_DOC_DATE_AFTER_SNT_RELEASE,
        
        /// <remarks/>
        SNT_CANCEL_CONFIRM_WARNING,
    }
}
