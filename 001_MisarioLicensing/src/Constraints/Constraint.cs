using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;
using Buffer = Misario.Utility.IO.Buffer;

namespace Misario.Licensing.Constraints
{
	/// <summary>
	/// A condition a licence carries. Its [ConstraintValue] properties are its values: they are
	/// listed by GetConstraintValues and kept in the licence XML as Value elements.
	/// </summary>
	public abstract class Constraint : ILicenseData
	{
		private bool _IsEncrypted;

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

		public abstract bool IsValid();

		/// <summary>
		/// The [ConstraintValue] properties, by name, as text.
		/// </summary>
		public Dictionary<string, string> GetConstraintValues()
		{
			Dictionary<string, string> values = new Dictionary<string, string>();
			foreach (PropertyInfo property in this.GetValueProperties())
			{
				values.Add(property.Name, Helpers.ToText(property.GetValue(this, null)));
			}
			return values;
		}

		public void ToXML(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			xml.WriteStartElement("Constraint");
			xml.WriteAttributeString("Type", this.GetType().FullName);
			xml.WriteAttributeString("IsEncrypted", XmlConvert.ToString(this._IsEncrypted));
			foreach (KeyValuePair<string, string> value in this.GetConstraintValues())
			{
				xml.WriteStartElement("Value");
				xml.WriteAttributeString("Name", value.Key);
				xml.WriteString(Helpers.Encode(value.Value, this._IsEncrypted, iv, key));
				xml.WriteEndElement();
			}
			this.WriteChildren(xml, iv, key);
			xml.WriteEndElement();
		}

		public void FromXML(XmlNode xml, Buffer iv, Buffer key)
		{
			this._IsEncrypted = Helpers.ReadIsEncrypted(xml);
			foreach (PropertyInfo property in this.GetValueProperties())
			{
				XmlNode value = xml.SelectSingleNode("Value[@Name='" + property.Name + "']");
				if (value != null)
				{
					string text = Helpers.Decode(value.InnerText, this._IsEncrypted, iv, key);
					property.SetValue(this, Helpers.FromText(text, property.PropertyType), null);
				}
			}
			this.ReadChildren(xml, iv, key);
		}

		/// <summary>
		/// Makes the constraint the Constraint element named by its Type attribute and reads it.
		/// </summary>
		public static Constraint Create(XmlNode xml, Buffer iv, Buffer key)
		{
			string typeName = xml.Attributes["Type"] == null ? "" : xml.Attributes["Type"].Value;
			Type type = typeof(Constraint).Assembly.GetType(typeName);
			if (type == null || type.IsAbstract || !typeof(Constraint).IsAssignableFrom(type))
			{
				throw new XmlException("Unknown constraint type '" + typeName + "'.");
			}
			Constraint constraint = (Constraint)Activator.CreateInstance(type);
			constraint.FromXML(xml, iv, key);
			return constraint;
		}

		protected virtual void WriteChildren(XmlTextWriter xml, Buffer iv, Buffer key)
		{
		}

		protected virtual void ReadChildren(XmlNode xml, Buffer iv, Buffer key)
		{
		}

		private IEnumerable<PropertyInfo> GetValueProperties()
		{
			foreach (PropertyInfo property in this.GetType().GetProperties())
			{
				if (property.IsDefined(typeof(ConstraintValueAttribute), true))
				{
					yield return property;
				}
			}
		}
	}
}
