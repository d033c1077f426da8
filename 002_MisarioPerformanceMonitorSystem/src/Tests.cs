#region Using Directives

//	System Specific
using System;
using System.IO;

//	Misario Specific
using Misario.Utility;
using Misario.Utility.Data;
using Misario.Utility.Exceptions;
using Misario.Utility.Globals;

#endregion

namespace Misario.PerformanceMonitor.System
{
	/// <summary>
	/// Runs timing benchmarks against a SQL Server database and the local file system, and each
	/// test returns a millisecond figure, or 0 when an exception reaches the handler. The two
	/// database tests build a connection from the platform connect string, rebuild and fill
	/// TestTable through CreateTestTable, attach the event handlers to the Database object, run
	/// their queries and then drop the table. The handler pairs time each open with the shared
	/// stopwatch fields and add the elapsed milliseconds to running totals, which the test methods
	/// reset at the start and read at the end. The file tests write a file of one million lines and
	/// time writing it or reading it back.
	/// </summary>
	public  class Tests
	{
		
		/// <summary>
		/// Set only by TestRecordsetRead and TestDatabaseOpen and cleared when they finish
		/// normally, so DropTestTable and CreateTestTable work only while one of those tests is
		/// running.
		/// </summary>
		Database _dbTest;
		/// <summary>
		/// Sum of all connection opens in one TestDatabaseOpen run; reset to 0 at the start of that
		/// run.
		/// </summary>
		double _TotalConnectionOpenMs;
		/// <summary>
		/// Sum of all recordset opens in one TestRecordsetRead run; reset to 0 at the start of that
		/// run.
		/// </summary>
		double _TotalRecordsetOpenMs;
		/// <summary>
		/// Must be non-null before connection events fire; TestDatabaseOpen creates it, and
		/// OpenConnectionCompleted replaces it after each open.
		/// </summary>
		StopWatch _swConnectionOpen; 
		StopWatch _swRecordsetOpen; 

		/// <summary>
		/// Runs when the database begins opening a recordset; stopping and then starting the watch
		/// marks the start of the timed open on the instance that OpenRecordsetCompleted last put
		/// in place.
		/// </summary>
		public void OpenRecordsetStarted(
            Object sender,
            EventArgs e)
		{
			
			_swRecordsetOpen.Stop();
			_swRecordsetOpen.Start();
		}

		/// <summary>
		/// Adds the time of one recordset open to _TotalRecordsetOpenMs. The watch is replaced by a
		/// new instance so the next open is timed from a fresh watch rather than added onto this one.
		/// </summary>
		public void OpenRecordsetCompleted(
            Object sender,
            EventArgs e)
		{
			
			double Tot = 0;
			
			_swRecordsetOpen.Stop();
			// The figure is read after Stop, so it spans the Started and Completed events; for
			// example, 12.5 ms here raises a 100 ms total to 112.5.
			Tot = _swRecordsetOpen.get_ElapsedTime(StopWatch.enumElapsedTimePeriod.Milliseconds);

			_swRecordsetOpen = null;
			_swRecordsetOpen = new StopWatch();
			_TotalRecordsetOpenMs = _TotalRecordsetOpenMs + Tot;
			
		}
		/// <summary>
		/// Same pattern as OpenRecordsetStarted, but for connection opening, feeding
		/// _TotalConnectionOpenMs.
		/// </summary>
		public void OpenConnectionStarted(
            Object sender,
            EventArgs e)
		{
			
			_swConnectionOpen.Stop();
			_swConnectionOpen.Start();
		}

		/// <summary>
		/// Adds the time of one connection open to _TotalConnectionOpenMs and swaps in a fresh watch
		/// for the next open.
		/// </summary>
		public void OpenConnectionCompleted(
            Object sender,
            EventArgs e)
		{
			
			double Tot = 0;
			
			_swConnectionOpen.Stop();
			Tot = _swConnectionOpen.get_ElapsedTime(StopWatch.enumElapsedTimePeriod.Milliseconds);
			_swConnectionOpen = null;			
			_swConnectionOpen = new Utility.StopWatch();
			_TotalConnectionOpenMs = _TotalConnectionOpenMs + Tot;
			
		}

		/// <summary>
		/// Drops dbo.TestTable only when sys.objects lists it as a user table, so no DROP runs when
		/// the table is absent; errors go to the exception handler and are not rethrown.
		/// </summary>
		public void DropTestTable()
		{

			try
			{
				string sSql = "";

				//Drop first just to be sure
				sSql = "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[TestTable]') AND type in (N'U'))";
				sSql = sSql + "DROP TABLE [dbo].[TestTable]";
				_dbTest.ExecuteSQL(sSql, null);
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
			}
		

		}

		/// <summary>
		/// Rebuilds TestTable with a GUID primary key, four indexed columns and four matching plain
		/// columns, then inserts iNumOfRecords rows, one statement per row. Each row stores the
		/// same value in a column's indexed and plain copies, so sorts on each pair can be timed
		/// over the same data.
		/// </summary>
		public void CreateTestTable(int iNumOfRecords)
		{

			try
			{
				string sSql = "";
				string sDesc = "";
				int iCode = 0;
				int iStatus = 0;
				DateTime dtDate = DateTime.Now;
				decimal decAmount = 0.0M;
				string sGuid = "";
				int i = 0;

				//Check if zero is passed
				if(iNumOfRecords < 0)
				{
					// A negative count becomes 0, which leaves the new table empty.
					iNumOfRecords = 0;
				}

				
				//Drop first just to be sure
				DropTestTable();

				// Then Create
				sSql = " CREATE TABLE [dbo].[TestTable](";
				sSql = sSql + " 	[ttID] [uniqueidentifier] ROWGUIDCOL  NOT NULL CONSTRAINT [DF_TestTable_ttID]  DEFAULT (newid()),";
				sSql = sSql + " 	[ttDescIndexed] [varchar](100) NULL,";
				sSql = sSql + " 	[ttCodeIndexed] [int] NULL,";
				sSql = sSql + " 	[ttStatus] [int] NULL,";
				sSql = sSql + " 	[ttDateIndexed] [datetime] NULL,";
				sSql = sSql + " 	[ttAmountIndexed] [money] NULL,";
				sSql = sSql + " 	[ttDesc] [varchar](100) NULL,";
				sSql = sSql + " 	[ttCode] [int] NULL,";
				sSql = sSql + " 	[ttDate] [datetime] NULL,";
				sSql = sSql + " 	[ttAmount] [money] NULL,";
				sSql = sSql + "  CONSTRAINT [PK_TestTable] PRIMARY KEY CLUSTERED ";
				sSql = sSql + " (";
				sSql = sSql + " 	[ttID] ASC";
				sSql = sSql + " )WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]";
				sSql = sSql + " ) ON [PRIMARY]";
				sSql = sSql + " ";
				// The index statements are built in the same batch as CREATE TABLE and are sent in
				// a single ExecuteSQL call.
				sSql = sSql + " CREATE NONCLUSTERED INDEX [IX_TestTable] ON [dbo].[TestTable] ";
				sSql = sSql + " (";
				sSql = sSql + " 	[ttDescIndexed] ASC";
				sSql = sSql + " )WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]";
				sSql = sSql + " ";
				sSql = sSql + " CREATE NONCLUSTERED INDEX [IX_TestTable_1] ON [dbo].[TestTable] ";
				sSql = sSql + " (";
				sSql = sSql + " 	[ttCodeIndexed] ASC";
				sSql = sSql + " )WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]";
				sSql = sSql + " ";
				sSql = sSql + " CREATE NONCLUSTERED INDEX [IX_TestTable_2] ON [dbo].[TestTable] ";
				sSql = sSql + " (";
				sSql = sSql + " 	[ttDateIndexed] ASC";
				sSql = sSql + " )WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]";
				sSql = sSql + " ";
				sSql = sSql + " CREATE NONCLUSTERED INDEX [IX_TestTable_3] ON [dbo].[TestTable] ";
				sSql = sSql + " (";
				sSql = sSql + " 	[ttAmountIndexed] ASC";
				sSql = sSql + " )WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]";

				_dbTest.ExecuteSQL(sSql, null);

				// Finally insert Demo Records
				iStatus = 1;
				// Row i holds code i, amount i, text "Record" plus i and a date i hours after now;
				// for example, i = 3 gives Record3, 3, 3 and now plus three hours, and ttStatus is
				// always 1.
				for(i = 0; i < iNumOfRecords; i++)
				{
					sGuid = Guid.NewGuid().ToString();
					iCode = i;
					decAmount = i;
					sDesc = "Record" + i.ToString();
					dtDate = DateTime.Now.AddHours(i);

					sSql = "Insert into TestTable (ttID, ttDescIndexed, ttCodeIndexed, ttStatus, ttDateIndexed, ttAmountIndexed,";
					sSql = sSql + "ttDesc, ttCode, ttDate, ttAmount)";
					// The GUID, text and date values are formatted through SqlHelpers, the numbers
					// through ToString, and all are written in the same order as the column list.
					sSql = sSql + " Values (" + SqlHelpers.sqlGUID(sGuid) + ", ";
					sSql = sSql + SqlHelpers.sqlText(sDesc) + ", ";
					sSql = sSql + iCode.ToString() + ", ";
					sSql = sSql + iStatus.ToString() + ", ";
					sSql = sSql + SqlHelpers.sqlDate(dtDate,false,false) + ", ";
					sSql = sSql + decAmount.ToString() + ", ";
					sSql = sSql + SqlHelpers.sqlText(sDesc) + ", ";
					sSql = sSql + iCode.ToString() + ", ";
					sSql = sSql + SqlHelpers.sqlDate(dtDate,false,false) + ", ";
					sSql = sSql + decAmount.ToString() + ")";
					_dbTest.ExecuteSQL(sSql, null);
				}
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
			}

		}

		/// <summary>
		/// Returns the summed recordset-open time divided by the number of passes, where each pass
		/// runs nine SELECTs over the whole table; for example, 3 passes totalling 270 ms return 90
		/// ms per pass of nine opens.
		/// </summary>
		public double TestRecordsetRead(int iTimesToTest, int iNumOfRecords)
		{
			try
			{
				string sServer = "";
				string sDatabase = "";
				string sInstance = "";
				string sAppCode = ""; 
				string sConnectString = ""; 
				int i = 0;
				string sSql = "SELECT * FROM TestTable";
		

				// The total is reset and a new watch is created before the handlers are attached,
				// because OpenRecordsetStarted uses this watch.
				_TotalRecordsetOpenMs = 0;
				_swRecordsetOpen = new Utility.StopWatch();

				//Set up the connection string
				if(iTimesToTest < 1)
				{
					// Raising the pass count to at least 1 keeps the final division from dividing
					// by zero.
					iTimesToTest = 1;
				}

				// Instance and application code are passed empty; sServer and sDatabase are passed
				// by ref and are not read afterward.
				sConnectString = DataHelpers.GetMisarioPlatformConnectString(sInstance, sAppCode,  ref sServer, ref sDatabase);
				_dbTest = DatabaseFactory.GetDatabase(Misario.Utility.Data.Providers.enumDataProviderType.SQLServer, sConnectString);

				CreateTestTable(iNumOfRecords);

				// The handlers are attached only after the table is built, so events raised during
				// setup are not added to the total.
				_dbTest.OpenRecordsetStarted += new Database.DataEventHandler(OpenRecordsetStarted);
				_dbTest.OpenRecordsetCompleted += new Database.DataEventHandler(OpenRecordsetCompleted);

				
				//Test Script
				for(i = 0; i < iTimesToTest; i++)
				{
									
					// One unordered read, then each plain column and its indexed twin sorted the
					// same way, which gives nine timed opens per pass.
					ProcessTestTableSqlRecordset(sSql);
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttDesc");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttCode desc");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttAmount");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttDate desc");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttDescIndexed");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttCodeIndexed desc");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttAmountIndexed");
					ProcessTestTableSqlRecordset("SELECT * FROM TestTable order by ttDateIndexed desc");
				}

				
				DropTestTable();


				// Removing the handlers with new delegate instances works because C# delegate
				// removal matches on target and method.
				_dbTest.OpenRecordsetStarted -= new Database.DataEventHandler(OpenRecordsetStarted);
				_dbTest.OpenRecordsetCompleted -= new Database.DataEventHandler(OpenRecordsetCompleted);
				_dbTest = null;

				return _TotalRecordsetOpenMs / iTimesToTest;
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
				return 0;
			}

		

		}

		/// <summary>
		/// Opens a read-only recordset for the query and walks every row, reading all ten columns
		/// into locals that are then discarded, so each typed field accessor is exercised. An error
		/// goes to the exception handler, and the caller's remaining queries still run.
		/// </summary>
		private void ProcessTestTableSqlRecordset(string sSql)
		{

			try
			{
				Recordset rst = _dbTest.OpenReadOnlyRecordset(sSql, null);
				while (!rst.EOF)
				{

					string sTTID = rst.Fields["ttID"].ValueStr;
					int iTTStatus = rst.Fields["ttStatus"].ValueInt32;
					string sTTDesc = rst.Fields["ttDesc"].ValueStr;
					int iTTCode = rst.Fields["ttCode"].ValueInt32;
					decimal decTTAmount = rst.Fields["ttAmount"].ValueDec;
					DateTime dtTTDate = rst.Fields["ttDate"].ValueDate;

					string sTTDescIDX = rst.Fields["ttDescIndexed"].ValueStr;
					int iTTCodeIDX = rst.Fields["ttCodeIndexed"].ValueInt32;
					decimal decTTAmountIDX = rst.Fields["ttAmountIndexed"].ValueDec;
					DateTime dtTTDateIDX = rst.Fields["ttDateIndexed"].ValueDate;


					rst.MoveNext();

				}

				_dbTest.CloseRecordset(rst);
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);

			}
		}

		/// <summary>
		/// Repeatedly opens and closes a read-only recordset over TestTable and returns the total
		/// connection-open time of all iterations, not an average; for example, 5 iterations of 20
		/// ms return 100.
		/// </summary>
		public double TestDatabaseOpen(int iTimesToTest, int iNumOfRecords)
		{

			try
			{
				string sServer = "";
				string sDatabase = "";
				string sInstance = "";
				string sAppCode = ""; 
				string sConnectString = ""; 
				int i = 0;
				string sSql = "SELECT * FROM TestTable";
		

				_TotalConnectionOpenMs = 0;
				_swConnectionOpen = new StopWatch();

				//Set up the connection string
				if(iTimesToTest < 1)
				{
					iTimesToTest = 1;
				}
				sConnectString = DataHelpers.GetMisarioPlatformConnectString(sInstance, sAppCode,  ref sServer, ref sDatabase);

				_dbTest = DatabaseFactory.GetDatabase(Misario.Utility.Data.Providers.enumDataProviderType.SQLServer, sConnectString);


				CreateTestTable(iNumOfRecords);

				
				_dbTest.OpenConnectionStarted += new Database.DataEventHandler(OpenConnectionStarted);
				_dbTest.OpenConnectionCompleted += new Database.DataEventHandler(OpenConnectionCompleted);

				//Test Script
				for(i = 0; i < iTimesToTest; i++)
				{
					// Any connection-open events raised while this recordset opens feed
					// _TotalConnectionOpenMs through the attached handlers.
					Recordset rstTest = _dbTest.OpenReadOnlyRecordset(sSql, null);
					_dbTest.CloseRecordset(rstTest);
				}
				//Test Script

				DropTestTable();

				_dbTest.OpenConnectionStarted -= new Database.DataEventHandler(OpenConnectionStarted);
				_dbTest.OpenConnectionCompleted -= new Database.DataEventHandler(OpenConnectionCompleted);
				_dbTest = null;


				return _TotalConnectionOpenMs;
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
				return 0;
			}


		}

		/// <summary>
		/// Averages, over iTimesToTest runs, the time to open a file, read it line by line to the
		/// end and close it; a blank name selects a new, uniquely named text file in the working
		/// path.
		/// </summary>
		public double TestFileReadAccess(string sUseFileName, int iTimesToTest, bool bDeleteWhenDone)
		{
			
			try
			{

				FileStream fs = null;
				StreamReader objFile = null;
				double dbTime = 0;
				double dbTot = 0;
				string sFilename = "";
				int i = 0;

				StopWatch sw;
				string sPath = "";

				if(iTimesToTest < 1)
				{
					iTimesToTest = 1;
				}
				
				// A null name makes Trim throw, and the catch turns that into a return of 0.
				if(sUseFileName.Trim().Length > 0)
				{
					sFilename = sUseFileName;
				}
				else
				{
					sPath = IniSettings.WorkingPath;
					// Ensures a trailing backslash before the file name is appended; an empty
					// WorkingPath makes Substring throw, and the method returns 0 through the
					// catch.
					if(sPath.Substring(sPath.Length - 1, 1) != "\\")
					{
						sPath = sPath + "\\";
					}
					sFilename = "MisarioTest";
					sFilename = sPath + sFilename + Guid.NewGuid().ToString().ToUpper() + ".txt";  
				}


				//Call the write test to make sure we have something to read
				dbTime = TestFileWriteAccess(sFilename, 1, false);

				//Test Script
				for(i = 0; i < iTimesToTest; i++)
				{
					// The file was filled beforehand by one TestFileWriteAccess pass that keeps
					// the file; the time that pass returned is overwritten and is not part of the
					// result. Each run times the open, read and close together.
					sw = new StopWatch();
					sw.Start();
					
					fs = File.OpenRead(sFilename);
					objFile = new StreamReader(fs);
		
					// Lines are read and discarded while Peek reports a further character; Peek
					// returns -1 at the end of the stream.
					while (objFile.Peek() > 0)
					{
						objFile.ReadLine();
					}

					objFile.Close();
					objFile.Dispose();
					fs.Close();
					fs.Dispose();

					sw.Stop();
					dbTime = sw.get_ElapsedTime(StopWatch.enumElapsedTimePeriod.Milliseconds);
					dbTot = dbTot + dbTime;
				
				}	//Test Script



				// The file is deleted once, after all timed reads, outside the measured time.
				if(bDeleteWhenDone)
				{
					File.Delete(sFilename);
				}

				dbTime = dbTot / iTimesToTest;
				return dbTime;
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
				return 0;
			}


		}

		/// <summary>
		/// Averages the time to write one million short lines per run. Each run opens the file with
		/// File.OpenWrite, which writes from the start without truncating an existing file, and
		/// closes it before the next run.
		/// </summary>
		public double TestFileWriteAccess(string sUseFileName, int iTimesToTest, bool bDeleteWhenDone)
		{
			
			try
			{
				FileStream fs = null;
				StreamWriter objFile = null;
				double dbTime = 0;
				double dbTot = 0;
				string sFilename = "";
				int c = 0;
				int i = 0;
				StopWatch sw;
				string sPath = "";

				if(iTimesToTest < 1)
				{
					iTimesToTest = 1;
				}

				if(sUseFileName.Trim().Length > 0)
				{
					sFilename = sUseFileName;
				}
				else
				{
					sPath = IniSettings.WorkingPath;
					if(sPath.Substring(sPath.Length - 1, 1) != "\\")
					{
						sPath = sPath + "\\";
					}
					sFilename = "MisarioTest";
					sFilename = sPath + sFilename + Guid.NewGuid().ToString().ToUpper() + ".txt";   
				}

				//Test Script
				for(i = 0; i < iTimesToTest; i++)
				{

					sw = new Utility.StopWatch();
					sw.Start();

					//open for write access
					fs = File.OpenWrite(sFilename);
					objFile = new StreamWriter(fs);
			
					//Write a Million lines
					for(c = 0; c < 1000000; c++) // A million lines
					{
						// Each line is "This is a test " plus the counter and CRLF; for example,
						// "This is a test 42\r\n".
						objFile.Write("This is a test " + c.ToString() + "\r\n");
					}

					fs.Flush();		
					objFile.Close();
					objFile.Dispose();
					fs.Close();
					fs.Dispose();
			
					// Deleting inside the loop, before Stop, adds the deletion time to each run's
					// measurement and makes the next run create the file anew.
					if(bDeleteWhenDone)
					{
						File.Delete(sFilename);
					}

					sw.Stop();
					dbTime = sw.get_ElapsedTime(StopWatch.enumElapsedTimePeriod.Milliseconds);
					dbTot = dbTot + dbTime;
				}	//Test Script

				// With iTimesToTest at least 1 the division is always defined; for example, runs
				// of 800 and 1000 ms average to 900 ms.
				dbTime = dbTot / iTimesToTest;
				return dbTime;
			}
			catch(Exception ex)
			{
				ExceptionHandler.HandleException(ex);
				return 0;
			}


		}

	

	}

}
