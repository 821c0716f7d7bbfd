using TelbebexUtilityCenter;
using System;
using System.Data;
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись группы пользователей
    /// </summary>
    public class UserGroupRow : INotifyPropertyChanged
    {
        #region Поля
        /// <summary>
        /// Ид
        /// </summary>
        private int id;

        /// <summary>
        /// Код
        /// </summary>
        private string code;

        /// <summary>
        /// Наименование
        /// </summary>
        private string name;

        #endregion
        #region Свойства

        /// <summary>
        /// Ид
        /// </summary>
        public int Id
        {
            get { return id; }
            set
            {
                id = value;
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
        /// Наименование
        /// </summary>
        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                OnPropertyChanged("Name");
            }
        }
        #endregion

        /// <summary>
        /// Leaves Id at 0 and Code and Name null.
        /// </summary>
        public UserGroupRow() { }


        /// <summary>
        /// Values are stored as given, without trimming.
        /// </summary>
        public UserGroupRow(int _id, string _code, string _name)
        {
            Id = _id;
            Code = _code;
            Name = _name;
        }

        /// <summary>
        /// Code and Name are trimmed through ?. so a NULL stays null. ID must be a non-NULL int
        /// column, or Field&lt;int&gt; throws InvalidCastException.
        /// </summary>
        public UserGroupRow (DataRow _goodRow) 
        {
            Id = _goodRow.Field<int>("ID");
            Code = _goodRow.Field<string>("Code")?.Trim();
            Name = _goodRow.Field<string>("Name")?.Trim();
        }

        #region Всплывающее событие при изменении любого свойства класса

        /// <summary>
        /// Уведомляет интерфейс об изменениии определенного параметра,
        /// если в параметрах не указан ни один, то будут обновлены все параметры
        /// </summary>
        /// <param name="prop">Свойство, которое изменилось</param>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}
