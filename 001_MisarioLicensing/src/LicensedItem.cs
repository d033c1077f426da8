using System;
using System.Xml;
using Buffer = Misario.Utility.IO.Buffer;

namespace Misario.Licensing
{
	/// <summary>
	/// One thing a licence grants, under its Key, with its value and the date it ends (MinValue
	/// when it does not end).
	/// </summary>
	public class LicensedItem : ILicenseChildData, ILicenseDictionaryData
	{
		private License _License;

		private string _Key = string.Empty;

		private string _Value = string.Empty;

		private DateTime _EndDate = DateTime.MinValue;

		private bool _IsEncrypted;

		public License License
		{
			get
			{
				return this._License;
			}
			set
			{
				this._License = value;
			}
		}

		public string Key
		{
			get
			{
				return this._Key;
			}
			set
			{
				this._Key = value;
			}
		}

		public string Value
		{
			get
			{
				return this._Value;
			}
			set
			{
				this._Value = value;
			}
		}

		public DateTime EndDate
		{
			get
			{
				return this._EndDate;
			}
			set
			{
				this._EndDate = value;
			}
		}

		public bool IsEncrypted
		{
			get
			{
				return this._IsEncrypted;
			}
			set
			{
				this._IsEncrypted = value;
			}
		}

		/// <summary>
		/// The key stays plain; value and end date are encrypted when IsEncrypted is set.
		/// </summary>
		public void ToXML(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			xml.WriteStartElement("LicensedItem");
			xml.WriteAttributeString("Key", this._Key);
			xml.WriteAttributeString("IsEncrypted", XmlConvert.ToString(this._IsEncrypted));
			xml.WriteElementString("Value", Helpers.Encode(this._Value, this._IsEncrypted, iv, key));
			xml.WriteElementString("EndDate", Helpers.Encode(Helpers.ToText(this._EndDate), this._IsEncrypted, iv, key));
			xml.WriteEndElement();
		}

		public void FromXML(XmlNode xml, Buffer iv, Buffer key)
		{
			this._IsEncrypted = Helpers.ReadIsEncrypted(xml);
			this._Key = xml.Attributes["Key"].Value;
			this._Value = Helpers.Decode(xml.SelectSingleNode("Value").InnerText, this._IsEncrypted, iv, key);
			string endDate = Helpers.Decode(xml.SelectSingleNode("EndDate").InnerText, this._IsEncrypted, iv, key);
			this._EndDate = (DateTime)Helpers.FromText(endDate, typeof(DateTime));
		}
	}
}
