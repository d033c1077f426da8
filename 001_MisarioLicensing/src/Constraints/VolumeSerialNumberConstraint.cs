/*
 * Ties a license to a disk volume serial number: IsValid reads the current volume's serial through
 * SystemInfo and checks it against the stored value.
 */
namespace Misario.Licensing.Constraints
{
	public class VolumeSerialNumberConstraint : SystemConstraint
	{
		private string _VolumeSerialNumber = string.Empty;

		[ConstraintValue]
		public string VolumeSerialNumber
		{
			get
			{
				return this._VolumeSerialNumber;
			}
			set
			{
				this._VolumeSerialNumber = value;
			}
		}

		public VolumeSerialNumberConstraint()
		{
		}

		public VolumeSerialNumberConstraint(string volumeserialnumber)
		{
			this._VolumeSerialNumber = volumeserialnumber;
		}

		public override string[] GetAvailable()
		{
			string[] serialNumbers = new string[]
			{
				SystemInfo.GetVolumeSerialNumber()
			};
			return serialNumbers;
		}

		public override bool IsValid()
		{
			string[] available = this.GetAvailable();
			// An empty stored serial means no restriction, so the check passes on any machine;
			// otherwise it fails when Helpers.IsMatch reports no match against the available list.
			if (this._VolumeSerialNumber.Length > 0 && !Helpers.IsMatch(available, this._VolumeSerialNumber))
			{
				return false;
			}
			return true;
		}
	}
}
