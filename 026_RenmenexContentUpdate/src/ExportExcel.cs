/*
 * Runs a stored procedure named by the task's first value and writes its result to an Excel
 * 97-2003 file registered under the object set whose id is the task's second value. LoadData
 * returns the table, or null on any failure, and then nothing is registered or written. OnStart
 * inserts the file record before the workbook is built, so the record exists even if writing the
 * workbook fails.
 */
using Renmenex.ContentUpdate;

using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;

using NPOI.SS.UserModel;
using NPOI.HSSF.UserModel;
using System.IO;

namespace Renmenex.ContentUpdate
{
  public class ExportExcel : ProcessBase
  {
    public override void OnStart()
    {
      WriteMessage(string.Format("Export excel task staring: {0}", Task.Value1));
      WriteMessage(string.Format("Add to CUList: {0}", Task.Value2));
      //Execute SP and load data.
      DataTable dt = LoadData();
      if (dt != null)
      {
        WriteMessage(string.Format("Result contains {0} entries. (columns: {1})", dt.Rows.Count, dt.Columns.Count));

        ObjectSet plConf = new ObjectSet();
        // Int32.Parse throws on a non-numeric Value2, and nothing here catches it.
        plConf.Id = Int32.Parse(Task.Value2);

        Container acConfigContainer = plConf.AddEntry();
        File acConfigXl = acConfigContainer.Files[1]; 
        string _todaydatetime = String.Format("{0:yyyy-MM-dd_HHmm}", DateTime.Now);
        // The "[Datetime]" placeholder becomes year-month-day_hourminute on a 24-hour clock; a
        // name without it is left unchanged.
        acConfigXl.FileName = acConfigXl.FileName.Replace("[Datetime]", _todaydatetime); 
        WriteMessage(string.Format("Exporting to Excel... {0}", acConfigXl.FileName)); 
        CubFile cFile = new CubFile(); 
        cFile.FileName = acConfigXl.FileName;
        cFile.Path = acConfigXl.Path;
        cFile.TemplatePath = acConfigXl.Properties["TemplatePath"].Value; 
        cFile.Modified = DateTime.Now;
        cFile.Created = DateTime.Now;
        cFile.FileType = @"xls";
        cFile.LastCheck = DateTime.Now;
        cFile.Inused = true;
        cFile.Insert(); 

        WriteMessage(string.Format("filepath: {0}", acConfigXl.PathInfo.LocalPath));

        WriteExcelWithNPOI(acConfigXl.PathInfo.LocalPath, dt);
      }

      WriteMessage("Export excel finished!");
    }

    private DataTable LoadData()
    {
      try {
        using (SqlConnection conn = new SqlConnection(ConfigurationManager.AppSettings["DSN"]))
        {
          conn.Open();
          SqlCommand cmd = new SqlCommand(Task.Value1, conn);            //execute sp
          cmd.CommandType = CommandType.StoredProcedure;
          SqlDataAdapter adp = new SqlDataAdapter(cmd);
          DataSet ds = new DataSet();
          adp.Fill(ds);
          // Only the first result set is used; a procedure returning none makes Tables[0] throw,
          // which the catch turns into null.
          return ds.Tables[0];
        }
      } catch (Exception ex) {
        WriteMessageDebug(string.Format("Load data error: {0}", ex.Message));
        // The error is logged only at debug level, and OnStart treats null as nothing to export.
        return null;
      }
    }


    public void WriteExcelWithNPOI(string path, DataTable dt)
    {
      // Row 0 holds the column headers, so data rows start at 1.
      int iRow = 1;
      int iCols = dt.Columns.Count;

      HSSFWorkbook workbook = new HSSFWorkbook(); //HSSF instance for excel 97-2003
      Sheet excelSheet = workbook.CreateSheet("Kontact");

      //Header
      Row headerRow = excelSheet.CreateRow(0);
      for (int j = 0; j < iCols; j++)
      {
        Cell cell = headerRow.CreateCell(j);
        cell.SetCellValue(dt.Columns[j].ColumnName);
      }

      //Rows
      foreach (DataRow dr in dt.Rows)
      {
        Row row = excelSheet.CreateRow(iRow++);

        for (int j = 0; j < iCols; j++)
        {
          Cell cell = row.CreateCell(j);
          // Every value is written as text through ToString, so numbers lose their numeric type
          // and DBNull becomes an empty string.
          cell.SetCellValue(dr[j].ToString());
        }
      }

      // File.Create replaces any existing file at this path.
      using (FileStream ms = System.IO.File.Create(path))
      {
        workbook.Write(ms);
      }
    }
  }
}
