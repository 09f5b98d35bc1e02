using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using Microsoft.VisualBasic.CompilerServices;

namespace belroLorWebServices
{
    /// <summary>
    /// Holds the inputs and results of one contact lookup. Set ConnectionString and
    /// ContactDiscoveryQuery, call LookupContact, then read the result properties.
    /// </summary>
    public class ContactDiscovery
    {
        private string _strConnectionString;
        private string _strContactDiscoveryQuery;
        private string _strErrorMsg;
        private string _strCompanyIDGUID;
        private string _strContactIDGUID;
        private string _strContactID;
        private string _strCField1;
        private string _strCField2;
        private string _strCField3;
        private string _strCField4;
        private string _strCField5;
        private string _strCField6;
        private string _strCField7;
        private string _strCField8;
        private string _strCField9;
        private string _strCField10;
        private int _intNumRecords;

        public ContactDiscovery()
        {
        }

        public string ConnectionString
        {
            get
            {
                return _strConnectionString;
            }
            set
            {
                _strConnectionString = value;
            }
        }

        public string ContactDiscoveryQuery
        {
            get
            {
                return _strContactDiscoveryQuery;
            }
            set
            {
                _strContactDiscoveryQuery = value;
            }
        }

        public string ErrorMsg
        {
            get
            {
                return _strErrorMsg;
            }
            set
            {
                _strErrorMsg = value;
            }
        }

        public string ContactID
        {
            get
            {
                return _strContactID;
            }
            set
            {
                _strContactID = value;
            }
        }

        public string CompanyIDGUID
        {
            get
            {
                return _strCompanyIDGUID;
            }
            set
            {
                _strCompanyIDGUID = value;
            }
        }

        public string ContactIDGUID
        {
            get
            {
                return _strContactIDGUID;
            }
            set
            {
                _strContactIDGUID = value;
            }
        }

        public string CField1
        {
            get
            {
                return _strCField1;
            }
            set
            {
                _strCField1 = value;
            }
        }

        public string CField2
        {
            get
            {
                return _strCField2;
            }
            set
            {
                _strCField2 = value;
            }
        }

        public string CField3
        {
            get
            {
                return _strCField3;
            }
            set
            {
                _strCField3 = value;
            }
        }

        public string CField4
        {
            get
            {
                return _strCField4;
            }
            set
            {
                _strCField4 = value;
            }
        }

        public string CField5
        {
            get
            {
                return _strCField5;
            }
            set
            {
                _strCField5 = value;
            }
        }

        public string CField6
        {
            get
            {
                return _strCField6;
            }
            set
            {
                _strCField6 = value;
            }
        }

        public string CField7
        {
            get
            {
                return _strCField7;
            }
            set
            {
                _strCField7 = value;
            }
        }

        public string CField8
        {
            get
            {
                return _strCField8;
            }
            set
            {
                _strCField8 = value;
            }
        }

        public string CField9
        {
            get
            {
                return _strCField9;
            }
            set
            {
                _strCField9 = value;
            }
        }

        public string CField10
        {
            get
            {
                return _strCField10;
            }
            set
            {
                _strCField10 = value;
            }
        }

        /// <summary>
        /// Rows counted by the last lookup, capped at 3, so 3 means three or more matches.
        /// </summary>
        public int NumRecords
        {
            get
            {
                return _intNumRecords;
            }
            set
            {
                _intNumRecords = value;
            }
        }

        public bool LookupContact()
        {
            // Every result is reset first, so nothing from an earlier lookup carries into this
            // one.
            _strErrorMsg = "";
            _strContactID = "";
            _strCompanyIDGUID = "";
            _strContactIDGUID = "";
            _strCField1 = "";
            _strCField2 = "";
            _strCField3 = "";
            _strCField4 = "";
            _strCField5 = "";
            _strCField6 = "";
            _strCField7 = "";
            _strCField8 = "";
            _strCField9 = "";
            _strCField10 = "";

            bool bFoundRecord = false;
            int intRecordCount = 0;

            string strConnectionString = _strConnectionString;

            try
            {
                SqlDatabase database = new SqlDatabase(strConnectionString);

                SqlDataReader dr;
                string strSQL = "";
                bFoundRecord = false;
                strSQL = _strContactDiscoveryQuery;
                // The configured query runs as plain text, and the columns read below are matched
                // by name.
                dr = (SqlDataReader)database.ExecuteReader(CommandType.Text, strSQL);
                using (dr)
                while (dr.Read())
                {
                    bFoundRecord = true;
                    intRecordCount += 1;
                    // The third row only raises the count before leaving. The fields therefore
                    // hold the second row when two or more rows match, and the first row when only
                    // one does.
                    if (intRecordCount > 2) break;

                    // Each read has its own catch, so a missing column or a failed conversion
                    // affects only that field. The field stays empty, or keeps the previous row's
                    // value, and the others still load.
                    try { _strContactID = "" + Conversions.ToString(dr["ContactID"]); } catch (Exception) { }
                    // Casting DBNull to Guid throws, so a null ID leaves this field as it was.
                    try { _strCompanyIDGUID = "" + ((Guid)dr["CompanyIDGUID"]).ToString(); } catch (Exception) { }
                    try { _strContactIDGUID = "" + ((Guid)dr["ContactIDGUID"]).ToString(); } catch (Exception) { }
                    // Concatenating with "" turns DBNull into an empty string.
                    try { _strCField1 = "" + dr["CField1"]; } catch (Exception) { }
                    try { _strCField2 = "" + dr["CField2"]; } catch (Exception) { }
                    try { _strCField3 = "" + dr["CField3"]; } catch (Exception) { }
                    try { _strCField4 = "" + dr["CField4"]; } catch (Exception) { }
                    try { _strCField5 = "" + dr["CField5"]; } catch (Exception) { }
                    try { _strCField6 = "" + dr["CField6"]; } catch (Exception) { }
                    try { _strCField7 = "" + dr["CField7"]; } catch (Exception) { }
                    try { _strCField8 = "" + dr["CField8"]; } catch (Exception) { }
                    try { _strCField9 = "" + dr["CField9"]; } catch (Exception) { }
                    try { _strCField10 = "" + dr["CField10"]; } catch (Exception) { }
                }
                dr = null;
                database = null;
            }
            catch (Exception ex)
            {
                // Any failure in connecting, running or reading reports no match. The reason is
                // kept in ErrorMsg as "Source - Message".
                bFoundRecord = false;
                _strErrorMsg = ex.Source + " - " + ex.Message;
            }

            // This is also set after a failure, so it may count rows read before the error.
            _intNumRecords = intRecordCount;
            return bFoundRecord;
        }
    }
}
