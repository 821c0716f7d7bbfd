/*
 * Holds one company registration record (identity, contact, tax and bank details, owning user and
 * timestamp, default and deleted flags) and tells bound views about each change. A record is
 * filled either from a DataRow, whose string columns are trimmed and may be null, or from a
 * constructor that takes every value in order. Both paths go through the property setters. Each
 * setter stores its value and then calls OnPropertyChanged with the property's own name. That call
 * raises PropertyChanged only when someone has subscribed.
 */
using TelbebexUtilityCenter;
using System;
using System.Data;
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись с регистрационными данными фирмы
    /// </summary>
    public class RegistrationRow : INotifyPropertyChanged
    {
        #region Поля     

        /// <summary>
        /// Код записи
        /// </summary>
        private int id;

        /// <summary>
        /// Код
        /// </summary>
        private string code;

        /// <summary>
        /// Полное наименование
        /// </summary>
        private string company;

        /// <summary>
        /// Мол
        /// </summary>
        private string mol;

        /// <summary>
        /// Город
        /// </summary>
        private string city;

        /// <summary>
        /// Адрес
        /// </summary>
        private string address;

        /// <summary>
        /// Телефон
        /// </summary>
        private string phone;

        /// <summary>
        /// Факс
        /// </summary>
        private string fax;

        /// <summary>
        /// Email
        /// </summary>
        private string email;

        /// <summary>
        /// Налоговый номер
        /// </summary>
        private string taxNo;

        /// <summary>
        /// Булстат
        /// </summary>
        private string bulstat;

        /// <summary>
        /// Имя баннка
        /// </summary>
        private string bankName;

        /// <summary>
        /// Код банка
        /// </summary>
        private string bankCode;

        /// <summary>
        /// Банковский счет
        /// </summary>
        private string bankAcct;

        /// <summary>
        /// Банковский счет НДС
        /// </summary>
        private string bankVatAcct;

        /// <summary>
        /// Код пользователя
        /// </summary>
        private int userId;

        /// <summary>
        /// Актуальное время записи
        /// </summary>
        private DateTime userRealTime;

        /// <summary>
        /// Признак, означающий является ли эта запись по умолчанию
        /// </summary>
        private int isDefault;

        /// <summary>
        /// Поле комментария
        /// </summary>
        private string note1;

        /// <summary>
        /// Поле комментария
        /// </summary>
        private string note2;

        /// <summary>
        /// Признак, означающий удалена ли запись
        /// </summary>
        private int deleted;
        #endregion

        #region Свойства

        /// <summary>
        /// Код записи
        /// </summary>
        public int Id
        {
            // The getter returns the stored field directly; no property in this class computes or
            // validates its value.
            get { return id; }
            set
            {
                // The setter has no equality check, so assigning the same Id again still raises a
                // change notification.
                id = value;
                // The string passed here must match the property name exactly, because binding
                // clients compare PropertyChangedEventArgs.PropertyName with the name they bound
                // to; a mismatch leaves the view stale.
                OnPropertyChanged("Id");
            }
        }

        /// <summary>
        /// Код
        /// </summary>
        public string Code
        {
            get { return code; }
            set
            {
                code = value;
                OnPropertyChanged("Code");
            }
        }

        /// <summary>
        /// Полное наименование
        /// </summary>
        public string Company
        {
            get { return company; }
            set
            {
                company = value;
                OnPropertyChanged("Company");
            }
        }

        /// <summary>
        /// Мол
        /// </summary>
        public string Mol
        {
            get { return mol; }
            set
            {
                mol = value;
                OnPropertyChanged("Mol");
            }
        }

        /// <summary>
        /// Город
        /// </summary>
        public string City
        {
            get { return city; }
            set
            {
                city = value;
                OnPropertyChanged("City");
            }
        }

        /// <summary>
        /// Адрес
        /// </summary>
        public string Address
        {
            get { return address; }
            set
            {
                address = value;
                OnPropertyChanged("Address");
            }
        }

        /// <summary>
        /// Телефон
        /// </summary>
        public string Phone
        {
            get { return phone; }
            set
            {
                phone = value;
                OnPropertyChanged("Phone");
            }
        }

        /// <summary>
        /// Факс
        /// </summary>
        public string Fax
        {
            get { return fax; }
            set
            {
                fax = value;
                OnPropertyChanged("Fax");
            }
        }

        /// <summary>
        /// Email
        /// </summary>
        public string Email
        {
            get { return email; }
            set
            {
                email = value;
                OnPropertyChanged("Email");
            }
        }

        /// <summary>
        /// Налоговый номер
        /// </summary>
        public string TaxNo
        {
            get { return taxNo; }
            set
            {
                taxNo = value;
                // TaxNo, like every text field here, is a plain string with no format check, so
                // any value from the database or caller is accepted unchanged.
                OnPropertyChanged("TaxNo");
            }
        }

        /// <summary>
        /// Булстат
        /// </summary>
        public string Bulstat
        {
            get { return bulstat; }
            set
            {
                bulstat = value;
                OnPropertyChanged("Bulstat");
            }
        }

        /// <summary>
        /// Имя баннка
        /// </summary>
        public string BankName
        {
            get { return bankName; }
            set
            {
                bankName = value;
                OnPropertyChanged("BankName");
            }
        }

        /// <summary>
        /// Код банка
        /// </summary>
        public string BankCode
        {
            get { return bankCode; }
            set
            {
                bankCode = value;
                OnPropertyChanged("BankCode");
            }
        }

        /// <summary>
        /// Банковский счет
        /// </summary>
        public string BankAcct
        {
            get { return bankAcct; }
            set
            {
                bankAcct = value;
                OnPropertyChanged("BankAcct");
            }
        }

        /// <summary>
        /// Банковский счет НДС
        /// </summary>
        public string BankVatAcct
        {
            get { return bankVatAcct; }
            set
            {
                bankVatAcct = value;
                OnPropertyChanged("BankVatAcct");
            }
        }

        /// <summary>
        /// Код пользователя
        /// </summary>
        public int UserId
        {
            get { return userId; }
            set
            {
                userId = value;
                // UserId is stored as a bare int; this class holds no reference to the user row it
                // points at.
                OnPropertyChanged("UserId");
            }
        }

        /// <summary>
        /// Актуальное время записи
        /// </summary>
        public DateTime UserRealTime
        {
            get { return userRealTime; }
            set
            {
                // UserRealTime is a non-nullable DateTime, so a record built with the
                // parameterless constructor holds DateTime.MinValue until it is set.
                userRealTime = value;
                OnPropertyChanged("UserRealTime");
            }
        }


        /// <summary>
        /// Признак, является ли эта запись по умолчанию
        /// </summary>
        public int IsDefault
        {
            get { return isDefault; }
            set
            {
                // IsDefault and Deleted are ints, not bools; nothing here restricts them to 0 or
                // 1, so any integer passes through to bindings.
                isDefault = value;
                OnPropertyChanged("IsDefault");
            }
        }

        /// <summary>
        /// Поле комментария
        /// </summary>
        public string Note1
        {
            get { return note1; }
            set
            {
                note1 = value;
                OnPropertyChanged("Note1");
            }
        }

        /// <summary>
        /// Поле комментария
        /// </summary>
        public string Note2
        {
            get { return note2; }
            set
            {
                note2 = value;
                OnPropertyChanged("Note2");
            }
        }

        /// <summary>
        /// Признак, означающий удалена ли запись
        /// </summary>
        public int Deleted
        {
            get { return deleted; }
            set
            {
                deleted = value;
                OnPropertyChanged("Deleted");
            }
        }
        #endregion

        /// <summary>
        /// Leaves every field at its default (strings null, ints 0, UserRealTime at
        /// DateTime.MinValue); callers set properties afterwards, and each assignment raises a
        /// notification.
        /// </summary>
        public RegistrationRow() { }

        /// <summary>
        /// Reads the row by column name; the row must contain every column listed below or the
        /// lookup throws, so a query feeding this constructor has to select all of them.
        /// </summary>
        public RegistrationRow(DataRow _row)
        {
            // Field<int> cannot represent DBNull, so a null ID, UserID, IsDefault or Deleted makes
            // this constructor throw instead of defaulting to 0.
            Id = _row.Field<int>("ID");
            // Field<string> returns null for DBNull, and ?. keeps that null instead of calling
            // Trim on it; non-null values lose surrounding whitespace, so "  A1  " becomes "A1".
            Code = _row.Field<string>("Code")?.Trim();
            Company = _row.Field<string>("Company")?.Trim();
            Mol = _row.Field<string>("MOL")?.Trim();
            City = _row.Field<string>("City")?.Trim();
            Address = _row.Field<string>("Address")?.Trim();
            Phone = _row.Field<string>("Phone")?.Trim();
            Fax = _row.Field<string>("Fax")?.Trim();
            // The column names do not always equal the property names (MOL, eMail, BankVATAcct,
            // UserID), so renaming either side means editing these strings.
            Email = _row.Field<string>("eMail")?.Trim();
            TaxNo = _row.Field<string>("TaxNo")?.Trim();
            Bulstat = _row.Field<string>("Bulstat")?.Trim();
            BankName = _row.Field<string>("BankName")?.Trim();
            BankCode = _row.Field<string>("BankCode")?.Trim();
            BankAcct = _row.Field<string>("BankAcct")?.Trim();
            BankVatAcct = _row.Field<string>("BankVATAcct")?.Trim();
            UserId = _row.Field<int>("UserID");
            // As with the int columns, a DBNull UserRealTime throws here because DateTime is a
            // value type.
            UserRealTime = _row.Field<DateTime>("UserRealTime");
            IsDefault = _row.Field<int>("IsDefault");
            Note1 = _row.Field<string>("Note1")?.Trim();
            Note2 = _row.Field<string>("Note2")?.Trim();
            Deleted = _row.Field<int>("Deleted");
        }
        /// <summary>
        /// Takes every value in declaration order and stores it as given, without the trimming the
        /// DataRow constructor applies, so padded strings stay padded.
        /// </summary>
        public RegistrationRow(int id, string code, string company, string mol, string city, string address, string phone,
            string fax, string email, string taxNo, string bulstat, string bankName, string bankCode, string bankAcct, string bankVatAcct,
            int userId, DateTime userRealTime, int isDefault, string note1, string note2, int deleted)
        {
            // Each setter raises PropertyChanged, but no handler can be attached during
            // construction, so these calls only store the values.
            Id = id;
            Code = code;
            Company = company;
            Mol = mol;
            City = city;
            Address = address;
            Phone = phone;
            Fax = fax;
            Email = email;
            TaxNo = taxNo;
            Bulstat = bulstat;
            BankName = bankName;
            BankCode = bankCode;
            BankAcct = bankAcct;
            BankVatAcct = bankVatAcct;
            UserId = userId;
            UserRealTime = userRealTime;
            IsDefault = isDefault;
            Note1 = note1;
            Note2 = note2;
            Deleted = deleted;
        }

        #region Всплывающее событие при изменении любого свойства класса

        /// <summary>
        /// Уведомляет интерфейс об изменениии определенного параметра,
        /// если в параметрах не указан ни один, то будут обновлены все параметры
        /// </summary>
        /// <param name="prop">Свойство, которое изменилось</param>
        public void OnPropertyChanged(string prop = "")
        {
            // Without subscribers the event field is null, and invoking it would throw
            // NullReferenceException.
            if (PropertyChanged != null)
            {
                // The sender is this record, so a handler shared by many rows can tell which one
                // changed.
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}
