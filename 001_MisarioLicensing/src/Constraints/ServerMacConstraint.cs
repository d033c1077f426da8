/*
 * Holds a server MAC address string as a license constraint value, set through the string
 * constructor or the ServerMac property; it starts as an empty string.
 */
namespace Misario.Licensing.Constraints
{
	public class ServerMacConstraint : SystemConstraint
	{
		private string _ServerMac = "";

		[ConstraintValue]
		public string ServerMac
		{
			get
			{
				return this._ServerMac;
			}
			set
			{
				this._ServerMac = value;
			}
		}

		public ServerMacConstraint()
		{
		}

		public ServerMacConstraint(string servermac)
		{
			this._ServerMac = servermac;
		}

		public override string[] GetAvailable()
		{
			return new string[0];
		}

		public override bool IsValid()
		{
			return true;
		}
	}
}
