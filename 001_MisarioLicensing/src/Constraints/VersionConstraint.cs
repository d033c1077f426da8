/*
 * Describes an assembly by name plus major, minor, build and revision numbers, each exposed as a
 * ConstraintValue property over its own backing field, and overrides GetAvailable and IsValid from
 * the abstract base types.
 */
namespace Misario.Licensing.Constraints
{
	public class VersionConstraint : SystemConstraint
	{
		/// <summary>
		/// Empty until set, so it is not null unless a caller assigns null.
		/// </summary>
		private string _AssemblyName = "";

		/// <summary>
		/// The four version parts all start at zero until assigned.
		/// </summary>
		private int _VersionMajor;

		private int _VersionMinor;

		private int _VersionBuild;

		private int _VersionRevision;

		[ConstraintValue]
		public string AssemblyName
		{
			get
			{
				return this._AssemblyName;
			}
			set
			{
				this._AssemblyName = value;
			}
		}

		[ConstraintValue]
		public int VersionMajor
		{
			get
			{
				return this._VersionMajor;
			}
			set
			{
				this._VersionMajor = value;
			}
		}

		[ConstraintValue]
		public int VersionMinor
		{
			get
			{
				return this._VersionMinor;
			}
			set
			{
				this._VersionMinor = value;
			}
		}

		[ConstraintValue]
		public int VersionBuild
		{
			get
			{
				return this._VersionBuild;
			}
			set
			{
				this._VersionBuild = value;
			}
		}

		[ConstraintValue]
		public int VersionRevision
		{
			get
			{
				return this._VersionRevision;
			}
			set
			{
				this._VersionRevision = value;
			}
		}

		public override string[] GetAvailable()
		{
			return new string[0];
		}

		public override bool IsValid()
		{
			return false;
		}
	}
}
