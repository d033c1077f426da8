/*
 * License data that additionally exposes a read-write License property.
 */
namespace Misario.Licensing
{
	public interface ILicenseChildData : ILicenseData
	{
		License License
		{
			get;
			set;
		}
	}
}
