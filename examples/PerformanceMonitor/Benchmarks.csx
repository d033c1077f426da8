// Runs 002's benchmarks against the database named in Misario.INI and prints their timings (ms).
// TestDatabaseOpen and TestRecordsetRead create TestTable with the given row count and drop it again.
LoadAssembly("Misario.Utility.dll");
LoadAssembly("Misario.PerformanceMonitor.System.dll");
var tests = new Misario.PerformanceMonitor.System.Tests();
Console.WriteLine("database open, 10 times (total): " + tests.TestDatabaseOpen(10, 100));
Console.WriteLine("recordset read, 9 queries (per pass): " + tests.TestRecordsetRead(2, 100));
Console.WriteLine("file write, 1,000,000 lines: " + tests.TestFileWriteAccess("", 1, true));
Console.WriteLine("file read: " + tests.TestFileReadAccess("", 1, true));
