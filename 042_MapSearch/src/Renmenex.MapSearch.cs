using System;
using System.Collections.Generic;
using System.Text;

using System.Data.SqlClient;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Data;
using System.Text.RegularExpressions;

using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data.Odbc;
using System.Data.OleDb;

using Renmenex.Utility;
using Renmenex.ContentUpdate;



namespace MapSearch
{
    public class Address : ProcessBase
    {

        /*
         * Constructor for Address
         */
        public Address()
        {
            // Initialize member variables
            mName = "";
            mZusatz = "";
            mStrasse = "";
            mPlz = 0;
            mOrt = "";
            mTelefon = "";
            mEmail = "";
            mWeb = "";
            mFax = "";
            mZeiten = "";
            mLaengenGrad = 0.0;
            mBreitenGrad = 0.0;
            mFilialeTyp0 = 0;
            mFilialeTyp1 = 0;
            mFilialeTyp2 = 0;
            mFilialeTyp3 = 0;
            mFilialeTyp4 = 0;
            mFilialeTyp5 = 0;

            // Log
            WriteDebugInfo("Initialized instance for Address.");
        }


        /*
         * Destructor for Address
         */
        ~Address()
        {
            // Log
            WriteDebugInfo("Deleted instance for Address.");
        }


        /*
         * Properties of Address
         */
        public int AddressID
        {
            get { return this.mAddressID; }
            set { this.mAddressID = value; }
        }

        public int FilialeTyp0
        {
            get { return this.mFilialeTyp0; }
            set { this.mFilialeTyp0 = value; }
        }

        public int FilialeTyp1
        {
            get { return this.mFilialeTyp1; }
            set { this.mFilialeTyp1 = value; }
        }
        public int FilialeTyp2
        {
            get { return this.mFilialeTyp2; }
            set { this.mFilialeTyp2 = value; }
        }
        public int FilialeTyp3
        {
            get { return this.mFilialeTyp3; }
            set { this.mFilialeTyp3 = value; }
        }
        public int FilialeTyp4
        {
            get { return this.mFilialeTyp4; }
            set { this.mFilialeTyp4 = value; }
        }
        public int FilialeTyp5
        {
            get { return this.mFilialeTyp5; }
            set { this.mFilialeTyp5 = value; }
        }

        public double BreitenGrad
        {
            get { return this.mBreitenGrad; }
            set { this.mBreitenGrad = value; }
        }
        public double LaengenGrad
        {
            get { return this.mLaengenGrad; }
            set { this.mLaengenGrad = value; }
        }

        public string Zeiten
        {
            get { return this.mZeiten; }
            set { this.mZeiten = value; }
        }

        public string Fax
        {
            get { return this.mFax; }
            set { this.mFax = value; }
        }

        public string Web
        {
            get { return this.mWeb; }
            set { this.mWeb = value; }
        }

        public string Email
        {
            get { return this.mEmail; }
            set { this.mEmail = value; }
        }

        public string Telefon
        {
            get { return this.mTelefon; }
            set { this.mTelefon = value; }
        }

        public string Ort
        {
            get { return this.mOrt; }
            set { this.mOrt = value; }
        }

        public int Plz
        {
            get { return this.mPlz; }
            set { this.mPlz = value; }
        }

        public string Strasse
        {
            get { return this.mStrasse; }
            set { this.mStrasse = value; }
        }

        public string Zusatz
        {
            get { return this.mZusatz; }
            set { this.mZusatz = value; }
        }

        public string Name
        {
            get { return this.mName; }
            set { this.mName = value; }
        }
        public string ExternalID
        {
            get { return this.mExternalID; }
            set { this.mExternalID = value; }
        }


        /*
         * OnStart override for Address
         */
        public override void OnStart()
        {
            // Get absolute path of Value1 and Value2
            string pathRead = CUUtility.GetAbsolutePath(base.Task.Value1.Trim());
            string pathArchive = CUUtility.GetAbsolutePath(base.Task.Value2.Trim());

            // Import file if the directory in value1 exists
            if (pathRead.Length > 0 && Directory.Exists(pathRead))
            {
                // Create archive directory if it doesn't exist
                if (pathArchive.Length > 0)
                    if (!Directory.Exists(pathArchive))
                        Directory.CreateDirectory(pathArchive);

                // Get instance of current  directory
                DirectoryInfo dir = new DirectoryInfo(pathRead);

                // Get all files in current directory with the file ending xls* (xls or xlsx)
                FileSystemInfo[] fileInfo = dir.GetFileSystemInfos("*.xls*");

                // Sorting file infos by date and time to prevent concurrent import events
                Array.Sort<FileSystemInfo>(fileInfo, 
                    delegate(FileSystemInfo a, FileSystemInfo b)
                    {
                        return a.LastWriteTime.CompareTo(b.LastWriteTime);
                    }
                );


                // Log
                WriteMessage(" Total files: " + fileInfo.Length);

                foreach (FileInfo file in fileInfo)
                {
                    // Log
                    WriteMessage(" Execute file path:" + file.FullName);

                    // Import file
                    bool importfile = ImportExcelXLS(file.FullName);

                    // Archive
                    if (importfile)
                    {
                        if (pathArchive.Length > 0)
                            UtilCommon.ArchiveFile(file.FullName, file.Name,
                                                            pathArchive, true, true);
                    }
                }
            }
        }


        /*
         * Load address from the database.
         */
        public void Load(int AddressID)
        {
            WriteDebugInfo("\nLoading address.");

            // SQL string
            string strSQL = "SELECT * FROM FILIALE_ADRESSE t WHERE t.ID_Adresse = " + Convert.ToString(AddressID);
            WriteDebugInfo("SQL: " + strSQL);


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();


            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);
                // create a reader
                SqlDataReader myReader = myCommand.ExecuteReader();
                // read data from database
                while (myReader.Read())
                {
                    this.mAddressID = AddressID;
                    if (!myReader.IsDBNull(1)) this.mName = myReader.GetString(1);
                    if (!myReader.IsDBNull(2)) this.mZusatz = myReader.GetString(2);
                    if (!myReader.IsDBNull(3)) this.mStrasse = myReader.GetString(3);
                    if (!myReader.IsDBNull(4)) this.mPlz = myReader.GetInt32(4);
                    if (!myReader.IsDBNull(5)) this.mOrt = myReader.GetString(5);
                    if (!myReader.IsDBNull(6)) this.mTelefon = myReader.GetString(6);
                    if (!myReader.IsDBNull(7)) this.mEmail = myReader.GetString(7);
                    if (!myReader.IsDBNull(8)) this.mWeb = myReader.GetString(8);
                    if (!myReader.IsDBNull(9)) this.mFax = myReader.GetString(9);
                    if (!myReader.IsDBNull(10)) this.mZeiten = myReader.GetString(10);
                    if (!myReader.IsDBNull(11)) this.mLaengenGrad = myReader.GetDouble(11);
                    if (!myReader.IsDBNull(12)) this.mBreitenGrad = myReader.GetDouble(12);
                    if (!myReader.IsDBNull(13)) this.mFilialeTyp0 = myReader.GetInt32(13);
                    if (!myReader.IsDBNull(14)) this.mFilialeTyp1 = myReader.GetInt32(14);
                    if (!myReader.IsDBNull(15)) this.mFilialeTyp2 = myReader.GetInt32(15);
                    if (!myReader.IsDBNull(16)) this.mFilialeTyp3 = myReader.GetInt32(16);
                    if (!myReader.IsDBNull(17)) this.mFilialeTyp4 = myReader.GetInt32(17);
                    if (!myReader.IsDBNull(18)) this.mFilialeTyp5 = myReader.GetInt32(18);
                    if (!myReader.IsDBNull(19)) this.mExternalID = myReader.GetString(19);
                }

                // close reader
                myReader.Close();

                // Log
                WriteDebugInfo("Loaded address from database for id " + Convert.ToString(AddressID) + "\n");
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Fills GridView.
         */
        public void FillGrid(GridView grid, string clauselKey, string clauselValue, string sortingValue, string sortingOrder)
        {
            WriteDebugInfo("\nFilling gridview.");
            
            string strSQL =
@"SELECT t.ID_Adresse, t.Name, t.Zusatz, t.Plz, t.Ort,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 1 and t.fk_filialetype0 <> 0) as type0,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 2 and t.fk_filialetype1 <> 0) as type1,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 3 and t.fk_filialetype2 <> 0) as type2,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 4 and t.fk_filialetype3 <> 0) as type3,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 5 and t.fk_filialetype4 <> 0) as type4,
                                (select d.description from FILIALE_TYPE d where d.id_filialetype = 6 and t.fk_filialetype5 <> 0) as type5
                                FROM FILIALE_ADRESSE t ";


            // Add WHERE
            if ("" != clauselKey.Trim() && "" != clauselValue.Trim())
                strSQL += "WHERE t.[" + clauselKey.Trim().Replace("]", "]]") + "] LIKE @ClauselValue ";

            // Add ORDER BY
            if ("" != sortingValue.Trim() && Regex.IsMatch(sortingValue.Trim(), @"^[A-Za-z_][A-Za-z0-9_\.]*$"))
            {
                strSQL += "ORDER BY " + sortingValue.Trim() + " ";
                if ("ASC" == sortingOrder.Trim().ToUpper() || "DESC" == sortingOrder.Trim().ToUpper()) strSQL += sortingOrder.Trim();
            }

            // Log
            WriteDebugInfo("SQL: " + strSQL);


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();


            try
            {
                // create a adapter object
                SqlDataAdapter myAdapter = new SqlDataAdapter(strSQL, myConnection);
                myAdapter.SelectCommand.Parameters.AddWithValue("@ClauselValue", "%" + clauselValue.Trim() + "%");
                // create a data set
                DataSet myDataSet = new DataSet();
                // fill data set
                myAdapter.Fill(myDataSet);

                // bind the result to the grid
                grid.DataSource = myDataSet;
                grid.DataBind();

                // Log
                WriteDebugInfo("Gridview filled.\n");
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Insert an entry into the database.
         */
        public void InsertAddress(string extId, string name, string zusatz, string strasse, string plz, string ort, string telefon, 
                                string email, string web, string fax, string zeiten, string laengengrad, string breitengrad, 
                                string fk_FilialeType0, string fk_FilialeType1, string fk_FilialeType2, string fk_FilialeType3, 
                                string fk_FilialeType4, string fk_FilialeType5)
        {
            // Check for NULL
            if (String.IsNullOrEmpty(extId)) extId = "";
            if ("" == name || null == name) name = "";
            if ("" == zusatz || null == zusatz) zusatz = "";
            if ("" == strasse || null == strasse) strasse = "";
            if ("" == plz || null == plz) plz = "0";
            if ("" == ort || null == ort) ort = "";
            if ("" == telefon || null == telefon) telefon = "";
            if ("" == email || null == email) email = "";
            if ("" == web || null == web) web = "";
            if ("" == fax || null == fax) fax = "";
            if ("" == zeiten || null == zeiten) zeiten = "";
            if ("" == laengengrad || null == laengengrad) laengengrad = "0.0";
            if ("" == breitengrad || null == breitengrad) breitengrad = "0.0";
            if ("" == fk_FilialeType0 || null == fk_FilialeType0) fk_FilialeType0 = "false";
            if ("" == fk_FilialeType1 || null == fk_FilialeType1) fk_FilialeType1 = "false";
            if ("" == fk_FilialeType2 || null == fk_FilialeType2) fk_FilialeType2 = "false";
            if ("" == fk_FilialeType3 || null == fk_FilialeType3) fk_FilialeType3 = "false";
            if ("" == fk_FilialeType4 || null == fk_FilialeType4) fk_FilialeType4 = "false";
            if ("" == fk_FilialeType5 || null == fk_FilialeType5) fk_FilialeType5 = "false";
            if ("false" == fk_FilialeType0.ToLower()) fk_FilialeType0 = "0"; else fk_FilialeType0 = "1";
            if ("false" == fk_FilialeType1.ToLower()) fk_FilialeType1 = "0"; else fk_FilialeType1 = "1";
            if ("false" == fk_FilialeType2.ToLower()) fk_FilialeType2 = "0"; else fk_FilialeType2 = "1";
            if ("false" == fk_FilialeType3.ToLower()) fk_FilialeType3 = "0"; else fk_FilialeType3 = "1";
            if ("false" == fk_FilialeType4.ToLower()) fk_FilialeType4 = "0"; else fk_FilialeType4 = "1";
            if ("false" == fk_FilialeType5.ToLower()) fk_FilialeType5 = "0"; else fk_FilialeType5 = "1";

            // Assert values
            if (!AssertValues(extId, name, zusatz, strasse, plz, ort, telefon, email, web, fax, zeiten, laengengrad, breitengrad, 
                                fk_FilialeType0, fk_FilialeType1, fk_FilialeType2, fk_FilialeType3, fk_FilialeType4, fk_FilialeType5))
                return;

            WriteDebugInfo("\nInserting address.");

            // SQL string
            string strSQL = @"INSERT INTO FILIALE_ADRESSE (ExtId, Name, Zusatz, Strasse, Plz, Ort, Telefon, Email, 
                                                           Web, Fax, Zeiten, Laengengrad, Breitengrad,
                                                            fk_FilialeType0, fk_FilialeType1, fk_FilialeType2, fk_FilialeType3,
                                                            fk_FilialeType4, fk_FilialeType5) 
                            VALUES (@ExtId, @Name, @Zusatz, @Strasse, @Plz, @Ort, @Telefon, @Email, 
                                    @Web, @Fax, @Zeiten, @Laengengrad, @Breitengrad, 
                                    @fk_FilialeType0, @fk_FilialeType1, @fk_FilialeType2, @fk_FilialeType3, @fk_FilialeType4, @fk_FilialeType5)";


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();


            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // create and add parameters
                SqlParameter[] paramArray = new SqlParameter[19];
                paramArray[0] = new SqlParameter("@Name", SqlDbType.VarChar, 50);
                paramArray[0].Value = name.Trim();
                paramArray[1] = new SqlParameter("@Zusatz", SqlDbType.VarChar, 50);
                paramArray[1].Value = zusatz.Trim();
                paramArray[2] = new SqlParameter("@Strasse", SqlDbType.VarChar, 50);
                paramArray[2].Value = strasse.Trim();
                paramArray[3] = new SqlParameter("@Plz", SqlDbType.Int, 32);
                paramArray[3].Value = plz;
                paramArray[4] = new SqlParameter("@Ort", SqlDbType.VarChar, 50);
                paramArray[4].Value = ort.Trim();
                paramArray[5] = new SqlParameter("@Telefon", SqlDbType.VarChar, 50);
                paramArray[5].Value = telefon.Trim();
                paramArray[6] = new SqlParameter("@Email", SqlDbType.VarChar, 50);
                paramArray[6].Value = email.Trim();
                paramArray[7] = new SqlParameter("@Web", SqlDbType.VarChar, 50);
                paramArray[7].Value = web.Trim();
                paramArray[8] = new SqlParameter("@Fax", SqlDbType.VarChar, 50);
                paramArray[8].Value = fax.Trim();
                paramArray[9] = new SqlParameter("@Zeiten", SqlDbType.VarChar, 500);
                paramArray[9].Value = zeiten.Trim();
                paramArray[10] = new SqlParameter("@Laengengrad", SqlDbType.Float);
                paramArray[10].Value = laengengrad;
                paramArray[11] = new SqlParameter("@Breitengrad", SqlDbType.Float);
                paramArray[11].Value = breitengrad;
                paramArray[12] = new SqlParameter("@fk_FilialeType0", SqlDbType.Int, 32);
                paramArray[12].Value = fk_FilialeType0;
                paramArray[13] = new SqlParameter("@fk_FilialeType1", SqlDbType.Int, 32);
                paramArray[13].Value = fk_FilialeType1;
                paramArray[14] = new SqlParameter("@fk_FilialeType2", SqlDbType.Int, 32);
                paramArray[14].Value = fk_FilialeType2;
                paramArray[15] = new SqlParameter("@fk_FilialeType3", SqlDbType.Int, 32);
                paramArray[15].Value = fk_FilialeType3;
                paramArray[16] = new SqlParameter("@fk_FilialeType4", SqlDbType.Int, 32);
                paramArray[16].Value = fk_FilialeType4;
                paramArray[17] = new SqlParameter("@fk_FilialeType5", SqlDbType.Int, 32);
                paramArray[17].Value = fk_FilialeType5;
                paramArray[18] = new SqlParameter("@ExtId", SqlDbType.VarChar, 50);
                paramArray[18].Value = extId.Trim();
                myCommand.Parameters.AddRange(paramArray);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (insert) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();

                // get the ID_Adresse of the newly inserted row
                myCommand.CommandText = "SELECT @@IDENTITY";
                int newID = Convert.ToInt32(myCommand.ExecuteScalar());

                // Log
                WriteDebugInfo("Inserted values into row " + Convert.ToString(newID) + ".\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Update an entry in the database.
         */
        public void UpdateAddress(int AddressID, string extId, string name, string zusatz, string strasse, string plz, string ort, string telefon, 
                                string email, string web, string fax, string zeiten, string laengengrad, string breitengrad, 
                                string fk_FilialeType0, string fk_FilialeType1, string fk_FilialeType2, string fk_FilialeType3, 
                                string fk_FilialeType4, string fk_FilialeType5)
        {
            // Check for NULL
            if (String.IsNullOrEmpty(extId)) extId = "";
            if ("" == name || null == name) name = "";
            if ("" == zusatz || null == zusatz) zusatz = "";
            if ("" == strasse || null == strasse) strasse = "";
            if ("" == plz || null == plz) plz = "0";
            if ("" == ort || null == ort) ort = "";
            if ("" == telefon || null == telefon) telefon = "";
            if ("" == email || null == email) email = "";
            if ("" == web || null == web) web = "";
            if ("" == fax || null == fax) fax = "";
            if ("" == zeiten || null == zeiten) zeiten = "";
            if ("" == laengengrad || null == laengengrad) laengengrad = "0.0";
            if ("" == breitengrad || null == breitengrad) breitengrad = "0.0";
            if ("" == fk_FilialeType0 || null == fk_FilialeType0) fk_FilialeType0 = "false";
            if ("" == fk_FilialeType1 || null == fk_FilialeType1) fk_FilialeType1 = "false";
            if ("" == fk_FilialeType2 || null == fk_FilialeType2) fk_FilialeType2 = "false";
            if ("" == fk_FilialeType3 || null == fk_FilialeType3) fk_FilialeType3 = "false";
            if ("" == fk_FilialeType4 || null == fk_FilialeType4) fk_FilialeType4 = "false";
            if ("" == fk_FilialeType5 || null == fk_FilialeType5) fk_FilialeType5 = "false";
            if ("false" == fk_FilialeType0.ToLower()) fk_FilialeType0 = "0"; else fk_FilialeType0 = "1";
            if ("false" == fk_FilialeType1.ToLower()) fk_FilialeType1 = "0"; else fk_FilialeType1 = "1";
            if ("false" == fk_FilialeType2.ToLower()) fk_FilialeType2 = "0"; else fk_FilialeType2 = "1";
            if ("false" == fk_FilialeType3.ToLower()) fk_FilialeType3 = "0"; else fk_FilialeType3 = "1";
            if ("false" == fk_FilialeType4.ToLower()) fk_FilialeType4 = "0"; else fk_FilialeType4 = "1";
            if ("false" == fk_FilialeType5.ToLower()) fk_FilialeType5 = "0"; else fk_FilialeType5 = "1";

            // Assert values
            if (!AssertValues(extId, name, zusatz, strasse, plz, ort, telefon, email, web, fax, zeiten, laengengrad, breitengrad, 
                                fk_FilialeType0, fk_FilialeType1, fk_FilialeType2, fk_FilialeType3, fk_FilialeType4, fk_FilialeType5))
                return;

            WriteDebugInfo("\nUpdateing address.");

            // SQL string
            string strSQL =
                @"UPDATE FILIALE_ADRESSE 
                               SET ExtId = @ExtId, Name = @Name, Zusatz = @Zusatz, Strasse = @Strasse, Plz = @Plz, Ort = @Ort,
                                   Telefon = @Telefon, Email = @Email, Web = @Web, Fax = @Fax, Zeiten = @Zeiten, 
                                   Laengengrad = @Laengengrad, Breitengrad = @Breitengrad, 
                                   fk_FilialeType0 = @fk_FilialeType0,
                                   fk_FilialeType1 = @fk_FilialeType1,
                                   fk_FilialeType2 = @fk_FilialeType2,
                                   fk_FilialeType3 = @fk_FilialeType3,
                                   fk_FilialeType4 = @fk_FilialeType4,
                                   fk_FilialeType5 = @fk_FilialeType5
                               WHERE ID_Adresse = @ID_Adresse ";


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();


            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // create and add parameters
                SqlParameter[] paramArray = new SqlParameter[20];
                paramArray[0] = new SqlParameter("@Name", SqlDbType.VarChar, 50);
                paramArray[0].Value = name.Trim();
                paramArray[1] = new SqlParameter("@Zusatz", SqlDbType.VarChar, 50);
                paramArray[1].Value = zusatz.Trim();
                paramArray[2] = new SqlParameter("@Strasse", SqlDbType.VarChar, 50);
                paramArray[2].Value = strasse.Trim();
                paramArray[3] = new SqlParameter("@Plz", SqlDbType.Int, 32);
                paramArray[3].Value = plz;
                paramArray[4] = new SqlParameter("@Ort", SqlDbType.VarChar, 50);
                paramArray[4].Value = ort.Trim();
                paramArray[5] = new SqlParameter("@Telefon", SqlDbType.VarChar, 50);
                paramArray[5].Value = telefon.Trim();
                paramArray[6] = new SqlParameter("@Email", SqlDbType.VarChar, 50);
                paramArray[6].Value = email.Trim();
                paramArray[7] = new SqlParameter("@Web", SqlDbType.VarChar, 50);
                paramArray[7].Value = web.Trim();
                paramArray[8] = new SqlParameter("@Fax", SqlDbType.VarChar, 50);
                paramArray[8].Value = fax.Trim();
                paramArray[9] = new SqlParameter("@Zeiten", SqlDbType.VarChar, 500);
                paramArray[9].Value = zeiten.Trim();
                paramArray[10] = new SqlParameter("@Laengengrad", SqlDbType.Float);
                paramArray[10].Value = laengengrad;
                paramArray[11] = new SqlParameter("@Breitengrad", SqlDbType.Float);
                paramArray[11].Value = breitengrad;
                paramArray[12] = new SqlParameter("@fk_FilialeType0", SqlDbType.Int, 32);
                paramArray[12].Value = fk_FilialeType0;
                paramArray[13] = new SqlParameter("@fk_FilialeType1", SqlDbType.Int, 32);
                paramArray[13].Value = fk_FilialeType1;
                paramArray[14] = new SqlParameter("@fk_FilialeType2", SqlDbType.Int, 32);
                paramArray[14].Value = fk_FilialeType2;
                paramArray[15] = new SqlParameter("@fk_FilialeType3", SqlDbType.Int, 32);
                paramArray[15].Value = fk_FilialeType3;
                paramArray[16] = new SqlParameter("@fk_FilialeType4", SqlDbType.Int, 32);
                paramArray[16].Value = fk_FilialeType4;
                paramArray[17] = new SqlParameter("@fk_FilialeType5", SqlDbType.Int, 32);
                paramArray[17].Value = fk_FilialeType5;
                paramArray[18] = new SqlParameter("@ExtId", SqlDbType.VarChar, 50);
                paramArray[18].Value = extId.Trim();
                paramArray[19] = new SqlParameter("@ID_Adresse", SqlDbType.Int, 32);
                paramArray[19].Value = AddressID;
                myCommand.Parameters.AddRange(paramArray);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (update) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();


                // Log
                WriteDebugInfo("Updated values for row " + Convert.ToString(AddressID) + ".\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Delete address entry.
         */
        public void DeleteAddress(int iAddressID)
        {
            WriteDebugInfo("\nDeleting address.");

            // SQL string
            string strSQL = "DELETE FROM FILIALE_ADRESSE WHERE ID_Adresse = @ID_Adresse";


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();

            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // create and add parameters
                SqlParameter[] paramArray = new SqlParameter[1];
                paramArray[0] = new SqlParameter("@ID_Adresse", SqlDbType.Int, 32);
                paramArray[0].Value = iAddressID;
                myCommand.Parameters.AddRange(paramArray);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (update) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();


                // Log
                WriteDebugInfo("Deleted Entry for row " + Convert.ToString(iAddressID) + ".\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
        * Delete all addresses.
        */
        public void DeleteAll()
        {
            WriteDebugInfo("\nDeleting all addresses.");

            // SQL string
            string strSQL = "DELETE FROM FILIALE_ADRESSE";


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();

            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (update) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();


                // Log
                WriteDebugInfo("Deleted all rows.\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Unbind FilialeType by id.
         */
        public void UnbindFilialeType(string strFilialeTypeID)
        {
            WriteDebugInfo("\nUnbinding FilialeType.");

            // Only numeric type ids are valid column suffixes
            if (null == strFilialeTypeID || !Regex.IsMatch(strFilialeTypeID, "^[0-9]+$"))
                return;

            // SQL string
            string strSQL = "UPDATE FILIALE_ADRESSE SET fk_FilialeType" + strFilialeTypeID + " = 0 WHERE fk_FilialeType" + strFilialeTypeID + " = 1";


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();

            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (update) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();


                // Log
                WriteDebugInfo("Unbounded type.\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Delete all addresses which are not bounded to a category.
         */
        public void DeleteUnboundedTypes()
        {
            WriteDebugInfo("\nDeleting unbounded FilialeTypes.");

            // SQL string
            string strSQL = "DELETE FROM FILIALE_ADRESSE WHERE fk_FilialeType0 = 0 " +
                                    " AND fk_FilialeType1 = 0" +
                                    " AND fk_FilialeType2 = 0" +
                                    " AND fk_FilialeType3 = 0" +
                                    " AND fk_FilialeType4 = 0" +
                                    " AND fk_FilialeType5 = 0";

            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();

            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // Log
                WriteDebugInfo("SQL: " + myCommand.CommandText);

                // execute (update) data
                myCommand.ExecuteNonQuery();

                // clear parameters
                myCommand.Parameters.Clear();


                // Log
                WriteDebugInfo("Deleted unbounded types.\n");

                // Dispose command
                myCommand.Dispose();
                myCommand = null;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Builds JSON file out of database.
         */
        public void BuildJSON(string pathJSON, string pathJSONLive)
        {
            WriteDebugInfo("\nBuilding JSON file.");

            // SQL string
            string strSQL =
@"SELECT * FROM FILIALE_ADRESSE";

            // Log
            WriteDebugInfo("SQL: " + strSQL);


            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();


            try
            {
                // create a command object
                SqlCommand myCommand = new SqlCommand(strSQL, myConnection);

                // create a reader
                SqlDataReader myReader = myCommand.ExecuteReader();

                // create file
                StreamWriter sw = new StreamWriter(pathJSON, false, Encoding.UTF8);
                sw.WriteLine("var fil = new Array();");

                int i = 0;

                // read data from database
                while (myReader.Read())
                {
                    // Reset values of the previous row
                    ClearMemberVariables();

                    if (!myReader.IsDBNull(1)) this.mName = CleanStringJSON(myReader.GetString(1));
                    if (!myReader.IsDBNull(2)) this.mZusatz = CleanStringJSON(myReader.GetString(2));
                    if (!myReader.IsDBNull(3)) this.mStrasse = CleanStringJSON(myReader.GetString(3));
                    if (!myReader.IsDBNull(4)) this.mPlz = myReader.GetInt32(4);
                    if (!myReader.IsDBNull(5)) this.mOrt = CleanStringJSON(myReader.GetString(5));
                    if (!myReader.IsDBNull(6)) this.mTelefon = CleanStringJSON(myReader.GetString(6));
                    if (!myReader.IsDBNull(7)) this.mEmail = CleanStringJSON(myReader.GetString(7));
                    if (!myReader.IsDBNull(8)) this.mWeb = CleanStringJSON(myReader.GetString(8));
                    if (!myReader.IsDBNull(9)) this.mFax = CleanStringJSON(myReader.GetString(9));
                    if (!myReader.IsDBNull(10)) this.mZeiten = CleanStringJSON(myReader.GetString(10));
                    if (!myReader.IsDBNull(11)) this.mLaengenGrad = myReader.GetDouble(11);
                    if (!myReader.IsDBNull(12)) this.mBreitenGrad = myReader.GetDouble(12);
                    if (!myReader.IsDBNull(13)) this.mFilialeTyp0 = myReader.GetInt32(13);
                    if (!myReader.IsDBNull(14)) this.mFilialeTyp1 = myReader.GetInt32(14);
                    if (!myReader.IsDBNull(15)) this.mFilialeTyp2 = myReader.GetInt32(15);
                    if (!myReader.IsDBNull(16)) this.mFilialeTyp3 = myReader.GetInt32(16);
                    if (!myReader.IsDBNull(17)) this.mFilialeTyp4 = myReader.GetInt32(17);
                    if (!myReader.IsDBNull(18)) this.mFilialeTyp5 = myReader.GetInt32(18);

                    sw.WriteLine("fil[" + i.ToString() + "] = new Object();");
                    string cleanLaenge = mLaengenGrad.ToString();
                    sw.WriteLine("fil[" + i.ToString() + "][\"Laenge\"] = " + cleanLaenge.Replace(",", ".") + ";");
                    string cleanBreite = mBreitenGrad.ToString();
                    sw.WriteLine("fil[" + i.ToString() + "][\"Breite\"] = " + cleanBreite.Replace(",", ".") + ";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Name\"] = \"" + mName + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Zusatz\"] = \"" + mZusatz + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Strasse\"] = \"" + mStrasse + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Plz\"] = " + mPlz.ToString() + ";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Ort\"] = \"" + mOrt + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Telefon\"] = \"" + mTelefon + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Email\"] = \"" + mEmail + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Web\"] = \"" + mWeb + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Fax\"] = \"" + mFax + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"Zeiten\"] = \"" + mZeiten + "\";");
                    sw.WriteLine("fil[" + i.ToString() + "][\"FilialeTyp\"] = \"" + mFilialeTyp0 + "," +
                                                                                         mFilialeTyp1 + "," +
                                                                                         mFilialeTyp2 + "," +
                                                                                         mFilialeTyp3 + "," +
                                                                                         mFilialeTyp4 + "," +
                                                                                         mFilialeTyp5 + "\";");
                    i++;
                }

                // close file
                sw.Close();

                // close reader
                myReader.Close();

                // save file at live path
                System.IO.File.Copy(pathJSON, pathJSONLive, true);


                // Log
                WriteDebugInfo("Built JSON file. Path: " + pathJSON + "\n");
                WriteDebugInfo("Built JSON file. Path live: " + pathJSONLive + "\n");
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                //close connection
                myConnection.Close();
            }
        }


        /*
         * Cleans JSON string for export.
         */
        private string CleanStringJSON(string str)
        {
            // Remove quotes
            while (str != str.Replace("\"", "&quot;"))
                str = str.Replace("\"", "&quot;");

            // Remove line breaks
            while (str != str.Replace("\r", ""))
                str = str.Replace("\r", "");

            // Remove line feeds
            while (str != str.Replace("\n", "<br />"))
                str = str.Replace("\n", "<br />");

            return str;
        }


        /*
         * Export XLS
         */
        public void ExportExcelXLS(string pathXLS, string pathXLSTemplate)
        {
            // Log
            WriteDebugInfo("\nExporting excel file as XLS.");


            // Copy excel template and save the copy to the stores-file directory
            try
            {
                System.IO.File.Copy(pathXLSTemplate, pathXLS, true);

                // Log
                WriteDebugInfo("Made copy of template file.\n" +
                    "Path root: " + pathXLSTemplate + "\n" +
                    "Path dest: " + pathXLS);
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }


            // Excel insert string
            string strSQL = @"INSERT INTO [Filialen$] (AddressID, ExtID, Name, Zusatz, Strasse, Plz, Ort, Telefon, Email, 
                                                        Web, Fax, Zeiten, Laengengrad, Breitengrad,
                                                        FilialeType0, FilialeType1, FilialeType2,
                                                        FilialeType3, FilialeType4, FilialeType5) 
                            VALUES (@AddressID, @ExtID, @Name, @Zusatz, @Strasse, @Plz, @Ort, @Telefon, @Email, 
                                    @Web, @Fax, @Zeiten, @Laengengrad, @Breitengrad,
                                    @fk_FilialeType0, @fk_FilialeType1, @fk_FilialeType2,
                                    @fk_FilialeType3, @fk_FilialeType4, @fk_FilialeType5) ";


            // open excel connection
            OleDbConnection cn = new OleDbConnection(@"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + pathXLS + ";Extended Properties=" + (char)34 + "Excel 8.0;IMEX=0" + (char)34 + "");
            cn.Open();

            //open connection
            SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            myConnection.Open();

            try
            {
                OleDbCommand excelCommand = new OleDbCommand(strSQL, cn);
                
                // insert rows  into excel file
                List<OleDbParameter> parameterList = new List<OleDbParameter>();
                
                // Log
                WriteDebugInfo("SQL: " + excelCommand.CommandText);


                // Get new data
                SqlCommand myCommand = new SqlCommand("SELECT * FROM FILIALE_ADRESSE", myConnection);
                SqlDataReader myReader = myCommand.ExecuteReader();

                while (myReader.Read())
                {
                    // Retrieve values
                    mAddressID = (myReader.IsDBNull(0)) ? -1 : myReader.GetInt32(0);
                    mName = (myReader.IsDBNull(1)) ? "" : myReader.GetString(1);
                    mZusatz = (myReader.IsDBNull(2)) ? "" : myReader.GetString(2);
                    mStrasse = (myReader.IsDBNull(3)) ? "" : myReader.GetString(3);
                    mPlz = (myReader.IsDBNull(4)) ? -1 : myReader.GetInt32(4);
                    mOrt = (myReader.IsDBNull(5)) ? "" : myReader.GetString(5);
                    mTelefon = (myReader.IsDBNull(6)) ? "" : myReader.GetString(6);
                    mEmail = (myReader.IsDBNull(7)) ? "" : myReader.GetString(7);
                    mWeb = (myReader.IsDBNull(8)) ? "" : myReader.GetString(8);
                    mFax = (myReader.IsDBNull(9)) ? "" : myReader.GetString(9);
                    mZeiten = (myReader.IsDBNull(10)) ? "" : myReader.GetString(10);
                    mLaengenGrad = (myReader.IsDBNull(11)) ? -1 : myReader.GetDouble(11);
                    mBreitenGrad = (myReader.IsDBNull(12)) ? -1 : myReader.GetDouble(12);
                    mFilialeTyp0 = (myReader.IsDBNull(13)) ? -1 : myReader.GetInt32(13);
                    mFilialeTyp1 = (myReader.IsDBNull(14)) ? -1 : myReader.GetInt32(14);
                    mFilialeTyp2 = (myReader.IsDBNull(15)) ? -1 : myReader.GetInt32(15);
                    mFilialeTyp3 = (myReader.IsDBNull(16)) ? -1 : myReader.GetInt32(16);
                    mFilialeTyp4 = (myReader.IsDBNull(17)) ? -1 : myReader.GetInt32(17);
                    mFilialeTyp5 = (myReader.IsDBNull(18)) ? -1 : myReader.GetInt32(18);
                    mExternalID = (myReader.IsDBNull(19)) ? "" : myReader.GetString(19);

                    // Execute insert excel command
                    if (!IsEmptyMemberVariables())
                    {
                        // Clear parameters
                        excelCommand.Parameters.Clear();
                        parameterList.Clear();

                        // Fill parameters with new data
                        parameterList.Add(new OleDbParameter("@AddressID", OleDbType.Integer) { Value = mAddressID});
                        parameterList.Add(new OleDbParameter("@ExtID", OleDbType.VarChar, 50) { Value = mExternalID });
                        parameterList.Add(new OleDbParameter("@Name", OleDbType.VarChar, 50) { Value = mName });
                        parameterList.Add(new OleDbParameter("@Zusatz", OleDbType.VarChar, 50) { Value = mZusatz });
                        parameterList.Add(new OleDbParameter("@Strasse", OleDbType.VarChar, 50) { Value = mStrasse });
                        parameterList.Add(new OleDbParameter("@Plz", OleDbType.Double) { Value = Convert.ToDouble(mPlz) });
                        parameterList.Add(new OleDbParameter("@Ort", OleDbType.VarChar, 50) { Value = mOrt });
                        parameterList.Add(new OleDbParameter("@Telefon", OleDbType.VarChar, 50) { Value = mTelefon });
                        parameterList.Add(new OleDbParameter("@Email", OleDbType.VarChar, 50) { Value = mEmail });
                        parameterList.Add(new OleDbParameter("@Web", OleDbType.VarChar, 50) { Value = mWeb });
                        parameterList.Add(new OleDbParameter("@Fax", OleDbType.VarChar, 50) { Value = mFax });
                        parameterList.Add(new OleDbParameter("@Zeiten", OleDbType.VarChar, 500) { Value = mZeiten });
                        parameterList.Add(new OleDbParameter("@Laengengrad", OleDbType.Double) { Value = mLaengenGrad });
                        parameterList.Add(new OleDbParameter("@Breitengrad", OleDbType.Double) { Value = mBreitenGrad });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType0", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp0) });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType1", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp1) });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType2", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp2) });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType3", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp3) });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType4", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp4) });
                        parameterList.Add(new OleDbParameter("@fk_FilialeType5", OleDbType.Double) { Value = Convert.ToDouble(mFilialeTyp5) });
                        
                        excelCommand.Parameters.AddRange(parameterList.ToArray());

                        // execute (insert) data into excel file
                        excelCommand.ExecuteNonQuery();
                    }
                }

                // close reader
                myReader.Close();


                // Log
                WriteDebugInfo("Finished export to excel file as XLS.");
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString(), e);
            }
            finally
            {
                // close connections
                cn.Close();
                myConnection.Close();
            }
        }


        /*
         * Import XLSx with ODBC
         */
        public bool ImportExcelXLS(string pathXLS)
        {
            bool ret = false;

            // Log
            WriteDebugInfo("\nImporting excel as XLS. Path: " + pathXLS);

            // Build connection string
            string connectionString =
                string.Format(
                @"Driver={{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}};DBQ={0}",
                    pathXLS);

            // Open excel connection
            OdbcConnection oConn = new OdbcConnection(connectionString);
            oConn.Open();


            // open database
            using (SqlConnection myConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]))
            {
                try
                {
                    // create SQL connection
                    myConnection.Open();

                    // get tables of excel file
                    DataTable tables = oConn.GetSchema("Tables");

                    if (tables != null && tables.Rows.Count > 0)
                    {
                        string table = tables.Rows[0]["TABLE_NAME"].ToString();
                        OdbcCommand oCmd = new OdbcCommand("SELECT * FROM [" + table + "]", oConn);
                        OdbcDataReader odbcReader = oCmd.ExecuteReader();

                        SqlCommand sqlCmd = new SqlCommand("FilialenImport", myConnection);
                        sqlCmd.CommandType = CommandType.StoredProcedure;

                        // read XLS and insert into db
                        while (odbcReader.Read())
                        {
                            // Clear member variables
                            ClearMemberVariables();


                            if (odbcReader.FieldCount == 20)
                            {
                                if (!odbcReader.IsDBNull(0))
                                {
                                    int myID = 0;
                                    Int32.TryParse(odbcReader.GetValue(0).ToString(), out myID);
                                    mAddressID = myID;
                                }
                                if (!odbcReader.IsDBNull(1))
                                    mExternalID = odbcReader.GetValue(1).ToString();
                                if (!odbcReader.IsDBNull(2))
                                    mName = odbcReader.GetValue(2).ToString();
                                if (!odbcReader.IsDBNull(3))
                                    mZusatz = odbcReader.GetValue(3).ToString();
                                if (!odbcReader.IsDBNull(4))
                                    mStrasse = odbcReader.GetValue(4).ToString();
                                if (!odbcReader.IsDBNull(5))
                                    mPlz = Convert.ToInt32(odbcReader.GetValue(5).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(6))
                                    mOrt = odbcReader.GetValue(6).ToString();
                                if (!odbcReader.IsDBNull(7))
                                    mTelefon = odbcReader.GetValue(7).ToString();
                                if (!odbcReader.IsDBNull(8))
                                    mEmail = odbcReader.GetValue(8).ToString();
                                if (!odbcReader.IsDBNull(9))
                                    mWeb = odbcReader.GetValue(9).ToString();
                                if (!odbcReader.IsDBNull(10))
                                    mFax = odbcReader.GetValue(10).ToString();
                                if (!odbcReader.IsDBNull(11))
                                    mZeiten = odbcReader.GetValue(11).ToString();
                                if (!odbcReader.IsDBNull(12))
                                    mLaengenGrad = Convert.ToDouble(odbcReader.GetValue(12).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(13))
                                    mBreitenGrad = Convert.ToDouble(odbcReader.GetValue(13).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(14))
                                    mFilialeTyp0 = Convert.ToInt32(odbcReader.GetValue(14).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(15))
                                    mFilialeTyp1 = Convert.ToInt32(odbcReader.GetValue(15).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(16))
                                    mFilialeTyp2 = Convert.ToInt32(odbcReader.GetValue(16).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(17))
                                    mFilialeTyp3 = Convert.ToInt32(odbcReader.GetValue(17).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(18))
                                    mFilialeTyp4 = Convert.ToInt32(odbcReader.GetValue(18).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(19))
                                    mFilialeTyp5 = Convert.ToInt32(odbcReader.GetValue(19).ToString().Replace("'", ""));
                            }
                            else
                            {
                                if (!odbcReader.IsDBNull(0))
                                    mName = odbcReader.GetValue(0).ToString();
                                if (!odbcReader.IsDBNull(1))
                                    mZusatz = odbcReader.GetValue(1).ToString();
                                if (!odbcReader.IsDBNull(2))
                                    mStrasse = odbcReader.GetValue(2).ToString();
                                if (!odbcReader.IsDBNull(3))
                                    mPlz = Convert.ToInt32(odbcReader.GetValue(3).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(4))
                                    mOrt = odbcReader.GetValue(4).ToString();
                                if (!odbcReader.IsDBNull(5))
                                    mTelefon = odbcReader.GetValue(5).ToString();
                                if (!odbcReader.IsDBNull(6))
                                    mEmail = odbcReader.GetValue(6).ToString();
                                if (!odbcReader.IsDBNull(7))
                                    mWeb = odbcReader.GetValue(7).ToString();
                                if (!odbcReader.IsDBNull(8))
                                    mFax = odbcReader.GetValue(8).ToString();
                                if (!odbcReader.IsDBNull(9))
                                    mZeiten = odbcReader.GetValue(9).ToString();
                                if (!odbcReader.IsDBNull(10))
                                    mLaengenGrad = Convert.ToDouble(odbcReader.GetValue(10).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(11))
                                    mBreitenGrad = Convert.ToDouble(odbcReader.GetValue(11).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(12))
                                    mFilialeTyp0 = Convert.ToInt32(odbcReader.GetValue(12).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(13))
                                    mFilialeTyp1 = Convert.ToInt32(odbcReader.GetValue(13).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(14))
                                    mFilialeTyp2 = Convert.ToInt32(odbcReader.GetValue(14).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(15))
                                    mFilialeTyp3 = Convert.ToInt32(odbcReader.GetValue(15).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(16))
                                    mFilialeTyp4 = Convert.ToInt32(odbcReader.GetValue(16).ToString().Replace("'", ""));
                                if (!odbcReader.IsDBNull(17))
                                    mFilialeTyp5 = Convert.ToInt32(odbcReader.GetValue(17).ToString().Replace("'", ""));
                            }


                            // Execute insert if not empty
                            if (!IsEmptyMemberVariables() && mAddressID != -1)
                            {
                                sqlCmd.Parameters.Add("@AddressId", SqlDbType.Int, 32).Value = mAddressID;
                                sqlCmd.Parameters.Add("@ExtId", SqlDbType.VarChar, 50).Value = mExternalID.Trim();
                                sqlCmd.Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = mName;
                                sqlCmd.Parameters.Add("@Zusatz", SqlDbType.VarChar, 50).Value = mZusatz;
                                sqlCmd.Parameters.Add("@Strasse", SqlDbType.VarChar, 50).Value = mStrasse;
                                sqlCmd.Parameters.Add("@Plz", SqlDbType.Int, 32).Value = mPlz;
                                sqlCmd.Parameters.Add("@Ort", SqlDbType.VarChar, 50).Value = mOrt;
                                sqlCmd.Parameters.Add("@Telefon", SqlDbType.VarChar, 50).Value = mTelefon;
                                sqlCmd.Parameters.Add("@Email", SqlDbType.VarChar, 50).Value = mEmail;
                                sqlCmd.Parameters.Add("@Web", SqlDbType.VarChar, 50).Value = mWeb;
                                sqlCmd.Parameters.Add("@Fax", SqlDbType.VarChar, 50).Value = mFax;
                                sqlCmd.Parameters.Add("@Zeiten", SqlDbType.VarChar, 500).Value = mZeiten;
                                sqlCmd.Parameters.Add("@Laengengrad", SqlDbType.Float).Value = mLaengenGrad;
                                sqlCmd.Parameters.Add("@Breitengrad", SqlDbType.Float).Value = mBreitenGrad;
                                sqlCmd.Parameters.Add("@fk_FilialeType0", SqlDbType.Int, 32).Value = mFilialeTyp0;
                                sqlCmd.Parameters.Add("@fk_FilialeType1", SqlDbType.Int, 32).Value = mFilialeTyp1;
                                sqlCmd.Parameters.Add("@fk_FilialeType2", SqlDbType.Int, 32).Value = mFilialeTyp2;
                                sqlCmd.Parameters.Add("@fk_FilialeType3", SqlDbType.Int, 32).Value = mFilialeTyp3;
                                sqlCmd.Parameters.Add("@fk_FilialeType4", SqlDbType.Int, 32).Value = mFilialeTyp4;
                                sqlCmd.Parameters.Add("@fk_FilialeType5", SqlDbType.Int, 32).Value = mFilialeTyp5;
                                sqlCmd.ExecuteNonQuery();
                                sqlCmd.Parameters.Clear();
                            }
                        }
                    }


                    // Log
                    WriteDebugInfo("Finished import for excel as XLS.\n");

                    // Set return to true
                    ret = true;


                    // Delete addresses which are not bound to any category
                    WriteDebugInfo("Delete all addresses without category relation.\n");
                    DeleteUnboundedTypes();
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.ToString(), ex);
                }
                finally
                {
                    // close connections
                    myConnection.Close();
                    oConn.Close();
                }

            }


            // Return value
            return ret;
        }



        // PRIVATE METHODS
        /*
         * Clears member variables.
         */
        private void ClearMemberVariables()
        {
            // Clear member variables
            mAddressID = 0;
            mExternalID = "";
            mName = "";
            mZusatz = "";
            mStrasse = "";
            mPlz = 0;
            mOrt = "";
            mTelefon = "";
            mEmail = "";
            mWeb = "";
            mFax = "";
            mZeiten = "";
            mLaengenGrad = 0.0;
            mBreitenGrad = 0.0;
            mFilialeTyp0 = 0;
            mFilialeTyp1 = 0;
            mFilialeTyp2 = 0;
            mFilialeTyp3 = 0;
            mFilialeTyp4 = 0;
            mFilialeTyp5 = 0;
        }


        /*
         * Check if all variables are empty.
         */
        private bool IsEmptyMemberVariables()
        {
            bool ret = false;

            if( string.IsNullOrEmpty(mExternalID) &&
                "" == mName &&
                "" == mZusatz &&
                "" == mStrasse &&
                0 == mPlz &&
                "" == mOrt &&
                "" == mTelefon &&
                "" == mEmail &&
                "" == mWeb &&
                "" == mFax &&
                "" == mZeiten &&
                0.0 == mLaengenGrad &&
                0.0 == mBreitenGrad &&
                0 == mFilialeTyp0 &&
                0 == mFilialeTyp1 &&
                0 == mFilialeTyp2 &&
                0 == mFilialeTyp3 &&
                0 == mFilialeTyp4 &&
               0 == mFilialeTyp5
               )
            {
                ret = true;
            }

            return ret;
        }


        /*
         * Asserts the given values.
         */
        private bool AssertValues(string extId, string name, string zusatz, string strasse, string plz, string ort, string telefon, 
                                string email, string web, string fax, string zeiten, string laengengrad, string breitengrad, 
                                string fk_FilialeType0, string fk_FilialeType1, string fk_FilialeType2, string fk_FilialeType3, 
                                string fk_FilialeType4, string fk_FilialeType5)
        {
            bool ret = true;

            if ("" == extId &&
               "" == name && 
                    "" == zusatz && 
                    "" == strasse && 
                    "0" == plz && 
                    "" == ort && 
                    "" == telefon && 
                    "" == email && 
                    "" == web && 
                    "" == fax && 
                    "" == zeiten && 
                    "0.0" == laengengrad && 
                    "0.0" == breitengrad) {
                ret = false;
            }

            return ret;
        }


        /*
         * Cleans a string for database import.
         */
        private string CleanString(string cleanString)
        {
            cleanString = cleanString.Replace("\t", "\\t");
            cleanString = cleanString.Replace("\n", "\\n");
            cleanString = cleanString.Replace("\r", "\\r");
            return cleanString.Trim();
        }


        /*
         * Write debug info.
         */
        private void WriteDebugInfo(string debugInfo)
        {
#if DEBUG
            if (Debugger.IsAttached)
                System.Diagnostics.Debug.WriteLine(debugInfo);
#endif
        }


        // Members for Address
        private int mAddressID;
        private string mName;
        private string mZusatz;
        private string mStrasse;
        private int mPlz;
        private string mOrt;
        private string mTelefon;
        private string mEmail;
        private string mWeb;
        private string mFax;
        private string mZeiten;
        private double mLaengenGrad;
        private double mBreitenGrad;
        private string mExternalID;

        // Filialtypen fuer Address => 0 = false / 1 = true
        private int mFilialeTyp0;
        private int mFilialeTyp1;
        private int mFilialeTyp2;
        private int mFilialeTyp3;
        private int mFilialeTyp4;
        private int mFilialeTyp5;

    }
}
