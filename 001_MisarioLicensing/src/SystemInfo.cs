using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Misario.Licensing
{
	/// <summary>
	/// Facts about the running machine that system constraints compare against.
	/// </summary>
	public static class SystemInfo
	{
		[DllImport("kernel32", CharSet = CharSet.Auto)]
		private static extern bool GetVolumeInformation(string rootPathName, StringBuilder volumeName, int volumeNameSize, out uint serialNumber, out uint maxComponentLength, out uint flags, StringBuilder fileSystemName, int fileSystemNameSize);

		[DllImport("libc")]
		private static extern int readlink(string path, byte[] buffer, int size);

		/// <summary>
		/// The serial of the system volume: on Windows the system drive's volume serial in hex, on
		/// Linux the root filesystem's UUID (or, where the disks are not listed by UUID, the
		/// installation's machine id). Empty when none can be read.
		/// </summary>
		public static string GetVolumeSerialNumber()
		{
			if (Environment.OSVersion.Platform == PlatformID.Win32NT)
			{
				uint serial, maxLength, flags;
				string root = Path.GetPathRoot(Environment.SystemDirectory);
				if (GetVolumeInformation(root, null, 0, out serial, out maxLength, out flags, null, 0))
				{
					return serial.ToString("X8");
				}
				return string.Empty;
			}
			string device = GetRootDevice();
			if (device != null && Directory.Exists("/dev/disk/by-uuid"))
			{
				foreach (string link in Directory.GetFiles("/dev/disk/by-uuid"))
				{
					if (Path.GetFullPath(Path.Combine("/dev/disk/by-uuid", ReadLink(link))) == device)
					{
						return Path.GetFileName(link);
					}
				}
			}
			if (File.Exists("/etc/machine-id"))
			{
				return File.ReadAllText("/etc/machine-id").Trim();
			}
			return string.Empty;
		}

		/// <summary>
		/// The device mounted at / according to /proc/self/mountinfo.
		/// </summary>
		private static string GetRootDevice()
		{
			if (!File.Exists("/proc/self/mountinfo"))
			{
				return null;
			}
			foreach (string line in File.ReadAllLines("/proc/self/mountinfo"))
			{
				string[] fields = line.Split(' ');
				int separator = Array.IndexOf(fields, "-");
				if (fields.Length > 4 && fields[4] == "/" && separator > 0 && separator + 2 < fields.Length)
				{
					return fields[separator + 2];
				}
			}
			return null;
		}

		private static string ReadLink(string path)
		{
			byte[] target = new byte[4096];
			int length = readlink(path, target, target.Length);
			return length > 0 ? Encoding.UTF8.GetString(target, 0, length) : path;
		}
	}
}
