/*
 * Holds a bindable record of one form and its processing details; each setter stores the value and
 * then raises PropertyChanged with the public property name, even when the value is unchanged.
 */
using System;
using InvoiceKazakhstan.UFormWebService;

namespace InvoiceKazakhstan.Models
{
 
    /// <summary>
    /// The constructor sets nothing, so UForm and the text fields stay null and the dates, id and
    /// Status keep their type defaults until assigned.
    /// </summary>
    public class MyUFormInfo : System.ComponentModel.INotifyPropertyChanged
    {
        private UFormV1 uForm;
        private long uFormId;
        private DateTime inputDate;
        private DateTime lastUpdateDate;
        private UFormStatusType status;
        private string cancelReason;
        private string registrationNumber;
        private string creatorLogin;

        // Properties
        public UFormV1 UForm
        {
            get { return uForm; }
            // Replacing UForm announces only UForm; the other properties are separate fields and
            // are not refreshed from the new form.
            set { uForm = value; OnPropertyChanged("UForm"); }
        }

        public long UFormId
        {
            get { return uFormId; }
            set { uFormId = value; OnPropertyChanged("UFormId"); }
        }

        public DateTime InputDate
        {
            get { return inputDate; }
            set { inputDate = value; OnPropertyChanged("InputDate"); }
        }

        public DateTime LastUpdateDate
        {
            get { return lastUpdateDate; }
            set { lastUpdateDate = value; OnPropertyChanged("LastUpdateDate"); }
        }

        public UFormStatusType Status
        {
            get { return status; }
            set { status = value; OnPropertyChanged("Status"); }
        }

        public string CancelReason
        {
            get { return cancelReason; }
            set { cancelReason = value; OnPropertyChanged("CancelReason"); }
        }

        public string RegistrationNumber
        {
            get { return registrationNumber; }
            set { registrationNumber = value; OnPropertyChanged("RegistrationNumber"); }
        }

        public string CreatorLogin
        {
            get { return creatorLogin; }
            set { creatorLogin = value; OnPropertyChanged("CreatorLogin"); }
        }

        // Constructor
        public MyUFormInfo()
        {
        }

        // Events
        

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")

        {

            // Each call builds a new event-args object carrying the given name, and nothing is
            // raised when no handler is attached.
            if (PropertyChanged != null)

                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));

        }
    }


  

}
