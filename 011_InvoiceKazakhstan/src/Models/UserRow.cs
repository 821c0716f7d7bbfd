using TelbebexUtilityCenter;
using System;
using System.Data;
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись  с данными пользователя
    /// </summary>
    public class UserRow : INotifyPropertyChanged
    {
        /// <summary>
        /// The numbers run from OPERATOR 0 to OWNER 3. UserLevel is stored as a plain int, so
        /// values outside 0..3 pass through and cast to an undefined Userlevel without error.
        /// </summary>
        public enum Userlevel
        {
            OPERATOR = 0,
            MANAGER = 1,
            ADMINISTRATOR = 2,
            OWNER = 3
        }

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

        /// <summary>
        /// второе наименование
        /// </summary>
        private string name2;

        /// <summary>
        /// особо используемый
        /// </summary>
        private int isVeryUsed;

        /// <summary>
        /// Ид группы
        /// </summary>
        private int groupId;

        /// <summary>
        /// Пароль
        /// </summary>
        private string password;

        /// <summary>
        /// Уровень пользователя
        /// </summary>
        private int userLevel;

        /// <summary>
        /// Признак, означающий удалена ли запись
        /// </summary>
        private int deleted;

        /// <summary>
        /// Номер карточки
        /// </summary>
        private string cardNumber;

        /// <summary>
        /// Группа пользователя
        /// </summary>
        private UserGroupRow userGroup;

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

        /// <summary>
        /// второе Наименование
        /// </summary>
        public string Name2
        {
            get { return name2; }
            set
            {
                name2 = value;
                OnPropertyChanged("Name2");
            }
        }

        /// <summary>
        /// Пароль
        /// </summary>
        public string Password
        {
            get { return password; }
            set
            {
                password = value;
                OnPropertyChanged("Mol");
            }
        }

        /// <summary>
        /// Особо используемый
        /// </summary>
        public int IsVeryUsed
        {
            get { return isVeryUsed; }
            set
            {
                isVeryUsed = value;
                OnPropertyChanged("IsVeryUsed");
            }
        }

        /// <summary>
        /// Ид группы
        /// </summary>
        public int GroupId
        {
            get { return groupId; }
            set
            {
                groupId = value;
                OnPropertyChanged("GroupId");
            }
        }

        /// <summary>
        /// Уровень пользователя
        /// </summary>
        public int UserLevel
        {
            get { return userLevel; }
            set
            {
                userLevel = value;
                OnPropertyChanged("UserLevel");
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

        /// <summary>
        /// Номер карточки
        /// </summary>
        public string CardNumber
        {
            get { return cardNumber; }
            set
            {
                cardNumber = value;
                OnPropertyChanged("CardNumber");
            }
        }

        /// <summary>
        /// Группа пользователя
        /// </summary>
        public UserGroupRow UserGroup
        {
            get { return userGroup; }
            set
            {
                userGroup = value;
                OnPropertyChanged("UserGroup");
            }
        }

        #endregion

        /// <summary>
        /// Leaves UserGroup null, as the other constructors do.
        /// </summary>
        public UserRow() { }

        /// <summary>
        /// Does not fill UserGroup; call LoadUserGroupRow for that. ID, IsVeryUsed, GroupID,
        /// UserLevel and Deleted must be non-NULL int columns, or Field&lt;int&gt; throws. The
        /// strings are trimmed through ?., so a NULL stays null.
        /// </summary>
        public UserRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Code = _row.Field<string>("Code")?.Trim();
            Name = _row.Field<string>("Name")?.Trim();
            Name2 = _row.Field<string>("Name2")?.Trim();
            IsVeryUsed = _row.Field<int>("IsVeryUsed");
            GroupId = _row.Field<int>("GroupID");
            // Trimming also removes leading and trailing spaces from the password value as read.
            Password = _row.Field<string>("Password")?.Trim();
            UserLevel = _row.Field<int>("UserLevel");
            Deleted = _row.Field<int>("Deleted");
            CardNumber = _row.Field<string>("CardNumber")?.Trim();
        }
        /// <summary>
        /// The argument order differs from the order the DataRow is read in: password comes before
        /// isVeryUsed and groupId. Values are stored untrimmed.
        /// </summary>
        public UserRow(int id, string code, string name, string name2, string password, int isVeryUsed, int groupId,
            int userLevel, int deleted, string cardNumber)
        {
            Id = id;
            Code = code;
            Name = name;
            Name2 = name2;
            Password = password;
            IsVeryUsed = isVeryUsed;
            GroupId = groupId;
            UserLevel = userLevel;
            Deleted = deleted;
            CardNumber = cardNumber;
        }

        /// <summary>
        /// Загрузка записи группы пользователя
        /// </summary>
        /// <param name="_groupId">код группы</param>
        public void LoadUserGroupRow(int _groupId)
        {
            // Uses the id passed in, which need not equal GroupId. Rows[0] throws
            // IndexOutOfRangeException when no group has that ID. Each call replaces UserGroup
            // with a new object.
            UserGroup = new UserGroupRow(GlobalData.WHPro.dbApp.ExecuteDataset(
                "Direct Select * From UsersGroups Where ID = ?",
                _groupId).Tables[0].Rows[0]);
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
