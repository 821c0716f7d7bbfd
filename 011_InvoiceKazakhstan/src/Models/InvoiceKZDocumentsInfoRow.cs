using TelbebexUtilityCenter;
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись таблицы InvoiceKZDocumentsInfo: документ ИС ЭСФ (ЭСФ или СНТ), связанный с продажей
    /// (OperType 2) или поставкой (OperType 1) склада с номером WhNumber
    /// </summary>
    public class InvoiceKZDocumentsInfoRow
    {
        public int Id { get; set; }
        public int OperType { get; set; }
        public int WhNumber { get; set; }
        public string DocumentId { get; set; }
        public string RegistrationNumber { get; set; }
        public string Number { get; set; }
        public bool IsFixed { get; set; }
        public bool IsCorrective { get; set; }
        public bool IsOnPaper { get; set; }
        public bool IsDeclaration { get; set; }
        public bool IsDeleted { get; set; }
        public DateTime Date { get; set; }
        public string Tin { get; set; }
        public bool IsOnSnt { get; set; }

        public InvoiceKZDocumentsInfoRow(int id, int operType, int whNumber, string documentId, string registrationNumber, string number,
            bool isFixed, bool isCorrective, bool isOnPaper, bool isDeclaration, bool isDeleted, DateTime date, string tin, bool isOnSnt)
        {
            Id = id;
            OperType = operType;
            WhNumber = whNumber;
            DocumentId = documentId;
            RegistrationNumber = registrationNumber;
            Number = number;
            IsFixed = isFixed;
            IsCorrective = isCorrective;
            IsOnPaper = isOnPaper;
            IsDeclaration = isDeclaration;
            IsDeleted = isDeleted;
            Date = date;
            Tin = tin;
            IsOnSnt = isOnSnt;
        }

        /// <summary>
        /// Есть ли запись документа с этим регистрационным номером (в том числе помеченная удалённой)
        /// </summary>
        public static bool HasDocument(string _registrationNumber, int _operType, string _tin)
        {
            return Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select COUNT(*) From InvoiceKZDocumentsInfo Where RegistrationNumber = ? AND OperType = ? AND Tin = ?",
                new object[] { _registrationNumber ?? "", _operType, _tin ?? "" })) > 0;
        }

        /// <summary>
        /// Есть ли у документа склада действующий (не удалённый) документ ИС ЭСФ
        /// </summary>
        public static bool HasDocument(int _whNumber, int _operType, string _tin)
        {
            return Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select COUNT(*) From InvoiceKZDocumentsInfo Where WhNumber = ? AND OperType = ? AND Tin = ? AND IsDeleted = 0",
                new object[] { _whNumber, _operType, _tin ?? "" })) > 0;
        }

        /// <summary>
        /// Номер последнего действующего документа ИС ЭСФ документа склада; пусто, если его нет
        /// </summary>
        public static string GetDocumentNumber(int _whNumber, int _operType, string _tin)
        {
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select Number From InvoiceKZDocumentsInfo Where WhNumber = ? AND OperType = ? AND Tin = ? AND IsDeleted = 0 Order By ID Desc",
                new object[] { _whNumber, _operType, _tin ?? "" }).Tables[0];
            return table.Rows.Count > 0 ? table.Rows[0]["Number"].ToString().Trim() : string.Empty;
        }

        public static void InsertDocumentsInfoRow(InvoiceKZDocumentsInfoRow row)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Insert Into InvoiceKZDocumentsInfo (OperType, WhNumber, DocumentID, RegistrationNumber, Number, IsFixed, IsCorrective, IsOnPaper, IsDeclaration, IsDeleted, Date, Tin, IsOnSnt) Values (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                new object[] { row.OperType, row.WhNumber, row.DocumentId ?? "", row.RegistrationNumber ?? "", row.Number ?? "",
                    row.IsFixed ? 1 : 0, row.IsCorrective ? 1 : 0, row.IsOnPaper ? 1 : 0, row.IsDeclaration ? 1 : 0, row.IsDeleted ? 1 : 0,
                    row.Date, row.Tin ?? "", row.IsOnSnt ? 1 : 0 });
        }

        /// <summary>
        /// Помечает документ удалённым (отвязанным от документа склада) или снимает пометку
        /// </summary>
        public static void MarkDocumentAsDeleted(string _registrationNumber, string _tin, bool _isDeleted)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Update InvoiceKZDocumentsInfo Set IsDeleted = ? Where RegistrationNumber = ? AND Tin = ?",
                new object[] { _isDeleted ? 1 : 0, _registrationNumber ?? "", _tin ?? "" });
        }

        /// <summary>
        /// Отозванный документ больше не закрывает документ склада: его запись помечается удалённой
        /// </summary>
        public static void MarkDocumentAsRevoked(string _registrationNumber, string _tin, bool _isRevoked)
        {
            MarkDocumentAsDeleted(_registrationNumber, _tin, _isRevoked);
        }

        /// <summary>
        /// Номер следующего дополнительного ЭСФ документа склада: номер документа склада, если
        /// дополнительных ещё нет, иначе наибольший номер дополнительного ЭСФ без двузначного
        /// суффикса, увеличенный на единицу
        /// </summary>
        public static string GetMaxAdditionalInvoiceDocNumber(string _whNumber, int _operType, bool _isOnSnt)
        {
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select Number From InvoiceKZDocumentsInfo Where WhNumber = ? AND OperType = ? AND IsCorrective = 1 AND IsOnSnt = ? AND IsDeleted = 0",
                new object[] { int.Parse(_whNumber), _operType, _isOnSnt ? 1 : 0 }).Tables[0];
            long max = 0;
            foreach (DataRow dr in table.Rows)
            {
                string number = dr["Number"].ToString().Trim();
                long value;
                if (number.Length > 2 && long.TryParse(number.Substring(0, number.Length - 2), out value) && value > max)
                    max = value;
            }
            return max > 0 ? (max + 1).ToString() : _whNumber;
        }
    }
}
