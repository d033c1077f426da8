using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Benchmarks = Misario.PerformanceMonitor.System.Tests;
using Misario.Utility.Crypto;
using Misario.Utility.Exceptions;
using Xunit;

namespace Misario.Tests.CS.PerformanceMonitor
{
	/// <summary>
	/// The SQL Server stand-in on loopback, a working folder with DP.DAT, and Misario.INI beside
	/// Misario.Utility.dll pointing at both.
	/// </summary>
	public sealed class BenchmarkFixture : IDisposable
	{
		public readonly string WorkingPath = Path.Combine(Path.GetTempPath(), "MisarioPerf" + Guid.NewGuid().ToString("N"));
		public readonly string Server;
		private readonly string _Ini = Path.Combine(Path.GetDirectoryName(typeof(DPDat).Assembly.Location), "Misario.INI");
		private readonly Process _StandIn;

		public BenchmarkFixture()
		{
			string exe = Path.Combine(Path.GetDirectoryName(typeof(BenchmarkFixture).Assembly.Location), "SqlServerStandIn.exe");
			ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" 0 \"" + Path.Combine(WorkingPath, "db") + "\"");
			start.UseShellExecute = false;
			start.RedirectStandardOutput = true;
			_StandIn = Process.Start(start);
			Server = "127.0.0.1," + _StandIn.StandardOutput.ReadLine().Split(',')[1];
			WriteIni(Server);
			DPDat dpdat = new DPDat();
			dpdat.User = "perf";
			dpdat.Password = "perf";
			Directory.CreateDirectory(Path.Combine(WorkingPath, "DPDAT"));
			dpdat.Encrypt();
		}

		public void WriteIni(string server)
		{
			File.WriteAllText(_Ini, "[Environment]\r\nworking=" + WorkingPath + "\r\nDolDBServer=" + server + "\r\nAddlConnString=Connect Timeout=5\r\n");
		}

		public void Dispose()
		{
			_StandIn.Kill();
			File.Delete(_Ini);
			Directory.Delete(WorkingPath, true);
		}
	}

	public class BenchmarkTests : IClassFixture<BenchmarkFixture>, IDisposable
	{
		private readonly BenchmarkFixture _Fixture;
		private readonly List<Exception> _Handled = new List<Exception>();

		public BenchmarkTests(BenchmarkFixture fixture)
		{
			_Fixture = fixture;
			ExceptionHandler.ExceptionHandled += OnHandled;
		}

		private void OnHandled(ExceptionHandlingEventArgs e)
		{
			_Handled.Add(e.Info.Exception);
		}

		public void Dispose()
		{
			ExceptionHandler.ExceptionHandled -= OnHandled;
		}

		[Fact]
		public void RecordsetReadTimesRowsReadBack()
		{
			Assert.True(new Benchmarks().TestRecordsetRead(2, 20) > 0);
			// Row codes run up to the row count, past what a 16-bit integer holds.
			Assert.True(new Benchmarks().TestRecordsetRead(1, short.MaxValue + 2) > 0);
			Assert.Empty(_Handled);
		}

		[Fact]
		public void DatabaseOpenTimesConnections()
		{
			Assert.True(new Benchmarks().TestDatabaseOpen(3, 1) > 0);
			Assert.Empty(_Handled);
		}

		[Fact]
		public void FileWriteThenReadInWorkingFolder()
		{
			Benchmarks tests = new Benchmarks();
			Assert.True(tests.TestFileWriteAccess("", 1, true) > 0);
			string file = Path.Combine(_Fixture.WorkingPath, "read.txt");
			Assert.True(tests.TestFileReadAccess(file, 2, true) > 0);
			Assert.False(File.Exists(file));
			Assert.Empty(Directory.GetFiles(_Fixture.WorkingPath, "*.txt"));
			Assert.Empty(_Handled);
		}

		[Fact]
		public void UnreachableDatabaseGivesZero()
		{
			TcpListener closed = new TcpListener(IPAddress.Loopback, 0);
			closed.Start();
			int port = ((IPEndPoint)closed.LocalEndpoint).Port;
			closed.Stop();
			_Fixture.WriteIni("127.0.0.1," + port);
			try
			{
				Assert.Equal(0, new Benchmarks().TestDatabaseOpen(1, 1));
				Assert.NotEmpty(_Handled);
			}
			finally
			{
				_Fixture.WriteIni(_Fixture.Server);
			}
		}
	}
}
