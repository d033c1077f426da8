using System.Collections.Generic;
using System.Xml;
using Misario.Utility.IO;

namespace Misario.Licensing.Constraints
{
	/// <summary>
	/// The constraints of a licence or of a container constraint.
	/// </summary>
	public class ConstraintCollection : List<Constraint>
	{
		/// <summary>
		/// True when every constraint holds; an empty collection holds.
		/// </summary>
		public bool IsValid()
		{
			return this.TrueForAll(c => c.IsValid());
		}

		public void ToXML(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			foreach (Constraint constraint in this)
			{
				constraint.ToXML(xml, iv, key);
			}
		}

		/// <summary>
		/// Adds a constraint for each Constraint element under the given node.
		/// </summary>
		public void FromXML(XmlNode xml, Buffer iv, Buffer key)
		{
			foreach (XmlNode node in xml.SelectNodes("Constraint"))
			{
				this.Add(Constraint.Create(node, iv, key));
			}
		}
	}
}
