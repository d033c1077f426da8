/*
 * Contract requiring only a read-write string Key property.
 */
namespace Misario.Licensing
{
	public interface ILicenseDictionaryData
	{
		string Key
		{
			get;
			set;
		}
	}
}
