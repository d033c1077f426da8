using System.Collections.Generic;
using System.IO;
using System.Xml;
using Misario.Licensing.Constraints;
using Misario.Utility.IO;

namespace Misario.Licensing
{
	/// <summary>
	/// A customer's licence: the items it grants and the constraints it must meet. The service
	/// sends it as an XML file (a License element holding LicensedItem and Constraint elements);
	/// encrypted parts are read with the licence iv and key, which this program does not hold
	/// unless they are given through InitializationVector and LicenseKey.
	/// </summary>
	public class License : ILicenseData
	{
		private Dictionary<string, LicensedItem> _LicensedItems = new Dictionary<string, LicensedItem>();

		private ConstraintCollection _Constraints = new ConstraintCollection();

		private bool _IsEncrypted;

		private Buffer _InitializationVector;

		private Buffer _LicenseKey;

		public Dictionary<string, LicensedItem> LicensedItems
		{
			get
			{
				return this._LicensedItems;
			}
		}

		public ConstraintCollection Constraints
		{
			get
			{
				return this._Constraints;
			}
		}

		/// <summary>
		/// When set, the whole body of the License element is stored encrypted.
		/// </summary>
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

		public Buffer InitializationVector
		{
			get
			{
				return this._InitializationVector;
			}
			set
			{
				this._InitializationVector = value;
			}
		}

		public Buffer LicenseKey
		{
			get
			{
				return this._LicenseKey;
			}
			set
			{
				this._LicenseKey = value;
			}
		}

		/// <summary>
		/// A licence is valid when it grants at least one item and all of its constraints hold; an
		/// empty (not loaded) licence is not.
		/// </summary>
		public bool IsValid()
		{
			return this._LicensedItems.Count > 0 && this._Constraints.IsValid();
		}

		public void Add(LicensedItem item)
		{
			item.License = this;
			this._LicensedItems[item.Key] = item;
		}

		/// <summary>
		/// Reads the licence file; a missing or malformed file throws.
		/// </summary>
		public void Load(string path)
		{
			XmlDocument document = new XmlDocument();
			document.Load(path);
			XmlNode root = document.SelectSingleNode("License");
			if (root == null)
			{
				throw new XmlException("'" + path + "' is not a licence file.");
			}
			this.FromXML(root, this._InitializationVector, this._LicenseKey);
		}

		public void ToXML(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			xml.WriteStartElement("License");
			xml.WriteAttributeString("IsEncrypted", XmlConvert.ToString(this._IsEncrypted));
			if (this._IsEncrypted)
			{
				StringWriter body = new StringWriter();
				this.WriteBody(new XmlTextWriter(body), iv, key);
				xml.WriteString(Helpers.Encode(body.ToString(), true, iv, key));
			}
			else
			{
				this.WriteBody(xml, iv, key);
			}
			xml.WriteEndElement();
		}

		public void FromXML(XmlNode xml, Buffer iv, Buffer key)
		{
			this._IsEncrypted = Helpers.ReadIsEncrypted(xml);
			if (this._IsEncrypted)
			{
				XmlDocument body = new XmlDocument();
				body.LoadXml("<License>" + Helpers.Decode(xml.InnerText, true, iv, key) + "</License>");
				xml = body.DocumentElement;
			}
			foreach (XmlNode node in xml.SelectNodes("LicensedItem"))
			{
				LicensedItem item = new LicensedItem();
				item.FromXML(node, iv, key);
				this.Add(item);
			}
			this._Constraints.FromXML(xml, iv, key);
		}

		private void WriteBody(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			foreach (LicensedItem item in this._LicensedItems.Values)
			{
				item.ToXML(xml, iv, key);
			}
			this._Constraints.ToXML(xml, iv, key);
			xml.Flush();
		}
	}
}
