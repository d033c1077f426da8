/*
 * Data that round-trips through XML with an IV and key, and flags encryption.
 */
using Misario.Utility.IO;
using System.Xml;

namespace Misario.Licensing
{
	public interface ILicenseData
	{
		bool IsEncrypted
		{
			get;
			set;
		}

		void ToXML(XmlTextWriter xml, Buffer iv, Buffer key);

		void FromXML(XmlNode xml, Buffer iv, Buffer key);
	}
}
