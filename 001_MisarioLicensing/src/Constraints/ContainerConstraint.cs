using System.Xml;
using Misario.Utility.IO;

namespace Misario.Licensing.Constraints
{
	/// <summary>
	/// A constraint made of constraints: valid when all of its own are.
	/// </summary>
	public class ContainerConstraint : Constraint
	{
		private ConstraintCollection _Constraints = new ConstraintCollection();

		public ConstraintCollection Constraints
		{
			get
			{
				return this._Constraints;
			}
		}

		public override bool IsValid()
		{
			return this._Constraints.IsValid();
		}

		protected override void WriteChildren(XmlTextWriter xml, Buffer iv, Buffer key)
		{
			this._Constraints.ToXML(xml, iv, key);
		}

		protected override void ReadChildren(XmlNode xml, Buffer iv, Buffer key)
		{
			this._Constraints.FromXML(xml, iv, key);
		}
	}
}
